/*
 * Binds to a TextBox and keeps its text a decimal within fixed bounds. Up and Down step the value
 * by one unit of its last shown decimal place and keep that number of places. Return and leaving
 * the box clamp the text to the bounds and put back the last accepted value when it does not
 * parse. After each of these the accepted value is stored and Change is raised. The ErrorProvider
 * is static and shared by every instance, so SetErrorProvider must be called before
 * TestValidDecimalBounded runs. When blanks are allowed, an empty box stays empty and raises no
 * Change.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class CTextBoxDecimal
    {
        static ErrorProvider theErrorProvider;
        TextBox _theTextBox;

        private TextBox TheTextBox
        {
            [DebuggerNonUserCode()]
            get
            {
                return _theTextBox;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode()]
            set
            {
                // Unhooks KeyUp and Leave from the previous box before hooking the new one, so
                // replacing the box never leaves handlers on both boxes or hooked twice.
                if (_theTextBox != null)
                {
                    _theTextBox.KeyUp -= TheTextBox_KeyUp;
                    _theTextBox.Leave -= TheTextBox_Leave;
                }

                _theTextBox = value;
                if (value != null)
                {
                    _theTextBox.KeyUp += TheTextBox_KeyUp;
                    _theTextBox.Leave += TheTextBox_Leave;
                }
            }
        }

        public delegate void ChangeEventHandler();

        public event ChangeEventHandler Change;

        public static void SetErrorProvider(ErrorProvider xErrorProvider)
        {
            theErrorProvider = xErrorProvider;
        }

        readonly decimal lowerBound;
        readonly decimal upperbound;
        /// <summary>
        /// Starts as the constructor's value and is then overwritten by every accepted value, so
        /// text that does not parse falls back to the last good entry.
        /// </summary>
        decimal defaultValue;

        /// <summary>
        /// False until SetAllowBlank(true); while false, an empty box fails to parse and is
        /// replaced by defaultValue.
        /// </summary>
        bool allowBlank;

        public void SetAllowBlank(bool tf)
        {
            allowBlank = tf;
        }

        public CTextBoxDecimal(TextBox tb, decimal xLowerBound, decimal xUpperBound, decimal xDefaultValue)
        {
            TheTextBox = tb;
            lowerBound = xLowerBound;
            upperbound = xUpperBound;
            defaultValue = xDefaultValue;
        }

        string MatchingFormatString(string s)
        {
            // Uses as many decimal places as s shows, with the culture's separator: "1.25"
            // (separator at index 1, length 4) gives "#.00", and "3" gives "0".
            var n = s.LastIndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            if (n == -1)
            {
                return "0";
            }
            else
            {
                return "#." + new string('0', s.Length - n - 1);
            }
        }

        void TheTextBox_KeyUp(object sender, KeyEventArgs e)
        {
            // Return clamps without keeping the text's format, while the arrows keep it;
            // exceptions such as non-numeric text when an arrow is pressed go to GEHandler instead
            // of leaving the event.
            try
            {
                if (e.KeyCode == Keys.Return)
                {
                    ForceValidAndMakeChange(false);
                    e.Handled = true;
                }
                else if (e.KeyCode == Keys.Up)
                {
                    IncrementTextBox(true);
                    e.Handled = true;
                }
                else if (e.KeyCode == Keys.Down)
                {
                    IncrementTextBox(false);
                    e.Handled = true;
                }
            }
            catch (Exception xx)
            {
                GEHandlerModule.GEHandler(xx);
            }
        }

        decimal IncrementValue(string s)
        {
            // The step is one unit in the last shown place: "1.25" gives 0.1 to the power 2 =
            // 0.01, and "3" gives 1.
            var n = s.LastIndexOf(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            if (n == -1)
            {
                return 1.0m;
            }
            else
            {
                return (decimal)Math.Pow(0.1, s.Length - n - 1);
            }
        }

        public void SetDefaultValue(string s)
        {
            // Ignores s unless it parses and lies within bounds; an empty s passes only when
            // blanks are allowed, and it then clears the box but keeps the previous defaultValue.
            if (IsValidDecimal(s))
            {
                if (!string.IsNullOrEmpty(s))
                {
                    defaultValue = decimal.Parse(s);
                }
                TheTextBox.Text = s;
            }
        }

        /// <summary>
        /// Parses the current text before anything else, so non-numeric text throws here; only the
        /// KeyUp path catches that.
        /// </summary>
        public void IncrementTextBox(bool increase)
        {
            // Let's use decimals here, because single doesn't have enough precision.
            decimal cell = decimal.Parse(TheTextBox.Text);
            // Example: "1.25" with increase gives 1.26, written back as "#.00", then clamped to
            // the bounds with that format kept and reported through Change.
            cell += increase ? IncrementValue(TheTextBox.Text) : -IncrementValue(TheTextBox.Text);
            TheTextBox.Text = Microsoft.VisualBasic.Strings.Format(cell, MatchingFormatString(TheTextBox.Text));

            ForceValidAndMakeChange(true);
        }

        public void IncrementTextBox(ScrollEventArgs e)
        {
            // Decrement scroll types raise the value and increment types lower it; any other type,
            // such as EndScroll, changes nothing.
            if (e.Type == ScrollEventType.LargeDecrement || e.Type == ScrollEventType.SmallDecrement)
            {
                IncrementTextBox(true);
            }
            else if (e.Type == ScrollEventType.LargeIncrement || e.Type == ScrollEventType.SmallIncrement)
            {
                IncrementTextBox(false);
            }
        }

        void ForceValidAndMakeChange(bool PreserveFormat)
        {
            // Clamping runs first, so the value stored and reported is always within bounds.
            ForceValidDecimalBounded(PreserveFormat);
            // An empty box, which survives clamping only when blanks are allowed, is neither
            // stored nor reported.
            if (!string.IsNullOrEmpty(TheTextBox.Text))
            {
                defaultValue = decimal.Parse(TheTextBox.Text);
                Change?.Invoke();
            }
        }

        void TheTextBox_Leave(object sender, EventArgs e)
        {
            try
            {
                ForceValidAndMakeChange(false);
            }
            catch (Exception xx)
            {
                GEHandlerModule.GEHandler(xx);
            }
        }

        bool IsValidDecimal(string s)
        {
            if (allowBlank && string.IsNullOrEmpty(s))
            {
                return true;
            }
            // Every parse failure, including null, returns false instead of throwing; bounds are
            // compared as doubles.
            try
            {
                var v = Convert.ToDouble(decimal.Parse(s));
                if (v < Convert.ToDouble(lowerBound))
                {
                    return false;
                }
                else if (v > Convert.ToDouble(upperbound))
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public void TestValidDecimalBounded()
        {
            TestValidDecimalBounded(TheTextBox, Convert.ToDouble(lowerBound), Convert.ToDouble(upperbound), Convert.ToDouble(defaultValue));
        }

        /// <summary>
        /// Only sets or clears the error icon on ctrl; the text itself is never changed here.
        /// </summary>
        public void TestValidDecimalBounded(Control ctrl, double lowerBound, double upperBound, double defaultValue)
        {
            if (allowBlank && string.IsNullOrEmpty(ctrl.Text))
            {
                theErrorProvider.SetError(ctrl, "");
                return;
            }

            var bad = false;
            try
            {
                var v = Convert.ToDouble(ctrl.Text);
                if (v < lowerBound)
                {
                    bad = true;
                }
                else if (v > upperBound)
                {
                    bad = true;
                }
            }
            catch (Exception)
            {
                bad = true;
            }
            // A bound equal to decimal.MaxValue or MinValue (as a double) counts as no bound,
            // which picks one of four messages: lower 0 with upper decimal.MaxValue asks for 0 or
            // more.
            if (bad)
            {
                if (upperBound == Convert.ToDouble(Decimal.MaxValue) && lowerBound == Convert.ToDouble(Decimal.MinValue))
                {
                    theErrorProvider.SetError(ctrl, Rr.XrMacro2("12014_Please enter a decimal number.", lowerBound.ToString(), upperBound.ToString())); // please enter a decimal number
                }
                else if (upperBound == Convert.ToDouble(Decimal.MaxValue) && lowerBound != Convert.ToDouble(Decimal.MinValue))
                {
                    theErrorProvider.SetError(ctrl, Rr.XrMacro("11855_Please enter a value of %1 or more.", lowerBound.ToString())); // please enter a decimal number >= user's number
                }
                else if (upperBound != Convert.ToDouble(Decimal.MaxValue) && lowerBound == Convert.ToDouble(Decimal.MinValue))
                {
                    theErrorProvider.SetError(ctrl, Rr.XrMacro("12015_Please enter a value of %1 or less.", upperBound.ToString())); // please enter a decimal that is <= user's number
                }
                else
                {
                    theErrorProvider.SetError(ctrl, Rr.XrMacro2("11856_Please enter a decimal number between %1 and %2.", lowerBound.ToString(), upperBound.ToString())); // please enter a decimal number between the two bounds
                }
            }
            else
            {
                theErrorProvider.SetError(ctrl, "");
            }
        }

        void ForceValidDecimalBounded(bool preserveFormat)
        {
            // the textbox contains something that is not a valid decimal.
            // We'll supply a suitable value
            if (allowBlank && string.IsNullOrEmpty(TheTextBox.Text))
            {
                return;
            }
            // An out-of-range value becomes the nearer bound, and with preserveFormat it keeps the
            // text's decimal places: upper 10 with text "12.50" gives "10.00". Text that does not
            // parse becomes defaultValue.
            try
            {
                double v = Convert.ToDouble(Convert.ToDecimal(TheTextBox.Text));
                if (v < Convert.ToDouble(lowerBound))
                {
                    if (preserveFormat)
                    {
                        TheTextBox.Text = Microsoft.VisualBasic.Strings.Format(lowerBound, MatchingFormatString(TheTextBox.Text));
                    }
                    else
                    {
                        TheTextBox.Text = lowerBound.ToString();
                    }
                }
                else if (v > Convert.ToDouble(upperbound))
                {
                    if (preserveFormat)
                    {
                        TheTextBox.Text = Microsoft.VisualBasic.Strings.Format(upperbound, MatchingFormatString(TheTextBox.Text));
                    }
                    else
                    {
                        TheTextBox.Text = upperbound.ToString();
                    }
                }
            }
            catch (Exception)
            {
                TheTextBox.Text = defaultValue.ToString();
            }
        }
    }
}
