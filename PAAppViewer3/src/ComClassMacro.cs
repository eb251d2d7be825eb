/*
 * Turns the clicked result element in Module1.gClickedElement into English phrases about
 * estimates, p-values and variables. Most methods read one cell through col, or the element's
 * value through m, parse it as a double where needed and pick wording by sign or threshold. Column
 * 4 is read as a number, column 5 is read as a number or checked for emptiness, and column 1 is
 * split into variable names. Every call depends on gClickedElement having been set beforehand.
 */
using ClassLibrary1;
using System.Runtime.InteropServices;

namespace PAAppViewer3
{
    #region Macro

    public class ComClassMacro
    {
        //CoClass
        public const string ClassId = "F95905D3-BB71-49C0-B3A5-72D47C7CFC27";

        //Interface
        public const string InterfaceId = "508EE9E5-928E-43D1-8F67-A1C76F092E2F";

        //Events Interface -- No Events!
        public const string EventsId = "989290CE-A129-4D39-B144-1947F9102EE0";

        public ComClassMacro()
        {
        }

        public string col(string S)
        {
            return Module1.gClickedElement.Col(S);
        }

        /// <summary>
        /// The number is turned into its decimal text, so col(5) looks up the same cell as
        /// col("5").
        /// </summary>
        public string col(int columnNumber)
        {
            return col(columnNumber.ToString());
        }

        public string m()
        {
            return Module1.gClickedElement.M();
        }

        public string RowLabel()
        {
            return Module1.gClickedElement.RowLabel();
        }

        public string ColumnLabel()
        {
            return Module1.gClickedElement.ColumnLabel();
        }

        /// <summary>
        /// Parses the element's value and drops its sign, so "-0.42" becomes "0.42". A value that
        /// is not numeric throws.
        /// </summary>
        public string absm()
        {
            return System.Math.Abs(System.Convert.ToDouble(Module1.gClickedElement.M())).ToString();
        }

        public string mathabs(string S)
        {
            return System.Math.Abs(double.Parse(S)).ToString();
        }
        /// <summary>
        /// Zero counts as positive in these three sign tests, so "0" gives "goes up", "above" and
        /// "larger".
        /// </summary>
        public string xcreases(string S)
        {
            return (double.Parse(S) >= 0) ? "goes up" : "goes down";
        }

        public string abovebelow(string S)
        {
            return (double.Parse(S) >= 0) ? "above" : "below";
        }

        /// <summary>
        /// Quotes column 4 unchanged as the least amount by which the discrepancy falls.
        /// </summary>
        public string modi(string pdesc)
        {
            return "If you repeat the analysis treating the " + pdesc + " as a free parameter, the discrepancy will fall by at least " + col(4.ToString()) + ".";
        }

        public string larger_smaller(string x)
        {
            return (double.Parse(x) >= 0) ? "larger" : "smaller";
        }

        /// <summary>
        /// Reads column 5 twice: its sign picks larger or smaller and its absolute value gives the
        /// amount, so "-1.5" yields "smaller by approximately 1.5". An empty or non-numeric cell
        /// makes double.Parse throw.
        /// </summary>
        public string parchange(string pdesc)
        {
            return "If you repeat the analysis treating the " + pdesc + " as a free parameter, its estimate will become " + larger_smaller(col(5.ToString())) + " by approximately " + System.Math.Abs(double.Parse(col(5.ToString()))).ToString() + " than it is in the present analysis.";
        }

