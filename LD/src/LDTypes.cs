namespace MiscZenraraTypes
{
    /// <summary>
    /// The kind of a group's data source, as the engine and the model files carry it. -1 marks a
    /// source not yet known.
    /// </summary>
    public enum CDatabaseFormat
    {
        Unknown = -1,
        FT_NONE = 0,
        DBF_FFREE,
        Ascii,
        Access,
        dBase,
        Excel,
        FoxPro,
        Spss,
        RData,
        Rds,
        ZenraraRecode,
        Odbc,
        ExMoments
    }
}

namespace LD
{
    /// <summary>Type of a data-file column: numeric or character.</summary>
    public enum VarType
    {
        VDouble = 0,
        VString = 1
    }

    /// <summary>A variable's VType is 0 when it is numeric and its width when it is character.</summary>
    public enum VariableCharacterType
    {
        Numeric = 0,
        Character = 1
    }

    /// <summary>How a data-file variable appears in the path diagram.</summary>
    public enum VariableModelRoleType
    {
        NotInModel = 0,
        Rectangle = 1,
        Ellipse = 2
    }

    /// <summary>
    /// Values of CDbci.DbaseType, which the model file stores as a number (3 for R files, 4 for
    /// text files).
    /// </summary>
    public static class VariableDataBaseType
    {
        public const int Uninitialized = 0;
        public const int MDB = 1;
        public const int SPSS = 2;
        public const int R = 3;
        public const int Text = 4;
        public const int Excel = 5;
        public const int DBase = 6;
        public const int FoxPro = 7;
    }
}
