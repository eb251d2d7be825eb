using SyleLia;
using System.Runtime.InteropServices;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// This class is used to define prior distributions on the parameters.  
    /// Most often these priors are encoded in an Zenrara path diagram, and then 
    /// Zenrara automatically creates prior functions.  But sometimes one might 
    /// want more general prior functions.  The functions here illustrate some
    /// of the possibilities.
    /// </summary>
    [ProgId("CCustomBayes_NET.CCustomBayes")]
    public class CCustomBayes
    {
        /// <summary>
        /// This is the engine's parameter type code for variances, as used by
        /// Prior_PositiveVariances.
        /// </summary>
        private const int VarianceParameterType = 5;

        private int m_NParams;

        struct TParameterInfo
        {
            public int GroupNumber;
            public int ParameterType;
            public int LeftVariable;
            public int RightVariable;
        }

        private TParameterInfo[] ParameterInfo;

        public bool Init(ZenraraEngine sem)
        {
            // Get GroupNumber, ParameterType of each parameter from Zenrara.
            m_NParams = sem.NumberOfParameters();
            // When there are no parameters, ParameterInfo stays null, so any prior that reads it
            // must not be used in that case.
            if (m_NParams == 0) // will be 0 if using imputer.
            {
                return true;
            }
            // The array is sized one larger so that parameters can be indexed from 1, matching the
            // engine's numbering. Slot 0 is never filled.
            ParameterInfo = new TParameterInfo[m_NParams + 1];
            for (int i = 1; i <= m_NParams; i++)
            {
                // Get the GroupNumber, ParameterType, etc. from Zenrara.
                sem.ParameterInfo(i, ref ParameterInfo[i].GroupNumber, ref ParameterInfo[i].ParameterType,
                    ref ParameterInfo[i].LeftVariable, ref ParameterInfo[i].RightVariable);
            }

            return true;
        }

        /// <param name="Parameters">vector of parameter values.</param>
        /// <returns></returns>
        public double Prior(double[] Parameters)
        {
            double q = 0.0;
            q = -1.0;

            return q;
        }


        // A much simpler prior function.
        private double Prior_Experimental(double[] Parameters)
        {

            // Parameters[1] is read as a 1-based index, so the array needs at least two elements.
            // The prior is flat on the range 1 to 5 inclusive and zero outside it.
            if (Parameters[1] < 1.0)
            {
                return 0.0;
            } else if (Parameters[1] > 5.0)
            {
                return 0.0;
            }
            // These prior distributions don't actually sum to 1.  But the constant
            // multiplier doesn't play any role in shaping the posterior distribution.
            return 1.0;
        }

        // This is a Bayesian constraint whose value remains 1.0 unless the parameter
        // is a variance and its value is not positive.  In that case, the value of the 
        // prior becomes 0.0, which renders that particular parameter
        // set null, i.e. it places it immediately outside the bounded space.
        private double Prior_PositiveVariances(double[] ParametersB1)
        {
            // ParametersB1 is indexed 1 to m_NParams. If Init has not filled ParameterInfo, this
            // loop fails.
            for (int ip = 1; ip <= m_NParams; ip++)
            {
                if (ParameterInfo[ip].ParameterType == VarianceParameterType)
                {
                    if (ParametersB1[ip] <= 0.0)
                    {
                        return 0.0;
                    };
                }
            }
            return 1.0;
        }


    }
}
