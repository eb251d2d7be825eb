namespace Zenrara
{
    #region Usings

    using LDDataset = LD.LDDataset;

    #endregion Usings

    /// <summary>
    /// The extension constant has no leading dot, so add one when building or matching file names.
    /// </summary>
    internal static class ModuleDataSubset
    {
        ///<summary>This is the current schema version of the DataSubset file. 
        ///     Change when DataSubset file schema format is changed.</summary>
        public const int DataSubsetCurrentVersion = 5;

        #region Module variable declarations

        ///<summary>Extension of DataSubset files.</summary>
        public const string DATASUBSET_EXTENSION = "ZenraraP";

        #endregion Module variable declarations
    }
}