        /// <summary>
        /// Thresholds are tested from the smallest up, so x is reported at the tightest level it
        /// meets: "0.03" reaches the 0.05 branch, and "***" is treated as below 0.001 without being
        /// parsed. Any value above 0.05 is reported as not significant at 0.05, and any other
        /// non-numeric text throws.
        /// </summary>
        public string howsignificant(string x)
        {
            if (x == "***")
                return Su.Macro("significantly different from zero at the %1 level (two-tailed)", .001.ToString());
            else if (double.Parse(x) <= .001)
                return Su.Macro("significantly different from zero at the %1 level (two-tailed)", .001.ToString());
            else if (double.Parse(x) <= .01)
                return Su.Macro("significantly different from zero at the %1 level (two-tailed)", .01.ToString());
            else if (double.Parse(x) <= .05)
                return Su.Macro("significantly different from zero at the %1 level (two-tailed)", .05.ToString());
            else
                return Su.Macro("not significantly different from zero at the %1 level (two-tailed)", .05.ToString());
        }

        /// <summary>
        /// Uses the same ladder as howsignificant but also echoes p and appends which bootstrap
        /// interval was used: "bc" means bias-corrected and any other bcpc means percentile-based.
        /// Both "..." and a parse failure give the untestable phrase with no suffix.
        /// </summary>
        public string isbootsignificant(string x, string bcpc)
        {
            string Result;
            try
            {
                if (x == "...")
                    Result = "cannot be tested for significance";
                else if (double.Parse(x) <= .001)
                    Result = Su.Macro2("is significantly different from zero at the %1 level (p=%2 two-tailed)", .001.ToString(), x);
                else if (double.Parse(x) <= .01)
                    Result = Su.Macro2("is significantly different from zero at the %1 level (p=%2 two-tailed)", .01.ToString(), x);
                else if (double.Parse(x) <= .05)
                    Result = Su.Macro2("is significantly different from zero at the %1 level (p=%2 two-tailed)", .05.ToString(), x);
                else
                    Result = Su.Macro2("is not significantly different from zero at the %1 level (p=%2 two-tailed)", .05.ToString(), x);

                if (x != "...")
                {
                    if (bcpc == "bc")
                    {
                        Result += ". This is a bootstrap approximation obtained by constructing two-sided bias- corrected confidence intervals";
                    }
                    else
                    {
                        Result += ". This is a bootstrap approximation obtained by constructing two-sided percentile- based confidence intervals";
                    }
                }
            }
            catch (System.Exception)
            {
                Result = "cannot be tested for significance";
            }
            return Result;
        }
        /// <summary>
        /// "***" becomes a "less than" phrase for 0.001, and any other text is returned unchanged.
        /// </summary>
        public string pvalue(string x)
        {
            return (x == "***") ? Su.Macro("less than %1", .001.ToString()) : x;
        }

        public string assumptions()
        {
            return "These statements are approximately correct for large samples under suitable assumptions.";
        }

        /// <summary>
        /// An empty column 5 marks a parameter that was fixed rather than estimated, and the value
        /// from m is quoted in both cases.
        /// </summary>
        public string is_fixed_estimated()
        {
            return (string.IsNullOrEmpty(col(5.ToString()))) ? "was fixed at a constant " + m() : "is estimated to be " + m();
        }

        public string RegDesc(string vname1, string vname2)
        {
            return "regression weight for using " + vname2 + " to predict " + vname1;
        }

        public string CovDesc(string vname1, string vname2)
        {
            return (vname1 == vname2) ? "variance of " + vname1 : "covariance between " + vname1 + " and " + vname2;
        }

        public string CovOrVar(string vname1, string vname2)
        {
            return (vname1 == vname2) ? "variance" : "covariance";
        }

        public string CorrDesc(string vname1, string vname2)
        {
            return (vname1 == vname2) ? "correlation between " + vname1 + " and itself" : "correlation between " + vname1 + " and " + vname2;
        }

        public string VarianceDesc(string VName)
        {
            return "variance of " + VName;
        }

        public string MeanDesc(string VName)
        {
            return "mean of " + VName;
        }

        public string InterceptDesc(string VName)
        {
            return "intercept in the regression equation for predicting " + VName;
        }


