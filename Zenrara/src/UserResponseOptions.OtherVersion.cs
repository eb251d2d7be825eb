namespace Zenrara
{
    /// <summary>
    /// Values are implicit, so add new members only at the end to keep existing numbers.
    /// </summary>
    public enum UserResponseOptions
    {
        Ask,
        Yes,
        No,
        Cancel,
        OK, // For usual informational message boxes
		Proceed // Replacement for yes
	};
}
