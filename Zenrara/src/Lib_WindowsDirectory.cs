using System.Runtime.InteropServices;
using System.Text;
using LD;
using ClassLibrary1;
namespace Zenrara;
/// <summary>
/// Looks up the Windows folder once and caches it with a trailing separator.
/// </summary>
static class Lib_WindowsDirectory
{

	// Ensures "Windows" is the folder (in the System folder) that stores Windows (eg C:\windows).

	// The Windows folder
	// Windows API Declaration for GetWindowsDirectory
	[DllImport("kernel32", EntryPoint = "GetWindowsDirectoryA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
	public static extern int GetWindowsDirectory(string lpBuffer, int nSize);

	[DllImport("kernel32", EntryPoint = "GetWindowsDirectoryA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
	private static extern int GetWindowsDirectoryBuffer(StringBuilder lpBuffer, int nSize);
	// =========================================================================================
	// Retrieve the Windows directory ( Windows Server 2008 family )
	// Parameters: None
	// Returns: Windows Directory or empty string on failure.
	// =========================================================================================
	private static bool WindowsDirectory_BeenHere;//strings init to ""
	private static string WindowsDirectory_m_WindowsDirectory;

	public static string WindowsDirectory()
	{
		// We make sure the result ends in a slash

		if (!WindowsDirectory_BeenHere)
		{
			// Set before the lookup, so a failed lookup is not retried and the cached value is
			// returned thereafter.
			WindowsDirectory_BeenHere = true;
			// Create a buffer
			WindowsDirectory_m_WindowsDirectory = " ";
			// A 1-char buffer is too small, so the API returns the required size including the
			// terminating null, e.g. 11 for a 10-char path.
			int length = GetWindowsDirectory(WindowsDirectory_m_WindowsDirectory, 1);

			// Check for an error getting windows directory
			if (length == 0)
			{
				// Execution continues after the message with a zero length, giving an empty result
				// plus separator.
				Rr.XrMsgBox("83_An error occurred while attempting to locate the Windows directory.");
			}
			// Resize the buffer and retrieve the Windows directory
			var buffer = new StringBuilder(length);
			GetWindowsDirectoryBuffer(buffer, length);
			WindowsDirectory_m_WindowsDirectory = buffer.ToString();

			// remove null
			if (WindowsDirectory_m_WindowsDirectory.Substring(WindowsDirectory_m_WindowsDirectory.Length - 1) == '\0'.ToString())
				WindowsDirectory_m_WindowsDirectory = WindowsDirectory_m_WindowsDirectory.Substring(0, WindowsDirectory_m_WindowsDirectory.Length - 1);
			// Return
			WindowsDirectory_m_WindowsDirectory = Su.Append_separator(WindowsDirectory_m_WindowsDirectory);
		}
		return WindowsDirectory_m_WindowsDirectory;
	}
}