        /// <summary>
        /// Equal row and column labels mark a diagonal cell, such as a variance, which gets
        /// choice1.
        /// </summary>
        public string choose(string choice1, string choice2)
        {
            if (RowLabel() == ColumnLabel())
                return choice1;
            else
                return choice2;
        }

        /// <summary>
        /// Returns a single space, not an empty string, when column 5 is filled.
        /// </summary>
        public string WasFixedNotEstimated(string x)
        {
            return (string.IsNullOrEmpty(col(5.ToString()))) ? "This " + x + " was fixed at " + m() + ", not estimated." : " ";
        }

        /// <summary>
        /// Converts a proportion to a percentage, so "0.25" gives "25" here and "75" from
        /// otherpercent.
        /// </summary>
        public string percent(string x)
        {
            return (double.Parse(x) * 100).ToString();
        }

        public string otherpercent(string x)
        {
            return (100 - double.Parse(x) * 100).ToString();
        }

        /// <summary>
        /// Splits column 1 into variable names and words the result by how many there are. Two
        /// names give a plain correlation, three or four name every conditioning variable, and more
        /// name the third plus a count of the rest. For example, "A⊥B|C,D,E,F" gives six names, so
        /// the text ends "C and 3 other variables".
        /// </summary>
        public string Unused_Dsep_description_correlation()
        {


            // must be called from Tree_NodeClick event (gClickedElement) !
            string[] theSa = Thesa();
            string result;

            /// correlation
            switch (theSa.Length)
            {
                case 0:
                case 1:
                    return "";

                case 2:
                    result = "correlation between " + theSa[0] + " and " + theSa[1];
                    break;
                case 3:
                    result = "partial correlation between " + theSa[0] + " and " + theSa[1] + " with " + theSa[2] + " 'held constant'";
                    break;
                case 4:
                    result = "partial correlation between " + theSa[0] + " and " + theSa[1] + " with " + theSa[2] + " and " + theSa[3] + " 'held constant'";
                    break;
                default:
                    result = "partial correlation between " + theSa[0] + " and " + theSa[1] + " with " + theSa[2] + " and " + (checked(theSa.Length - 3)).ToString() + " other variables 'held constant'";
                    break;
            }

            return result;
        }

        /// <summary>
        /// Counts names the same way as the correlation wording, and fewer than two names give an
        /// empty string.
        /// </summary>
        public string Unused_dsep_description_independence()
        {

            // must be called from Tree_NodeClick event (gClickedElement) !
            string[] theSa = Thesa();
            string result;

            /// independence
            switch (theSa.Length)
            {
                case 0:
                case 1:
                    result = "";
                    break;
                case 2:
                    result = theSa[0] + " and " + theSa[1] + " are independent";
                    break;
                case 3:
                    result = theSa[0] + " and " + theSa[1] + " are independent when " + theSa[2] + " are 'held constant'";
                    break;
                case 4:
                    result = theSa[0] + " and " + theSa[1] + " are independent when " + theSa[2] + " and " + theSa[3] + " are 'held constant'";
                    break;
                default:
                    result = theSa[0] + " and " + theSa[1] + " are independent when " + theSa[2] + " and " + (checked(theSa.Length - 3)).ToString() + " other variables are 'held constant'";
                    break;
            }
            return result;
        }

        /// <summary>
        /// Only a count of exactly two names gives "correlation", and every other count gives
        /// "partial correlation".
        /// </summary>
        public string Unused_Dsep_correlation_or_partial_correlation()
        {
            int theC = Thesa().Length;

            // Not judging which one here - just taking their count!

            switch (theC)
            {
                case 2:
                    return "correlation";
            }


            return "partial correlation";
        }

        /// <summary>
        /// Splits on '⊥', '|' and ',' alike and keeps empty pieces and surrounding spaces, so "A ⊥
        /// B" yields "A " and " B".
        /// </summary>
        private string[] Thesa()
        {
            string[] s = col("1").Split(new char[] { '⊥', '|', ',' });
            return s;
        }
    }
    #endregion

}
