namespace PImputerMC
{
    /// <summary>
    /// The imputer's settings: the window settings kept in Imputer.ZenraraConfig2, and the number
    /// of batches for batch-means standard errors, which the Bayesian options set.
    /// </summary>
    public class CImputerPersist
    {
        internal static CConfig Config = CConfig.GetConfiguration();

        internal static readonly CImputerPersist Instance = new CImputerPersist();

        public int DecimalPlaces
        {
            get { return Config.DecimalPlaces; }
            set { Config.DecimalPlaces = value; }
        }

        public int nBatches = 20;
    }
}
