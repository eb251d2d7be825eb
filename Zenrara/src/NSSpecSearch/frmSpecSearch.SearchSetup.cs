/*
 * Prepares and runs the setup for a specification search over the diagram's path and covariance
 * elements whose property 118462 equals string 90542, here called marked arrows.
 * CountTheOptionalArrows stores their count in ModSpecSearch.NOptional, and PrepareForSearch uses
 * that count to size optionalArrowValue1, so the count must be current before preparation runs.
 * PrepareForSearch builds BranchBound.gSem, swaps each marked arrow's Value1 for a pseudo value
 * while the model is specified, then clears those values and registers one model per graphics
 * model. RunStop switches the toolbar and progress window between the running and stopped states.
 * The bool methods return true when the caller should abort.
 */
namespace Zenrara.NSSpecSearch
{
	using System;
	using System.Collections;
	using System.Windows.Forms;
	using SyleLia;
	using ClassLibrary1;
	using Infragistics.Win.UltraWinToolbars;
	using Microsoft.VisualBasic;

	public partial class FrmSpecSearch : Form, Rr.IZenraraForm
	{
		/// <summary>
		/// Stops at the first marked path or covariance with visible parameters and a non-blank
		/// Value1, and shows a message naming its two variables. Paths and covariances get
		/// different message texts. Returns false when no marked arrow has a value.
		/// </summary>
		public bool AnyConstrainedOptionalArrows()
		{
			string value = null;
			string value2 = null;
			IEnumerator enumerator = Pd.PDElements.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					PDElement pDElement = (PDElement)enumerator.Current;
					if (pDElement.IsPath() || pDElement.IsCovariance())
					{
						PDElement pDElement2 = pDElement;
						string property = StringTable.Get(118462);
						// The property lookup defaults to "" when the property is missing, and the
						// comparison ignores case.
						if (string.Equals(pDElement2.PropertyGet(property, ""), StringTable.Get(90542), StringComparison.OrdinalIgnoreCase))
						{
							bool invisibleParameters = pDElement.InvisibleParameters;
							bool flag = !invisibleParameters;
							if (flag && !string.IsNullOrWhiteSpace(pDElement.Value1))
							{
								value = pDElement.Variable1.NameOrCaption;
								PDElement variable = pDElement.Variable2;
								value2 = variable.NameOrCaption;
								bool flag2 = pDElement.IsPath();
								if (flag2)
								{
									Interaction.MsgBox(Rr.XrMacro2(StringTable.Get(125562), value, value2), MsgBoxStyle.SystemModal, null);
								}
								else
								{
									Interaction.MsgBox(Rr.XrMacro2(StringTable.Get(125928), value, value2), MsgBoxStyle.SystemModal, null);
								}
								return true;
							}
						}
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			return false;
		}

		/// <summary>
		/// Trim removes only space characters, and an int's string form holds only digits and
		/// possibly a minus sign.
		/// </summary>
		private string TrimmedNumber(int number)
		{
			return Convert.ToString(number.ToString()).Trim(' ');
		}

		/// <summary>
		/// While Running, every toolbar tool except the two exempt keys is disabled. When stopped,
		/// they are re-enabled. DoingSearch mirrors the flag.
		/// </summary>
		public void RunStop(bool Running)
		{
			DoingSearch = Running;
			ToolEnumerator enumerator = UBar1.Tools.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					ToolBase current = enumerator.Current;
					if (!string.Equals(current.Key, StringTable.Get(122231), StringComparison.OrdinalIgnoreCase))
					{
						if (string.Equals(current.Key, StringTable.Get(122204), StringComparison.OrdinalIgnoreCase))
						{
							continue;
						}
						current.SharedProps.Enabled = !Running;
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			// This runs after the loop, so these two tools stay disabled even when stopping,
			// unless the checkbox is checked.
			if (!Pd.GetCheckBox(StringTable.Get(126314), StringTable.Get(60506)).Checked)
			{
				UBar1.Tools[StringTable.Get(121924)].SharedProps.Enabled = false;
				UBar1.Tools[StringTable.Get(121947)].SharedProps.Enabled = false;
			}
			if (Running)
			{
				// TopMost is cleared before the progress window is shown with this form as owner,
				// and is restored from the KeepOnTop setting afterwards.
				TopMost = false;
				FrmProgress.DefInstance.fraImmed.Enabled = true;
				FrmProgress.DefInstance.cmdOk.Enabled = false;
				FrmProgress.DefInstance.cmdCancel.Enabled = true;
				FrmProgress.DefInstance.lblInfo.Text = "";
				FrmProgress.DefInstance.Show(this);
				TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
				FrmProgress.DefInstance.Update();
			}
			else
			{
				// On stop, the progress window closes if chkImmed is checked. Otherwise it stays
				// open with OK enabled and Cancel disabled.
				if (FrmProgress.DefInstance.chkImmed.CheckState == CheckState.Checked)
				{
					FrmProgress.DefInstance.Close();
				}
				else
				{
					FrmProgress.DefInstance.fraImmed.Enabled = false;
					FrmProgress.DefInstance.cmdOk.Enabled = true;
					FrmProgress.DefInstance.cmdCancel.Enabled = false;
				}
			}
			FrmProgress.DefInstance.Refresh();
		}

		/// <summary>
		/// NOptional is reset to zero first, so repeated calls recount rather than accumulate.
		/// </summary>
		public bool CountTheOptionalArrows()
		{
			bool result = false;
			ModSpecSearch.NOptional = 0;
			IEnumerator enumerator = Pd.PDElements.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					PDElement pDElement = (PDElement)enumerator.Current;
					if ((pDElement.IsPath() || pDElement.IsCovariance()) && string.Equals(pDElement.PropertyGet(StringTable.Get(118462), ""), StringTable.Get(90542), StringComparison.OrdinalIgnoreCase))
					{
						ModSpecSearch.NOptional = checked(ModSpecSearch.NOptional + 1);
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable disposable)
				{
					disposable.Dispose();
				}
			}
			// These run after NOptional is updated, so the projected model count reflects the new
			// total.
			BranchBound.GetNGraphicsModels();
			FrmOptions.DefInstance.ShowProjectedNModels();
			// Returns true only for the all-subsets algorithm with more than 30 marked arrows. For
			// example, 31 arrows gives true and leaves chkNull3 and chkNull4 untouched, while 30
			// arrows enables both only if checkbox 6595 is checked.
			if (ModSpecSearch.Default_Algorithm == ModSpecSearch.ALG_ALLSUBSETS && ModSpecSearch.NOptional > 30)
			{
				result = true;
			}
			else
			{
				CheckBox checkBox = Pd.GetCheckBox(StringTable.Get(117974), StringTable.Get(6595));
				CheckState checkState = checkBox.CheckState;
				bool flag = checkState == CheckState.Checked;
				FrmOptions.DefInstance.chkNull3.Enabled = flag;
				FrmOptions.DefInstance.chkNull4.Enabled = flag;
			}
			return result;
		}

		/// <summary>
		/// Turns off each listed output and bootstrap option on the engine: flags become false,
		/// bootstrap and confidence levels become zero, and Permute gets -1.
		/// </summary>
		private void ResetOutputOptions(ZenraraEngine sem)
		{
			sem.Paginate(Option1: false);
			sem.Technical(Option1: false);
			sem.Standardized(Option1: false);
			sem.Smc(Option1: false);
			sem.SampleMoments(Option1: false);
			sem.ImpliedMoments(Option1: false);
			sem.AllImpliedMoments(Option1: false);
			sem.ResidualMoments(Option1: false);
			sem.TotalEffects(Option1: false);
			sem.FactorScoreWeights(Option1: false);
			sem.Covest(Option1: false);
			sem.Corest(Option1: false);
			sem.Crdiff(Option1: false);
			sem.NormalityCheck(Option1: false);
			sem.ObservedInfo(Option1: false);
			sem.Bootstrap(0);
			sem.ConfidencePC(0.0);
			sem.ConfidenceBC(0.0);
			sem.BootVerify(Option1: false);
			sem.MonteCarlo(Option1: false);
			sem.BootAdf(Option1: false);
			sem.BootMl(Option1: false);
			sem.BootGls(Option1: false);
			sem.BootSls(Option1: false);
			sem.BootUls(Option1: false);
			sem.BootBS(Option1: false);
			sem.Permute(-1);
		}

		/// <summary>
		/// Checkbox 10892 is unchecked while the properties are applied and then re-checked, so the
		/// engine sees it off but the dialog keeps the user's choice.
		/// </summary>
		public bool ApplyAnalysisProperties(ZenraraEngine Sem)
		{
			bool result = false;
			bool flag = false;
			CheckBox checkBox = Pd.GetCheckBox(StringTable.Get(117974), StringTable.Get(10892));
			CheckBox checkBox2 = checkBox;
			CheckState checkState = checkBox2.CheckState;
			bool flag2 = checkState == CheckState.Checked;
			if (flag2)
			{
				checkBox2.CheckState = CheckState.Unchecked;
				flag = true;
			}
			result = ApplyAnalysisProperties0(Sem);
			if (flag)
			{
				checkBox2.CheckState = CheckState.Checked;
			}
			return result;
		}

		public bool ApplyAnalysisProperties0(ZenraraEngine Sem)
		{
			bool result;
			// A nonzero result is treated as failure. On success, ResetOutputOptions runs
			// afterwards and overrides any output settings the properties set.
			if (Pd.ApplyAnalysisProperties(Sem) != 0)
			{
				Interaction.MsgBox(Rr.Xr(StringTable.Get(126355)), MsgBoxStyle.SystemModal, null);
				result = true;
			}
			else
			{
				ResetOutputOptions(Sem);
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Returns true to abort and false when gSem is fully prepared.
		/// </summary>
		public bool PrepareForSearch()
		{
			int num = 0;
			FrmProgress.DefInstance.frameStatus(0.0, 1.0);
			int num2 = GetIterationLimit();
			// Zero means the limit was invalid or the user declined, and GetIterationLimit has
			// already shown a message.
			if (num2 == 0)
			{
				return true;
			}
			try
			{
				PDElementCollection pDElements = Pd.PDElements;
				if (pDElements.Count == 0)
				{
					Rr.XrMsgBox(StringTable.Get(126501), MsgBoxStyle.SystemModal);
					return true;
				}
				if (ModSpecSearch.NOptional > 0)
				{
					// Indexed from 1, so slot 0 is unused. With 3 marked arrows, the length is 4
					// and slots 1 to 3 are filled below. The array is not reallocated when
					// NOptional is zero.
					optionalArrowValue1 = new string[checked(ModSpecSearch.NOptional + 1)];
				}
				num = 0;
				IEnumerator enumerator = Pd.PDElements.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						PDElement pDElement = (PDElement)enumerator.Current;
						if (!pDElement.IsPath() && !pDElement.IsCovariance())
						{
							continue;
						}
						if (string.Equals(pDElement.PropertyGet(StringTable.Get(118462), ""), StringTable.Get(90542), StringComparison.OrdinalIgnoreCase))
						{
							num = checked(num + 1);
							optionalArrowValue1[num] = pDElement.Value1;
							// The original value is saved under the same index whose pseudo value
							// replaces it, so that SpecifyModel sees the pseudo values.
							pDElement.Value1 = ModSpecSearch.PseudoValue1(num);
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable disposable)
					{
						disposable.Dispose();
					}
				}
				// A fresh engine is built on each call, with display and default covariance
				// generation turned off before the analysis properties are applied.
				BranchBound.gSem = new ZenraraEngine();
				BranchBound.gSem.Initialize(StringTable.Get(88107));
				BranchBound.gSem.NewMethod(StringTable.Get(89650));
				BranchBound.gSem.EnableDisplay(Enable: false);
				BranchBound.gSem.GenerateDefaultCovariances(Generate: false);
				bool num3 = ApplyAnalysisProperties(BranchBound.gSem);
				if (num3)
				{
					return true;
				}
				// If none of these radio buttons is checked, gPValueAvailable keeps its previous
				// value.
				if (Pd.GetRadioButton(StringTable.Get(117974), StringTable.Get(6926)).Checked)
				{
					ModSpecSearch.gPValueAvailable = true;
				}
				else if (Pd.GetRadioButton(StringTable.Get(117974), StringTable.Get(7025)).Checked)
				{
					ModSpecSearch.gPValueAvailable = true;
				}
				else if (Pd.GetRadioButton(StringTable.Get(117974), StringTable.Get(7140)).Checked)
				{
					ModSpecSearch.gPValueAvailable = false;
				}
				else if (Pd.GetRadioButton(StringTable.Get(117974), StringTable.Get(7253)).Checked)
				{
					ModSpecSearch.gPValueAvailable = false;
				}
				else if (Pd.GetRadioButton(StringTable.Get(117974), StringTable.Get(7366)).Checked)
				{
					ModSpecSearch.gPValueAvailable = true;
				}
			}
			catch (Exception ex2)
			{
				Interaction.MsgBox(ex2.Message, MsgBoxStyle.SystemModal, null);
				return true;
			}
			try
			{
				// Any failure here shows a fixed message instead of the exception text.
				Pd.SpecifyModel(BranchBound.gSem);
			}
			catch
			{
				Rr.XrMsgBox(StringTable.Get(126590), MsgBoxStyle.SystemModal);
				return true;
			}
			bool result;
			try
			{
				num = 0;
				IEnumerator enumerator2 = Pd.PDElements.GetEnumerator();
				try
				{
					while (enumerator2.MoveNext())
					{
						PDElement pDElement2 = (PDElement)enumerator2.Current;
						if ((pDElement2.IsPath() || pDElement2.IsCovariance()) && string.Equals(pDElement2.PropertyGet(StringTable.Get(118462), ""), StringTable.Get(90542), StringComparison.OrdinalIgnoreCase))
						{
							num = checked(num + 1);
							// Marked arrows lose their Value1 once the model is specified. The
							// saved originals remain only in optionalArrowValue1.
							pDElement2.Value1 = "";
						}
					}
				}
				finally
				{
					if (enumerator2 is IDisposable disposable2)
					{
						disposable2.Dispose();
					}
				}
				// With two marked arrows, text becomes PseudoValue1(1), separator,
				// PseudoValue1(2), separator, then string 1967. It stays empty when there are
				// none.
				string text = "";
				if (ModSpecSearch.NOptional > 0)
				{
					num = 1;
					while (num <= ModSpecSearch.NOptional)
					{
						text = text + ModSpecSearch.PseudoValue1(num) + StringTable.Get(1174);
						num = checked(num + 1);
					}
					text += StringTable.Get(1967);
				}
				num = 1;
				// Models are indexed from 1 to gNGraphicsModels, and each model's constraints get
				// the parameter fragment through PooledConstraints.
				while (num <= BranchBound.gNGraphicsModels)
				{
					BranchBound.gSem.Model(BranchBound.gGraphicsModels[num].Name, new string[1] { BranchBound.gGraphicsModels[num].PooledConstraints(text) });
					num = checked(num + 1);
				}
				// The iteration limit is set to zero while
				// MultiSampleForStandardizedStructureCoefs runs, then set to the user's limit.
				BranchBound.gSem.Iterations(0);
				MultiSampleForStandardizedStructureCoefs(BranchBound.gSem);
				BranchBound.gSem.Iterations(num2);
				result = false;
			}
			catch (Exception ex)
			{
				Interaction.MsgBox(ex.Message, MsgBoxStyle.SystemModal, null);
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Returns zero for unparsable input, for values above 500, or when the user answers No to
		/// the prompt for values from 101 to 500. For example, 80 returns 80 with no prompt, and
		/// 250 answered No returns 0.
		/// </summary>
		private int GetIterationLimit()
		{
			int num = 0;
			try
			{
				int intfield = Convert.ToInt32(NumericHelper.Val(Pd.GetTextBox(StringTable.Get(117974), StringTable.Get(8285)).Text));
				num = intfield;
			}
			catch
			{
				num = 0;
			}
			if (num > 500)
			{
				num = 0;
			}
			if (num == 0)
			{
				// This message covers both a zero entry and values forced to zero above.
				Rr.XrMsgBox(StringTable.Get(126914), MsgBoxStyle.SystemModal);
			}
			else if (num > 100 && Interaction.MsgBox(Rr.XrMacro(StringTable.Get(127312), num.ToString().Trim()), MsgBoxStyle.YesNo | MsgBoxStyle.SystemModal, null) == MsgBoxResult.No)
			{
				num = 0;
			}
			return num;
		}
	}
}
