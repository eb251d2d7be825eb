using System;

using ClassLibrary1;

using System.Windows;
using System.Windows.Controls;
using LD;

namespace Zenrara;
/// <summary>
/// Keeps up to MAXFILEHISTORY recent files in the File menu, inserted just above the last NBelow
/// items.
/// </summary>
static class Wpf_Module2
{

	/// <summary>
	/// Menu item count before any history is added; zero means not yet captured.
	/// </summary>
	private static int OriginalMenuFileItemsCount = 0;
	private const int MAXFILEHISTORY = 6;
	private const int NBelow = 2; // number of items below file history items e.g. exit

	/// <summary>
	/// Always writes MAXFILEHISTORY entries, padding missing slots with empty strings, newest
	/// first.
	/// </summary>
	public static void SaveFileHistory()
	{
		CConfig.ConfigZenrara.AmwFileHistory.Clear();
		for (var i = 0; i < MAXFILEHISTORY; i++)
		{
			string tagS;
			if (OriginalMenuFileItemsCount + i < ADRAW.mf_wpf.MenuFile.Items.Count)
			{
				var item = (MenuItem)ADRAW.mf_wpf.MenuFile.Items[OriginalMenuFileItemsCount - NBelow + i];
				tagS = item.Tag == null ? null : Convert.ToString(item.Tag);
			}
			else
			{
				tagS = "";
			}
			CConfig.ConfigZenrara.AmwFileHistory.Add(tagS);
		}
	}

	public static void GetFileHistory()
	{
		// Note that the Zenrara and Amoslite Settings files
		// (C:\Users\UserName\AppData\Local\Temp\Resources\Zenrara and ...\Amoslite)
		// have common data in the standard Settings file
		// The AmwFileHistory files are in different folders, however
		// Eg: Zenrara:    C:\Users\UserName\AppData\Local\ZenraraWpf_Zenrara\....Local\.NetFrameWork\user.config
		// Eg: Amoslite:C:\Users\UserName\AppData\Local\ZenraraWpf\....Local\.NetFrameWork\user.config

		// Clear the File History from all appData versions of user.config other than this version
		ClassLibrary1.Su.ClearAppDataOneTime();

		DoOneTime();
		// Read oldest first because each insert goes to the top of the history block, restoring
		// the saved order.
		for (var i = CConfig.ConfigZenrara.AmwFileHistory.Count - 1; i >= 0; i += -1)
		{
			var fileName = CConfig.ConfigZenrara.AmwFileHistory[i];
			if (!string.IsNullOrEmpty(fileName))
				HistoryInsertFile(fileName);
		}
	}

	private static void DoOneTime()
	{
		// Captured only once so later calls don't count history items as original items.
		if (OriginalMenuFileItemsCount == 0)
			OriginalMenuFileItemsCount = ADRAW.mf_wpf.MenuFile.Items.Count;
	}

	public static void Update_file_history_with_project_name() // for wpf
	{
		if(ADRAW.project_name == Rr.Xr("84_Unnamed project"))
			return;

		// we've just read a new drawing
		// soon, the name will be changed to the actual project name
		// but Module2 wants the menu list synchronized to the actual name
		//   (normally, when the file is opened by FormToolbar_FileOpenRead() )

		// get rid of the old filename
		HistoryRemoveFile(LD.CDbfile.TheAmwFileName);

		// insert updated drawing name
		HistoryInsertFile(LD.CDbfile.TheAmwFileName);

	   // Trims the oldest entries, which sit just above the NBelow trailing items, until at most
	   // MAXFILEHISTORY remain.
	   while (ADRAW.mf_wpf.MenuFile.Items.Count - OriginalMenuFileItemsCount > MAXFILEHISTORY)
		  ADRAW.mf_wpf.MenuFile.Items.RemoveAt(ADRAW.mf_wpf.MenuFile.Items.Count - 1 - NBelow);

	}

	private static void HistoryRemoveFile(string fileNameToRemove)
	{
		// Remove any menu items with that file name:

		for (int i = MAXFILEHISTORY - 1; i >= 0; i += -1)
		{
			if (OriginalMenuFileItemsCount + i < ADRAW.mf_wpf.MenuFile.Items.Count)
			{
				var item = (MenuItem)ADRAW.mf_wpf.MenuFile.Items[OriginalMenuFileItemsCount - NBelow + i];
				var tagS = item.Tag == null ? null : Convert.ToString(item.Tag);
				if (tagS == fileNameToRemove)
					ADRAW.mf_wpf.MenuFile.Items.Remove(item);
			}
		}
	}

	private static void HistoryInsertFile(string fileName)
	{
		var zenraraMenuItem = new MenuItem() { Header = InsertEllipsisInPath(fileName), Tag = fileName };
		ADRAW.mf_wpf.MenuFile.Items.Insert(OriginalMenuFileItemsCount - NBelow, zenraraMenuItem);
	}

	internal static void EnableFileHistoryItems(bool TF)
	{
		// Range covers only the history block, skipping the NBelow trailing items.
		for (var i = OriginalMenuFileItemsCount - NBelow; i < ADRAW.mf_wpf.MenuFile.Items.Count - NBelow; i++)
		{
			try
			{
				// some may not be instantiated
				((MenuItem)ADRAW.mf_wpf.MenuFile.Items[i]).IsEnabled = TF;
			}
			catch (Exception)
			{
			}
		}
	}

	// Wpf has apparently toughened up even more with regard to menu items containing null chars and/or an f-ing ampersand
	// ClassLibrary1.SU.InsertEllipsis doesn't work in wpf because PathCompactPath is broken/absent for .Net

	private static readonly System.Drawing.Font InsertEllipsisInPath_theFont = new System.Drawing.Font("Arial", 12);
	/// <summary>
	/// Width 350 at Arial 12 bounds the shortened path; height is not constrained.
	/// </summary>
	private static System.Drawing.Size InsertEllipsisInPath_theSize = new System.Drawing.Size(350, 0); // Here is where I think I know how many characters can fit into a menu item
	private static string InsertEllipsisInPath(string originalPath)
	{
		// Copied because MeasureText with ModifyString rewrites the string's buffer in place.
		var temp = string.Copy(originalPath);
		System.Windows.Forms.TextRenderer.MeasureText(temp, InsertEllipsisInPath_theFont, InsertEllipsisInPath_theSize,
					   System.Windows.Forms.TextFormatFlags.ModifyString | System.Windows.Forms.TextFormatFlags.PathEllipsis);

		// The shortened text is null-terminated inside the original-length buffer, so everything
		// after the null is cut.
		return StringBeforeNull(temp);
	}

	// Cuts off string at index of character "\0"
	private static string StringBeforeNull(string s)
	{
		int index;
		index = s.IndexOf('\0');
		if (index == -1)
		{
			return s;
		}
		else
		{
			return s.Substring(0, index);
		}
	}
}
