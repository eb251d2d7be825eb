using System;

namespace Zenrara.NSBayes
{
    /// <summary>
    /// One quantity sampled by the Bayesian estimator and its prior: parameters 1..gNParam are the
    /// engine's model parameters; when clustering, gNParam + g is the Dirichlet parameter of the
    /// membership probability of group g. The prior of a model parameter is uniform (by default
    /// on an unbounded range, i.e. flat), normal, or custom: a piecewise constant density of
    /// CustomNSegments heights Y over CustomLowerBound..CustomUpperBound.
    /// </summary>
    public class CParameter
    {
        /// <summary>The numbers are those written to the prior file.</summary>
        public enum EPriorFamily
        {
            Uniform = 0,
            Normal = 1,
            Custom = 2
        }

        internal const double DefaultLowerBound = -3.4E+38;
        internal const double DefaultUpperBound = 3.4E+38;

        public string name = "";
        private int m_GroupNumber;
        private int m_ParameterType;
        private string m_LeftVariableName = "";
        private string m_RightVariableName = "";
        private float[] m_Y = new float[0];

        public EPriorFamily PriorFamily = EPriorFamily.Uniform;
        public double DirichletParameter = 1.0;
        public double UniformLowerBound = DefaultLowerBound;
        public double UniformUpperBound = DefaultUpperBound;
        public double NormalMean = 0.0;
        public double NormalSD = 1.0;
        public double CustomLowerBound = 0.0;
        public double CustomUpperBound = 1.0;
        /// <summary>Set at each snapshot; -1 while it cannot be computed.</summary>
        public double ConvergenceStatistic = -1.0;

        /// <summary>Reads parameter j's group, kind, label and variables from the engine (Module1.gSem).</summary>
        public void Init(int j)
        {
            if (j <= Module1.gNParam)
            {
                int left = 0, right = 0;
                Module1.gSem.ParameterInfo(j, ref m_GroupNumber, ref m_ParameterType, ref left, ref right);
                name = Module1.gSem.ParameterName(j) ?? "";
                m_LeftVariableName = left > 0 ? Module1.gSem.VariableName(left, m_GroupNumber) : "";
                m_RightVariableName = right > 0 ? Module1.gSem.VariableName(right, m_GroupNumber) : "";
            }
            else
            {
                m_GroupNumber = j - Module1.gNParam;
                m_ParameterType = 0;
                name = "";
            }
        }

        public int GetGroupNumber() { return m_GroupNumber; }
        public int GetParameterType() { return m_ParameterType; }
        public string GetLeftVariableName() { return m_LeftVariableName; }
        public string GetRightVariableName() { return m_RightVariableName; }

        /// <summary>The label, or for an unlabelled parameter a name made from its variables (paths "y&lt;--x", covariances "x&lt;-&gt;z"), or for a membership probability its group's name.</summary>
        public string NameOrFabricatedName()
        {
            if (!string.IsNullOrEmpty(name))
            {
                return name;
            }
            switch (m_ParameterType)
            {
                case 0:
                    return Module1.gSem.GetGroupName(m_GroupNumber);
                case 2:
                    return m_LeftVariableName + "<->" + m_RightVariableName;
                case 3:
                    return m_LeftVariableName + "<--" + m_RightVariableName;
                default:
                    return m_LeftVariableName;
            }
        }

        public int CustomNSegments
        {
            get { return m_Y.Length; }
            set { Array.Resize(ref m_Y, Math.Max(0, value)); }
        }

        public float Y(int i)
        {
            return m_Y[i];
        }

        public void SetY(int i, float value)
        {
            if (i >= m_Y.Length)
            {
                Array.Resize(ref m_Y, i + 1);
            }
            m_Y[i] = value;
        }

        public bool IsDefaultPrior()
        {
            if (m_ParameterType == 0 && m_GroupNumber > 0)
            {
                return DirichletParameter == 1.0;
            }
            return PriorFamily == EPriorFamily.Uniform && UniformLowerBound <= DefaultLowerBound && UniformUpperBound >= DefaultUpperBound;
        }

        /// <summary>The prior density at x, up to a constant: 1 or 0 for uniform, the normal density, or the custom segment's height.</summary>
        public double Density(double x)
        {
            switch (PriorFamily)
            {
                case EPriorFamily.Normal:
                    double z = (x - NormalMean) / NormalSD;
                    return Math.Exp(-0.5 * z * z) / NormalSD;
                case EPriorFamily.Custom:
                    if (x < CustomLowerBound || x > CustomUpperBound || CustomNSegments == 0 || CustomUpperBound <= CustomLowerBound)
                    {
                        return 0.0;
                    }
                    int k = (int)Math.Floor((x - CustomLowerBound) / (CustomUpperBound - CustomLowerBound) * CustomNSegments);
                    return m_Y[Math.Min(k, CustomNSegments - 1)];
                default:
                    return x >= UniformLowerBound && x <= UniformUpperBound ? 1.0 : 0.0;
            }
        }
    }
}
