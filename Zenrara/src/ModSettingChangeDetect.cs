/*
 * Guards numeric formatting against Windows regional settings. SettingChangeInit records the
 * decimal symbol and the digit grouping symbol, and SettingsWereChanged compares the current
 * symbols against that record. CheckForNewInconsistency and SettingsInconsistent warn when a
 * number does not survive a format-and-parse round trip, or when the decimal and grouping symbols
 * are the same. Both symbols are found by formatting sample numbers and reading characters out of
 * the result.
 */
#pragma warning disable CS0164 //Disable warnings about unused labels
#pragma warning disable CS0219 //Disable warnings about unused variables

using ClassLibrary1;
using Microsoft.VisualBasic;
using System;
using static Zenrara.ADRAW;
using static Zenrara.MODULE2;
using static Zenrara.MformCode;
using static Zenrara.MODULE1;
using static Zenrara.Module1a;
using static Zenrara.Module1c;
using static Zenrara.Module1d;

namespace Zenrara
	{
	internal static class ModSettingChangeDetect
		{
		private static string OriginalDecimalSymbol;
		private static string OriginalDigitGrouping;
		/// <summary>
		/// Once a change has been found this stays true, so every later call to SettingsWereChanged
		/// reports a change, even if the settings are put back.
		/// </summary>
		private static bool SettingsWereChanged_PreviousChangeFound;

		/// <summary>
		/// Must run before SettingsWereChanged. Until it does, the recorded symbols are null and
		/// any comparison counts as a change.
		/// </summary>
		public static void SettingChangeInit () //Zenrara calls this when it starts up
			{
			OriginalDecimalSymbol = CurrentDecimalSymbol ();
			OriginalDigitGrouping = GroupingSymbol ("Standard");
			}

		private static bool CalculationsInconsistent () //This is my main concern
			{
			// Formats 3.14 with an empty format string and parses it back under the current
			// culture; any result other than 3.14 counts as inconsistent.
			if (Convert.ToDouble (Strings.Format (3.14, "")) != 3.14)
				{
				return true;
				}
			else
				{
				return false;
				}
			}

		public static void CheckForNewInconsistency () //Here when the user choses Analysis Properties to see whether they've changed the settings
			{
			string t = Rr.Xr ("985_The current Control Panel settings can produce incorrect results. It is recommended that you exit from Zenrara without saving your path diagram.");
			// The round-trip test is checked first, and the equal-symbols message shows only when
			// the round trip succeeds. Either way the user is only warned and nothing is returned.
			if (CalculationsInconsistent ())
				{
				string s = Rr.Xr ("983_In Control Panel, please make sure that 'Decimal symbol' on the Number tab is different from 'Digit grouping symbol' on the Currency tab.")
					+ " "
					+ t;
				_ = Interaction.MsgBox (s, MsgBoxStyle.Critical | MsgBoxStyle.Question | MsgBoxStyle.SystemModal);
				}
			else if (string.Equals (CurrentDecimalSymbol (), GroupingSymbol ("Standard"), StringComparison.OrdinalIgnoreCase))
				{
				string s = Rr.Xr ("984_In Control Panel, please make sure that 'Decimal symbol' on the Number tab is different from 'Digit grouping symbol' on the Number tab.")
					+ " "
					+ t;
				_ = Interaction.MsgBox (s, MsgBoxStyle.Critical | MsgBoxStyle.Question | MsgBoxStyle.SystemModal);
				}
			}

		/// <summary>
		/// Uses the same two checks in the same order as CheckForNewInconsistency. Returns true
		/// after showing a warning, and false with no message when both checks pass.
		/// </summary>
		public static bool SettingsInconsistent () //Zenrara calls this at shut-down
			{
			if (CalculationsInconsistent ())
				{
				string s = Rr.Xr ("975_Zenrara is obtaining inconsistent numerical results. After Zenrara closes, please check Regional Settings for consistency.");
				s = s + "\r\n\r\n" + Rr.Xr ("976_Select Settings from the Windows Start menu. Then select Control Panel. In Control Panel, double-click Regional Settings.");
				s = s + " " + Rr.Xr ("977_In Regional Settings Properties, make sure that 'Decimal symbol' on the Number tab is different from 'Digit grouping symbol' on the Currency tab.");
				_ = Interaction.MsgBox (s, MsgBoxStyle.Critical | MsgBoxStyle.Question | MsgBoxStyle.SystemModal);
				return true;
				}
			else if (string.Equals (CurrentDecimalSymbol (), GroupingSymbol ("Standard"), StringComparison.OrdinalIgnoreCase))
				{
				string s = Rr.Xr ("978_After Zenrara closes, please check Regional Settings for consistency.");
				s = s + "\r\n\r\n" + Rr.Xr ("979_Select Settings from the Windows Start menu. Then select Control Panel. In Control Panel, double-click Regional Settings.");
				s = s + " " + Rr.Xr ("980_In Regional Settings Properties, click the Number tab. Make sure that 'Decimal symbol' is different from 'Digit grouping symbol' on the Number tab.");
				_ = Interaction.MsgBox (s, MsgBoxStyle.Critical | MsgBoxStyle.Question | MsgBoxStyle.SystemModal);
				return true;
				}
			else
				{
				return false;
				}
			}

		private static string CurrentDecimalSymbol ()
			{
			double X;
			string DecimalSymbol;

			X = 1.5;
			// The character after the leading 1 in 1.5 is the decimal separator: "1.5" gives "."
			// and "1,5" gives ",". A separator longer than one character would be cut to its first
			// character.
			DecimalSymbol = X.ToString ().Substring (1, 1);
			return DecimalSymbol;
			}

		public static bool SettingsWereChanged () //Here when the user choses Analysis Properties
			{
			bool changed;
			if (SettingsWereChanged_PreviousChangeFound)
				{
				changed = true;
				}
			else if (!string.Equals (CurrentDecimalSymbol (), OriginalDecimalSymbol, StringComparison.OrdinalIgnoreCase) || !string.Equals (GroupingSymbol ("Standard"), OriginalDigitGrouping, StringComparison.OrdinalIgnoreCase))
				{
				changed = true;
				SettingsWereChanged_PreviousChangeFound = true;
				}
			else
				{
				changed = false;
				}

			// The warning appears on every call that reports a change, not only the first.
			if (changed)
				{
				string t = Rr.Xr ("981_The decimal symbol and/or the digit grouping symbol were changed while Zenrara was running. To use the new settings, please close and restart Zenrara.");
				string w = Rr.Xr ("982_Any results that were generated after changing the decimal symbol or the digit grouping symbol may be incorrect.");
				//Prompt the user to close Zenrara and restart it in order to change all the default controls
				_ = Interaction.MsgBox (t + "\r\n\r\n" + w, MsgBoxStyle.Critical | MsgBoxStyle.Question | MsgBoxStyle.SystemModal);
				}
			return changed;
			}

		public static string GroupingSymbol (string Fmt)
			{
			// Formats 1e30 with the given format, skips the first four characters and returns the
			// first of the next twenty that is not 0. For example, with the Standard format and
			// comma grouping, "1,000,000,..." skips "1,00", then reads "0" and returns ",".
			string s = Strings.Format (1e+30, Fmt);
			s = s.Substring (4, 20);
			for (int i = 1; i <= 20; i++)
				{
				if (!string.Equals (s.Substring (i - 1, 1), "0", StringComparison.OrdinalIgnoreCase))
					{
					return s.Substring (i - 1, 1);
					}
				}
			// If those twenty characters hold no grouping character, the result is an empty
			// string.
			return "";
			}
		}
	}
