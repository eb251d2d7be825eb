using System;
using ClassLibrary1;

namespace PAAppViewer3
{
	/// <summary>
	/// The viewer's error reports, called from catch blocks with the form and the procedure where
	/// the error was caught: PushReport logs the place and shows it; PushRaise logs it and throws
	/// to the caller, whose own handler reports it.
	/// </summary>
	internal static class YHandler
	{
		public static void PushReport(string formName, string procedureName)
		{
			string s = Rr.NoTranslate("An error occurred in") + " " + formName + "." + procedureName + ".";
			LogWriter.WriteLogStamped(s);
			Su.WinformsErrorMessageBox(s);
		}

		public static void PushRaise(string formName, string procedureName)
		{
			LogWriter.WriteLogStamped(formName + "." + procedureName);
			throw new ApplicationException(Rr.NoTranslate("An error occurred in") + " " + formName + "." + procedureName + ".");
		}
	}
}
