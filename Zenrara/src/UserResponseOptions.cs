namespace Zenrara
{
	/// <summary>
	/// Available options for responding to a MessageBox.Show call.
	/// </summary>
	public enum UserResponseOptions
	{
		/// <summary>
		/// Ask the user a question.
		/// </summary>
		Ask,
		/// <summary>
		/// Yes answer received from the user, or assumed in batch.
		/// </summary>
		Yes,
		/// <summary>
		/// No answer received from the user, or assumed in batch.
		/// </summary>
		No,
		/// <summary>
		/// "Cancel" or "Abort" answer received from the user, or assumed in batch.
		/// </summary>
		Cancel,
		/// <summary>
		/// "OK" answer received from the user, or assumed in batch.
		/// </summary>
		OK,
		/// <summary>
		/// "Proceed" answer received from the user, or assumed in batch.
		/// </summary>
		Proceed
	}
}
