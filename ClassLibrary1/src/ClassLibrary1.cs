/*
 * These are Windows Forms helpers and numeric utilities: path splitting, context help for
 * controls, a chi-square tail probability, numeric string classes, settings from a text file,
 * version arithmetic and saved fonts. For help, F1 key handlers and HelpRequested handlers find
 * the control under the pointer or the one raising the event. GetHelpSubFile then turns it into a
 * help file name, and Su.ShowHelpByFileName opens that file. One static CContextHelper is created
 * and loaded on first use and shared by those lookups. Technical reads technical.txt once, on the
 * first call to any of its accessors, and keeps the settings in static fields.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.ComponentModel;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.Serialization.Formatters.Soap;
using RDotNet;
using System.Text.Json;

namespace ClassLibrary1
{
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class CPathDivide
	{

		/// <summary>
		/// Set only by ReInitialize; the three parts below are derived from it and hold no
		/// separator and no dot.
		/// </summary>
		private string mFullPath;

		private string mDirectory;

		private string mNameOnly;

		private string mExtension;

		/// <summary>
		/// Splits at the last backslash or slash and then at the last dot of the remaining name. With no
		/// separator, Directory is "". With no dot, or a trailing dot, Extension is "". Example:
		/// "C:\a\b.txt" gives "C:\a", "b", "txt". A dot only in a folder name is not used, because
		/// the dot search runs on the name alone.
		/// </summary>
		public void ReInitialize(string xFullpath)
		{
			mFullPath = xFullpath;
			checked
			{
				// num is one past the last separator, so 0 means none was found. For "C:\a\b.txt"
				// the separator is at 4, num is 5, the directory is the first 4 characters and the
				// name is "b.txt".
				int num = xFullpath.LastIndexOfAny(new[] { '\\', '/' }) + 1;
				string text;
				if (num == 0)
				{
					mDirectory = "";
					text = xFullpath;
				}
				else
				{
					mDirectory = xFullpath.Substring(0, num - 1);
					text = xFullpath.Substring(num);
				}

				// This uses the same one-past rule on the name. "b.txt" has its dot at 1, so num
				// is 2, giving "b" and "txt". A name like ".cfg" gives an empty NameOnly and
				// Extension "cfg".
				num = text.LastIndexOf(".") + 1;
				if (num == 0)
				{
					mNameOnly = text;
					mExtension = "";
				}
				else
				{
					if (num == text.Length)
					{
						mNameOnly = text.Substring(0, num - 1);
						mExtension = "";
					}
					else
					{
						mNameOnly = text.Substring(0, num - 1);
						mExtension = text.Substring(num);
					}
				}
			}
		}

		public string Directory
		{
			get
			{
				return mDirectory;
			}
		}

		public string NameOnly
		{
			get
			{
				return mNameOnly;
			}
		}

		public string Extension
		{
			get
			{
				return mExtension;
			}
		}

		public string FullPath
		{
			get
			{
				return mFullPath;
			}
		}

		public string NamePlusExtension
		{
			get
			{
				// The dot is added even when Extension is empty, so a name "b" comes back as "b.".
				return mNameOnly + "." + mExtension;
			}
		}

		public CPathDivide(string FullPath)
		{
			ReInitialize(FullPath);
		}
	}
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class HelpHelper
	{

		/// <summary>
		/// Created and loaded on first use by InitializeAsNeeded; later calls reuse the same loaded
		/// helper.
		/// </summary>
		private static CContextHelper mContextHelper;

		private static void InitializeAsNeeded()
		{
			if (mContextHelper == null)
			{
				mContextHelper = new CContextHelper();
				mContextHelper.GetContextIDs("ZenraraReference");
			}
		}

		/// <summary>
		/// The file name is found by trying these in order: a Tag holding "/", passed through
		/// BestHtmFileName; the control's what's-this ID; its help ID; the form's help ID, mapped
		/// to a file name; a "see-" Tag; and last, prefix + Name + ".html". Text boxes, panels and
		/// tab controls return "" when nothing earlier matched.
		/// </summary>
		public static string GetHelpSubFile(Control theControl, string prefix)
		{
			InitializeAsNeeded();
			// The parts inside a NumericUpDown are its child controls, so help for them is
			// resolved through the NumericUpDown itself.
			if (theControl.Parent is NumericUpDown)
			{
				theControl = theControl.Parent;
			}
			string text;

			if (theControl.Tag != null && Convert.ToString(theControl.Tag).IndexOf("/") != -1)
			{
				text = CContextHelper.BestHtmFileName(Convert.ToString(theControl.Tag));
				if (!string.IsNullOrEmpty(text))
				{
					return text;
				}
			}
			int num = CContextHelper.GetWhatsThisContextID(theControl);
			// Both 0 and 999 count as no ID here, so the search widens to the control's help ID
			// and then to its containing form.
			if (num == 0 || num == 999)
			{
				num = CContextHelper.GetHelpID(theControl);
			}
			if (num == 0 || num == 999)
			{
				Form containingForm = GetContainingForm(theControl);
				if (containingForm != null)
				{
					num = CContextHelper.GetHelpID(containingForm);
				}
			}
			if (num != 0 && num != 999)
			{
				string text2 = mContextHelper.HtmFileNameFromContextID(num.ToString());
				// A result that is only ".htm" or ".html", in any case, is treated like an empty
				// one, and the lookup falls through to the tag and name rules.
				if (!string.IsNullOrEmpty(text2) && Operators.CompareString(text2.ToLower(), ".htm", false) != 0 && Operators.CompareString(text2.ToLower(), ".html", false) != 0)
				{
					return text2;
				}
			}
			if (theControl.Tag != null && Convert.ToString(theControl.Tag).StartsWith("see-"))
			{
				// Example: Tag "see-Options" with prefix "dlg_" gives "dlg_Options.html";
				// Substring(4) drops the "see-".
				return prefix + Convert.ToString(theControl.Tag).Substring(4) + ".html";
			}
			if (theControl is TextBox | theControl is Panel | theControl is TabControl)
			{
				return "";
			}
			return prefix + theControl.Name + ".html";
		}

		/// <summary>
		/// Tests each visible item against the pointer with strict bounds, so the edges are
		/// excluded. A hit item with a Tag has that Tag copied onto the strip, so GetHelpSubFile
		/// resolves it through the strip itself.
		/// </summary>
		private static void HelpForRegularToolBarButton(ToolStrip theToolStrip, string prefix, KeyEventArgs e)
		{
			e.Handled = false;
			checked
			{
				if (theToolStrip.Items.Count > 0)
				{
					foreach (ToolStripItem toolStripItem in theToolStrip.Items)
                    {
						if (toolStripItem.Visible)
						{
							Point point = theToolStrip.PointToClient(Cursor.Position);
							if (point.X > toolStripItem.Bounds.X && point.X < toolStripItem.Bounds.Right)
							{
								if (point.Y > toolStripItem.Bounds.Y && point.Y < toolStripItem.Bounds.Bottom)
								{
									if (toolStripItem.Tag != null)
									{
										theToolStrip.Tag = toolStripItem.Tag;
										string helpSubFile = GetHelpSubFile(theToolStrip, prefix);
										if (!string.IsNullOrEmpty(helpSubFile))
										{
											Su.ShowHelpByFileName(helpSubFile);
											BringContainingFormToFront(theToolStrip);
											e.Handled = true;
											// Stops at the first item that yields a file. When no
											// item does, e.Handled stays false and
											// FindControlUnderMousePointer goes on to the next
											// control.
											break;
										}
									}
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Entry point for KeyUp events; any exception from the help search goes to GEHandler and
		/// does not leave the event.
		/// </summary>
		public static void KeyUpHelpGEHandler(Control parentControl, string prefix, KeyEventArgs e)
		{
			try
			{
				KeyUpHelp(parentControl, prefix, e);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		private static void KeyUpHelp(Control parentControl, string prefix, KeyEventArgs e)
		{
			e.Handled = false;
			// Plain F1 first tries the control under the pointer. Shift+F1 skips that search and
			// goes straight to help for the containing form.
			if (e.KeyData == (Keys.F1 | Keys.Shift) || e.KeyData == Keys.F1)
			{
				if (e.KeyData == Keys.F1)
				{
					FindControlUnderMousePointer(parentControl, prefix, e);
					if (e.Handled)
					{
						return;
					}
					// When the search on a tab page finds nothing, it runs again over the whole
					// containing form.
					if (parentControl is TabPage)
					{
						FindControlUnderMousePointer(GetContainingForm(parentControl), prefix, e);
						if (e.Handled)
						{
							return;
						}
					}
				}
				// Reached for Shift+F1, and for F1 when no control under the pointer produced a
				// help file.
				Su.ShowHelpByFileName(GetHelpSubFile(GetContainingForm(parentControl), prefix));
				BringContainingFormToFront(parentControl);
				e.Handled = true;
			}
		}

		private static void FindControlUnderMousePointer(Control parentControl, string prefix, KeyEventArgs e)
		{
			MyControlCollection controlsOnControl = Su.GetControlsOnControl(parentControl);
			checked
			{
				Point cursorPosition = Cursor.Position;
				foreach (Control control in controlsOnControl)
				{
					// Container types are skipped, so a pointer over a container hits the controls
					// it holds. One more dock-area type is excluded by comparing its ToString()
					// text, with no reference to the type itself.
					if (!(control is TabControl) && !(control is TabPage) && !(control is GroupBox) && !(control is Panel) && !(control is MdiClient) && !(control is ToolStripContainer) && !(control is ToolStripContentPanel) && !(control is SplitContainer) && !(control is SplitterPanel) && !(control is ToolStripPanel) && !string.Equals(control.ToString(), "Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea", StringComparison.OrdinalIgnoreCase))
					{
						ToolStrip toolStrip = control as ToolStrip;
						if (toolStrip != null)
						{
							HelpForRegularToolBarButton(toolStrip, prefix, e);
							if (e.Handled)
							{
								return;
							}
						}
						else if (control.Visible)
						{
							Point point = control.PointToClient(cursorPosition);
							// Strict bounds: a pointer exactly on the left or top edge, at
							// coordinate 0, does not count as inside.
							if (point.X > 0 && point.X < control.Width && point.Y > 0 && point.Y < control.Height)
							{
								string helpSubFile = GetHelpSubFile(control, prefix);
								if (!string.IsNullOrEmpty(helpSubFile))
								{
									Su.ShowHelpByFileName(helpSubFile);
									e.Handled = true;
									break;
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Help is shown only if the left mouse button is down when the event runs; the form is
		/// brought to the front in either case.
		/// </summary>
		public static void HandleHelpRequestedGEHandler(string helpPrefix, object sender, HelpEventArgs hlpevent)
		{
			try
			{
				Control control = (Control)sender;
				if (Control.MouseButtons == MouseButtons.Left)
				{
					Su.ShowHelpByFileName(GetHelpSubFile(control, helpPrefix));
					hlpevent.Handled = true;
				}
				BringContainingFormToFront(control);
			}
			catch (Exception ex)
			{
				GEHandlerModule.GEHandler(ex);
			}
		}

		public static void BringContainingFormToFront(Control aControl)
		{
			Form containingForm = GetContainingForm(aControl);
			if (containingForm != null)
			{
				containingForm.BringToFront();
			}
		}

		/// <summary>
		/// Walks up the Parent links and returns null when no ancestor is a Form, or when aControl
		/// is null.
		/// </summary>
		public static Form GetContainingForm(Control aControl)
		{
			Control control = aControl;
			while (control != null && !(control is Form))
			{
				control = control.Parent;
			}
			return (Form)control;
		}

		/// <summary>
		/// Panels and tab controls get the handler only when their Tag starts with "see-"; every
		/// other listed control always gets it.
		/// </summary>
		public static void AddHelpRequestedHandlers(Form theForm, HelpEventHandler HandleHelpRequested)
		{
			foreach (Control control in Su.GetControlsOnControl(theForm))
			{
				bool flag = false;
				if (control.Tag != null && Convert.ToString(control.Tag).StartsWith("see-"))
				{
					flag = true;
				}
				else if (!(control is Panel) && !(control is TabControl))
				{
					flag = true;
				}
				if (flag)
				{
					control.HelpRequested += HandleHelpRequested;
				}
			}
		}

		public static void ShowByControl(Control aControl, string prefix)
		{
			Su.ShowHelpByFileName(GetHelpSubFile(aControl, prefix));
			BringContainingFormToFront(aControl);
		}

		/// <summary>
		/// Example: "Intro.HTM" becomes "Intro.HTMl", which then matches ".html" and opens as a
		/// file. "1234" has neither ending and is looked up as a context ID.
		/// </summary>
		public static bool ShowByFileNameOrContextID(string nameOrContextID)
		{
			if (nameOrContextID.ToLower().EndsWith(".htm"))
			{
				nameOrContextID += "l";
			}
			if (nameOrContextID.ToLower().EndsWith(".html"))
			{
				return ShowByFileName(nameOrContextID);
			}
			return ShowByContextID(nameOrContextID);
		}

		public static bool ShowByContextID(string strContextID)
		{
			InitializeAsNeeded();
			string text = mContextHelper.HtmFileNameFromContextID(strContextID);
			if (string.IsNullOrEmpty(text))
			{
				return false;
			}
			return ShowByFileName(text);
		}

		/// <summary>
		/// The file is looked up in the "HTML\" folder under the help path. Returns false when the
		/// file does not exist or when Process.Start throws, which is reported through GEHandler
		/// first.
		/// </summary>
		public static bool ShowByFileName(string htmlFileName)
		{
			string text = GetPaths.GetHelpPath() + "HTML\\" + htmlFileName;
			bool result;
			checked
			{
				try
				{
					if (!System.IO.File.Exists(text))
					{
						result = false;
					}
					else
					{
						Process.Start(text);
						result = true;
					}
				}
				catch (Exception ex)
				{
					GEHandlerModule.GEHandler(ex);
					result = false;
				}
			}
			return result;
		}

		public static void ShowContents(Control parentControl)
		{
			Su.ShowHelpByFileName("index.html");
		}
	}
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class MathLib
	{

		/// <summary>
		/// Returns the upper-tail probability P(X &gt; f) for a chi-square with df degrees of
		/// freedom, via the regularized upper incomplete gamma with x = f/2 and a = df/2. Example:
		/// f = 2, df = 2 gives x = 1, a = 1; the series sum is e−1, and the result is 1 − (e−1)/e =
		/// 1/e ≈ 0.368.
		/// </summary>
		public static double ChiSquare(double f, double df)
		{
			double num = 0.5 * f;
			double num2 = 0.5 * df;
			if (num <= 0.0)
			{
				return 1.0;
			}
			double num3 = num2;
			double num4 = 1.0;
			double num5 = 0.0;
			double num6;
			double num7;
			// For large x with a ≤ x, an asymptotic series gives the upper tail directly (num6 =
			// 0, divisor x). Its terms shrink through (a−1)/x, (a−2)/x and so on, and the loop
			// stops once adding a term no longer raises the sum.
			if (num >= 13.0 && num2 <= num)
			{
				num6 = 0.0;
				num7 = num;
				double num8;
				do
				{
					num8 = num5;
					num5 += num4;
					num3 -= 1.0;
					double num9 = num3 / num;
					num4 *= num9;
				}
				while (num5 > num8);
			}
			else
			{
				// The power series gives the lower tail. With num6 = 1 and divisor −a, the final
				// line returns 1 minus the lower tail, which is again the upper tail. The loop
				// ends when the terms are too small to change the sum.
				num6 = 1.0;
				num7 = -num2;
				double num8;
				checked
				{
					do
					{
						num8 = num5;
						num5 += num4;
						num3 += 1.0;
						num4 = num4 * num / num3;
					}
					while (num5 > num8);
				}
			}
			// Logs are used so that e^−x, x^a and Γ(a) are combined without overflow; exponents at
			// or below −600 make the term 0.
			double num10 = Math.Log(num5) - num + num2 * Math.Log(num) - LogGamma(num2);
			if (num10 > -600.0)
			{
				num10 = Math.Exp(num10);
			}
			else
			{
				num10 = 0.0;
			}
			return num10 / num7 + num6;
		}

		/// <summary>
		/// Stirling series for ln Γ(z), valid for large z. For z ≤ 13 the recurrence Γ(z) =
		/// Γ(z+n)/(z(z+1)…(z+n−1)) with n = floor(14 − z) moves z above 13. Example: z = 1
		/// multiplies 1·2·…·13 and evaluates at 14, then subtracts ln 13!.
		/// </summary>
		public static double LogGamma(double z)
		{
			double num = z;
			double num2 = 0.0;
			if (num <= 13.0)
			{
				int num3 = Convert.ToInt32(Math.Floor(14.0 - num));
				num2 = 1.0;
				checked
				{
					for (int i = 0; i < num3; i++)
					{
						num2 *= num;
						num += 1.0;
					}
					num2 = Math.Log(num2);
				}
			}
			double num4 = num * num;
			return (0.0833333333 - (0.00277777777 - 0.000793650793 / num4) / num4) / num + 0.918938533 - num + (num - 0.5) * Math.Log(num) - num2;
		}
	}
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class Conversions
	{

		[DllImport("Zenrara.GraphicsU.dll", CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
		public static extern int ClassifyNonNumericStringW(ref byte X, int cp);

		/// <summary>
		/// Codes 1 to 4 from Classify_string are the numeric classes. 5 and 26 come from empty text
		/// or text that is not a number.
		/// </summary>
		public static bool IsDouble(string s)
		{
			return Classify_string(s, 1) <= 4;
		}

		public static int Classify_string_monitor(string x, int K)
		{
			return Classify_string(x, K);
		}

		/// <summary>
		/// For text that NumericHelper.IsNumeric accepts: a positive integer gives 1, zero gives 2,
		/// a negative integer gives 3 and any other number gives 4. Empty text gives 26 before any
		/// parsing.
		/// </summary>
		public static int Classify_string(string x, int K)
		{
			if (x.Length == 0)
			{
				return 26;
			}
			int result;

			if (NumericHelper.IsNumeric(x))
			{
				if (IsInteger(x))
				{
					if (double.Parse(x) > 0.0)
					{
						result = 1;
					}
					else
					{
						if (double.Parse(x) == 0.0)
						{
							result = 2;
						}
						else
						{
							result = 3;
						}
					}
				}
				else
				{
					result = 4;
				}
			}
			else
			{
				result = IFaceToClassifyNonNumericStringW(x, K);
			}
			return result;
		}

		public static bool IsInteger(string x)
		{
			checked
			{
				try
				{
					// int.Parse rejects decimal points, exponents and values outside Int32, and
					// the catch turns that into false. So "3.0" and "3000000000" are not integers
					// here.
					if ((double)int.Parse(x) == double.Parse(x))
					{
						return true;
					}
					else
					{
						return false;
					}
				}
				catch (Exception)
				{
					return false;
				}
			}
		}

		public static int IFaceToClassifyNonNumericStringW(string x, int K)
		{
			// A number still being typed (a sign, a point, an exponent without digits) gives 26; other text 5.
			return System.Text.RegularExpressions.Regex.IsMatch(x, @"^\s*[-+]?(\.?|\d+\.?\d*([eE][-+]?)?|\.\d+([eE][-+]?)?)\s*$") ? 26 : 5;
		}
	}

	public class HideShutdownErrorsException : ApplicationException
	{

		public HideShutdownErrorsException(string ErrMsg) : base(ErrMsg)
		{
		}
	}

	public class UserDefinedEstimandException : ApplicationException
	{

		public UserDefinedEstimandException(string ErrMsg) : base(ErrMsg)
		{
		}

	}

	public class Technical
	{

		/// <summary>
		/// Set before the file is read. If a bad line throws partway through, later calls do not
		/// read the file again, and the settings parsed before that line stay in effect.
		/// </summary>
		private static bool BeenHere = false;

		private static int m_PauseAtThinningRatio = 1000000000;

		private static int m_PauseAtSamples = 1000000000;

		private static bool m_Preview = false;

		private static bool m_DisplayDoubleBrackets = false;

		private static bool m_DefaultViewers = false;

		private static bool m_ParseTree = false;

		public static void Initialize()
		{
			if (BeenHere)
			{
				return;
			}
			BeenHere = true;
			// The file has one setting per line, and '#' starts a comment. Example: "pauseat =
			// 500, 10" sets samples to 500 and the thinning ratio to 10. The flags preview,
			// displaydoublebrackets, defaultviewers and parsetree take no '='.
			string text = Su.GetAppDataPath() + "technical.txt";
			if (File.Exists(text))
			{
				using (StreamReader streamReader = new StreamReader(text, System.Text.Encoding.Default, true))
				{
					while (!streamReader.EndOfStream)
					{
						string text2 = streamReader.ReadLine();
						string originalLine = text2;
						int num = text2.IndexOf('#');
						if (num != -1)
						{
							text2 = text2.Substring(0, num);
						}
						text2 = text2.Trim();
						if (!String.IsNullOrEmpty(text2))
						{
							string[] array = text2.Split(new char[]
							{
							'='
							});
							// A line with no '=' keeps this one-element array, so a bare "pauseat"
							// fails the two-value check below.
							string[] array2 = new string[]
							{
							""
							};
							checked
							{
								switch (array.Length)
								{
									case 2:
										{
											array2 = array[1].Split(new char[]
											{
									','
											});
											for (int i = 0; i < array2.Length; i++)
											{
												array2[i] = array2[i].Trim();
											}
											break;
										}
									case 0:
									case 1:
										break;
									default:
										{
											throw new Exception("The following line has too many '=' signs.\r\n\r\n" + text2);
										}
								}
								// Spaces inside the key are removed and it is lowercased, so
								// "Pause At" matches "pauseat".
								string text3 = array[0].Replace(" ", "").ToLower();
								if (Operators.CompareString(text3, "pauseat", false) == 0)
								{
									// Each of these helpers always throws, so the int.Parse calls
									// below run only after the check has passed.
									if (array2.Length != 2 || !NumericHelper.IsNumeric(array2[0]) || !NumericHelper.IsNumeric(array2[1]))
									{
										ShouldHaveTwoIntegers(originalLine);
									}
									m_PauseAtSamples = int.Parse(array2[0]);
									m_PauseAtThinningRatio = int.Parse(array2[1]);
								}
								else
								{
									if (Operators.CompareString(text3, "preview", false) == 0)
									{
										// array.Length is 2 whenever an '=' is present, so even
										// "preview=" with nothing after it is rejected.
										if (array.Length != 1)
										{
											ShouldHaveZeroArguments(originalLine);
										}
										m_Preview = true;
									}
									else
									{
										if (Operators.CompareString(text3, "displaydoublebrackets", false) == 0)
										{
											if (array.Length != 1)
											{
												ShouldHaveZeroArguments(originalLine);
											}
											m_DisplayDoubleBrackets = true;
										}
										else
										{
											if (Operators.CompareString(text3, "defaultviewers", false) == 0)
											{
												if (array.Length != 1)
												{
													ShouldHaveZeroArguments(originalLine);
												}
												m_DefaultViewers = true;
											}
											else
											{
												if (Operators.CompareString(text3, "parsetree", false) == 0)
												{
													if (array.Length != 1)
													{
														ShouldHaveZeroArguments(originalLine);
													}
													m_ParseTree = true;
												}
												else
												{
													UnrecognizedLine(originalLine);
												}
											}
										}
									}
								}
							}
						}
					}
				}
			}
		}

		public static bool EnableStan()
		{
			return true;
		}

		private static void ShouldHaveZeroArguments(string originalLine)
		{
			throw new Exception("The following line in technical.txt should have no 'equals' sign.\r\n\r\n" + originalLine);
		}

		private static void ShouldHaveTwoIntegers(string originalLine)
		{
			throw new Exception("The following line in technical.txt should specify two comma-separated Integer values after the 'equals' sign.\r\n\r\n" + originalLine);
		}

		private static void UnrecognizedLine(string originalLine)
		{
			throw new Exception("The following line in technical.txt is not recognized.\r\n\r\n" + originalLine);
		}

		/// <summary>
		/// Each accessor calls Initialize first, so the file is read by whichever accessor runs
		/// first.
		/// </summary>
		public static int PauseAtThinningRatio()
		{
			Initialize();
			return m_PauseAtThinningRatio;
		}

		public static int PauseAtSample()
		{
			Initialize();
			return m_PauseAtSamples;
		}

		public static bool Preview()
		{
			Initialize();
			return m_Preview;
		}

		public static bool DisplayDoubleBrackets()
		{
			Initialize();
			return m_DisplayDoubleBrackets;
		}

		public static bool DefaultViewers()
		{
			Initialize();
			return m_DefaultViewers;
		}

		public static bool ParseTree()
		{
			Initialize();
			return m_ParseTree;
		}
	}
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public static class ModBuildNumber
	{
		// The version as major*100 + minor*10 + revision, from the build number in the source.
		public static int GetCurrentVersionU()
		{
			// Example: 5906770 / 1000 gives 5906 with integer division.
			return GetBuildNumberInSource() / 1000;
		}

		public static int GetBuildNumberInSource()
		{
			return (5906) * 1000 + 770;
		}

		public static double GetReleaseForLicensing()
		{
			return GetRelease();
		}

		public static double GetRelease()
		{
			// Example: 5906 × 0.01 gives 59.06.
			return checked((double)GetCurrentVersionU() * 0.01);
		}

		public static int GetMajorVersion()
		{
			// Example: 5906 / 100 gives 59.
			return checked(GetCurrentVersionU() / 100);
		}

		public static string GetFolderNameFromVersion()
		{
			return checked(GetMajorVersion()).ToString();
		}

		public static string GetFullVersionForDisplay()
		{
			// Builds the string from all digits but the last two, then the second to last, then
			// the last, joined by dots. 5906 gives "59.0.6". The version needs at least two
			// digits.
			string text = checked(GetCurrentVersionU()).ToString();
			int num2 = default;
			checked
			{
				int length = text.Length;
				string[] array = new string[5]
				{
				text.Substring(0, length - 2),
				".",
				null,
				null,
				null
				};
				int num = length - 2;
				array[2] = text.Substring(num, 1);
				array[3] = ".";
				num2 = text.Length;
				array[4] = text.Substring(num2 - 1);
				return string.Concat(array);
			}
		}

		public static string GetRegistryKeyFromVersion_unused()
		{
			// Example: 5906 / 100 gives "59.0".
			return checked((GetCurrentVersionU() / 100).ToString() + ".0");
		}
	}
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public class CWhatsThis
	{

		public static Control gWhatsThisControl;

		public static Form gWhatsThisForm;
	}
	[EditorBrowsable(EditorBrowsableState.Advanced)]
	public static class Lib_FontDialog
	{
		public static Font NewFormsFontFromOldUsingFontDialog(Font oldFont)
		{
			System.Windows.Forms.FontDialog fontDialog = new System.Windows.Forms.FontDialog();
			fontDialog.Font = oldFont;
			fontDialog.ShowEffects = false;
			// The dialog result is not checked; the dialog's Font is returned either way.
			fontDialog.ShowDialog();
			return fontDialog.Font;
		}

		public static void CopyFont(Control Source, Control target)
		{
			target.Font = Source.Font;
			target.ForeColor = Source.ForeColor;
		}

		/// <summary>Applies the font saved in the section, if any.</summary>
		public static void GetFontSettingsFromRegistry(Control c, string section, CRegSettings reg)
		{
			string name = reg.GetSetting_Renamed(section, "FontName", "");
			if (string.IsNullOrEmpty(name)) return;
			// Only the name has to be saved. The size falls back to the control's current point
			// size, and bold and italic fall back to false.
			c.Font = new Font(name, (float)reg.GetSettingD(section, "FontSize", c.Font.SizeInPoints),
				Su.GetFontStyle(reg.GetSettingB(section, "FontBold", false), reg.GetSettingB(section, "FontItalic", false), false, false));
		}

		/// <summary>Lets the user pick a font for the control and saves it in the section.</summary>
		public static void SetFont(Control c, System.Windows.Forms.FontDialog dialog, string section, CRegSettings reg)
		{
			dialog.Font = c.Font;
			// On Cancel the control's font and the saved settings stay as they were.
			if (dialog.ShowDialog() != DialogResult.OK) return;
			c.Font = dialog.Font;
			reg.SaveSetting_Renamed(section, "FontName", c.Font.Name);
			// Stored in points, which matches the point-based Font constructor used when
			// GetFontSettingsFromRegistry reads it back.
			reg.SaveSettingD(section, "FontSize", c.Font.SizeInPoints);
			reg.SaveSettingB(section, "FontBold", c.Font.Bold);
			reg.SaveSettingB(section, "FontItalic", c.Font.Italic);
		}
	}
}
