namespace AF
{
    /// <summary>The options of the data imputation program.</summary>
    internal static class Options
    {
        public static CImputationOptions ImputationOptions = new CImputationOptions();
    }

    /// <summary>
    /// Bayesian imputation: the completed data sets are drawn at least NObservations draws apart
    /// in total, and sampling goes on until the autocorrelations of the draws fall below RMax; the
    /// random walk's proposal scale is TuningParameter. Setting the options resets the start
    /// positions and the change flags.
    /// </summary>
    internal class CImputationOptions
    {
        public int NObservations = 10000;
        public double RMax = 0.1;
        public double TuningParameter = 0.7;
        public int StartPositionGrid;
        public int StartPositionRaster;
        public bool nResultsChanged;
        public bool OuterFilesChanged;
    }
}
