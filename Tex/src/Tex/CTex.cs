/*
 * ScSetup and ScTerm forward to Module1's init and term routines; ScMaxF returns 0 and leaves both
 * ref arguments unchanged.
 */
namespace Tex
{
    public class CTex
    {
        public static void ScSetup(int lBase, double fRelease)
        {
            Module1.FensaraTxtRteInit(lBase, fRelease);
        }

        public static int ScMaxF(ref int lMaxVars, ref int lMaxCases)
        {
            return 0;
        }

        public static void ScTerm()
        {
            Module1.FensaraTxtRteTerm();
        }
    }
}
