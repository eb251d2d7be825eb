/*
 * Declares a set of string functions all named FFF, overloaded by argument count from one to four
 * strings, plus an array overload for any other count; each overload returns a string.
 */
namespace Zenrara
{
    #region Prev3

    public interface IBuiltIn
    {
        #region 1 argument functions

        string FFF(string s);

        #endregion // End 1 argument functions

        #region 2 argument functions
        string FFF(string s1, string s2);

        #endregion // end 2 argument functions

        #region 3 argument functions

        string FFF(string s1, string s2, string s3);

        #endregion // end 3 argument functions

        #region 4 argument functions

        string FFF(string s1, string s2, string s3, string s4);

        #endregion // end 4 argument functions

        #region variable number of arguments

        /// <summary>
        /// Takes any number of arguments as one array, for calls that the fixed one-to-four
        /// overloads don't cover.
        /// </summary>
        string FFF(string[] sa);

        #endregion // end variable number of arguments
    }
    #endregion // end Prev3
}
