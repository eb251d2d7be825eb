namespace PImputerMC
{
    /// <summary>
    /// What is known about one cell of a group's data: its value (constant), nothing (missing), or
    /// a bound it lies beyond (a lower bound, possibly with an upper one too, or only an upper bound).
    /// </summary>
    public enum ConstraintType
    {
        ConstantData = 0,
        MissingData = 1,
        LowerBound = 2,
        UpperBound = 3
    }
}
