/*
 * Binds to a TextBox and keeps its text an integer within fixed bounds. Return, Leave and
 * Validating each clamp the text, replace text that is not an integer with the last accepted
 * value, store that value and raise Change. A scroll event first steps the value by one. Leaving
 * the box runs both Leave and Validating, so Change can fire twice for one edit.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;

namespace ClassLibrary1
{
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class CTextBoxInteger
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
                // All three handlers come off the previous box before going on the new one, so no
                // box is left with duplicate handlers.
                if (_theTextBox != null)
                {
                    _theTextBox.Validating -= TheTextBox_Validating;
                    _theTextBox.Leave -= TheTextBox_Leave;
                    _theTextBox.KeyUp -= TheTextBox_KeyUp;
                }

                _theTextBox = value;
                if (value != null)
                {
                    _theTextBox.Validating += TheTextBox_Validating;
                    _theTextBox.Leave += TheTextBox_Leave;
                    _theTextBox.KeyUp += TheTextBox_KeyUp;
                }
            }
        }

        public delegate void ChangeEventHandler();

        public event ChangeEventHandler Change;

        public static void SetErrorProvider(ErrorProvider xErrorProvider)
        {
            theErrorProvider = xErrorProvider;
        }

        readonly int lowerBound;
        readonly int upperbound;
        /// <summary>
        /// Holds the last accepted value, updated before every Change, and is what replaces text
        /// that does not parse.
        /// </summary>
        int defaultValue;

        public CTextBoxInteger(TextBox tb, int xLowerBound, int xUpperBound, int xDefaultValue)
        {
            TheTextBox = tb;
            lowerBound = xLowerBound;
            upperbound = xUpperBound;
            defaultValue = xDefaultValue;
        }

        /// <summary>
        /// e.Cancel is never set, so focus always moves on and the text is corrected instead.
        /// </summary>
        void TheTextBox_Validating(object sender, CancelEventArgs e)
        {
            try
            {
                ForceValidAndMakeChange();
            }
            catch (Exception xx)
            {
                GEHandlerModule.GEHandler(xx);
            }
        }

        void TheTextBox_Leave(object sender, EventArgs e)
        {
            try
            {
                ForceValidAndMakeChange();
            }
            catch (Exception xx)
            {
                GEHandlerModule.GEHandler(xx);
            }
        }

        void TheTextBox_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.Return)
                {
                    ForceValidAndMakeChange();
                    e.Handled = true;
                }
            }
            catch (Exception xx)
            {
                GEHandlerModule.GEHandler(xx);
            }
        }

        public void IncrementTextBox(ScrollEventArgs e)
        {
            // int.Parse runs outside any try, so non-integer text throws to the caller.
            int cell = int.Parse(TheTextBox.Text);
            int diff;

            if (e.Type == ScrollEventType.LargeDecrement || e.Type == ScrollEventType.SmallDecrement)
            {
                diff = 1;
            }
            else if (e.Type == ScrollEventType.LargeIncrement || e.Type == ScrollEventType.SmallIncrement)
            {
                diff = -1;
            }
            else
            {
                return;
            }
            // Decrement types add 1 and increment types subtract 1; checked arithmetic throws
            // OverflowException at int.MaxValue + 1 instead of wrapping.
            cell = checked(cell + diff);
            TheTextBox.Text = cell.ToString();

            ForceValidAndMakeChange();
        }

        void ForceValidAndMakeChange()
        {
            ForceValidIntegerBounded();
            // This parse reads text that ForceValidIntegerBounded has either accepted with the
            // same current-culture rules or written itself with int.ToString.
            defaultValue = int.Parse(TheTextBox.Text);
            Change?.Invoke();
        }

        void ForceValidIntegerBounded()
        {
            // the textbox contains something that is not a valid integer.
            // We'll supply a suitable value
            try
            {
                // Empty text, non-numeric text or a value beyond int's range throws and is
                // replaced by defaultValue; with bounds 1 to 10, text "15" becomes "10".
                var v = Convert.ToInt32(TheTextBox.Text);
                if (v < lowerBound)
                {
                    TheTextBox.Text = lowerBound.ToString();
                }
                else if (v > upperbound)
                {
                    TheTextBox.Text = upperbound.ToString();
                }
            }
            catch (Exception)
            {
                TheTextBox.Text = defaultValue.ToString();
            }
        }
    }
}
