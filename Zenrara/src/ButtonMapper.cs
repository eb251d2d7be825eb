/*
 * Maps the main window's toolbar toggle buttons to ADRAW.Cmd values and back. A button's command
 * is read from the file name of the Image it shows, not from a stored property. The first call to
 * GetToggleButtonFromCmd fills a 128-slot table from every toolbar in ADRAW.mf_wpf.ToolBarTray1;
 * later calls read only that table.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Control = System.Windows.Controls.Control;

namespace Zenrara
{
	internal class ButtonMapper
	{
		private static ToggleButton[] wpf_ToolMap;
		private static bool ToolMapIsInitialized;
		public static ADRAW.Cmd CommandFromToggleButton(ToggleButton c)
		{
			return CommandFromImage(c.Content as System.Windows.Controls.Image);
		}
		/// <summary>
		/// A button whose content is not an Image maps to NGROUP.
		/// </summary>
		private static ADRAW.Cmd CommandFromImage(System.Windows.Controls.Image anImage)
		{
			if (anImage == null)
			{
				return ADRAW.Cmd.NGROUP;
			}
			else
			{
				var TempImageSource = anImage.Source;
				var TempCharArray = new char[] { '/', '\\', '_' };
				var tempSplit = TempImageSource.ToString().Split(TempCharArray);
				var TempLength = tempSplit.Length;
				// The image source is split on slashes and underscores, and the second-to-last
				// piece is used with its first three characters dropped, so a source ending
				// "/xyz12_rest" yields "12", which is parsed as command 12.
				var s = tempSplit[TempLength - 2];
				return (ADRAW.Cmd)Convert.ToInt32(s.Substring(3));
			}
		}
		public static ToggleButton GetToggleButtonFromCmd(ADRAW.Cmd aCmd)
		{
			ToggleButton atb = null;
			try
			{
				if (ButtonMapper.ToolMapIsInitialized == false)
				{
					// If the table build throws, the flag stays false and the next call tries
					// again.
					Wpf_InitializeToolMap();
					ButtonMapper.ToolMapIsInitialized = true;
				}
				if ((int)aCmd > 0)
				{
					// Commands 1 to 128 use slots 0 to 127; zero or negative gives null, and above
					// 128 the index exception is swallowed and null is returned.
					atb = wpf_ToolMap[(int)aCmd - 1];
				}
			}
			catch (System.Exception)
			{
				// Clear Exception
			}
			return atb;
		}


		public static void Wpf_InitializeToolMap()
		{
			ButtonMapper.wpf_ToolMap = new ToggleButton[128];
			foreach (System.Windows.Controls.ToolBar ToolBar in ADRAW.mf_wpf.ToolBarTray1.ToolBars)
			{
				// Cast to object: you can enumerate the Controls in the collection.
				foreach (object o in ToolBar.Items)
				{
					ToggleButton e = o as System.Windows.Controls.Primitives.ToggleButton;
					if (e != null)
					{
						ADRAW.Cmd a = CommandFromToggleButton(e);
						Trace.Assert(Convert.ToInt32(a) > 0 && Convert.ToInt32(a) <= 128, "Assertion Failed");
						// If two buttons decode to the same command, the later one in toolbar
						// order takes the slot.
						wpf_ToolMap[(int)a - 1] = e;
					}
				}
			}
		}
	}
}
