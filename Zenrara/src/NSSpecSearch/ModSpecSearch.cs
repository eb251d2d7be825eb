/*
 * Shared state and helpers for the specification search window: the results grid gVS, the
 * saturated and four null benchmark models, and the fit-measure formulas. SpecSearchMain is the
 * entry point. It refuses multi-group models, creates empty benchmarks and column metadata, then
 * shows the form. The AIC-style formulas add a penalty to CMin using static factors. CFI, NFI,
 * RFI, TLI and Rmsea read a benchmark's status and value, and report -1 or ECode when it is
 * unusable. AppendOrRemoveExtraFitMeasures rebuilds the benchmark-based grid columns from each
 * row's CMin and df and underlines the best entry.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using ClassLibrary1;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Conversions = Microsoft.VisualBasic.CompilerServices.Conversions;

namespace Zenrara.NSSpecSearch;

static class ModSpecSearch
{
public const bool AllowDoevents = false;  // enables computer to work on other processes (such as repeated clicking of the cancel button) while the spec search computer is processing.

public static CContextHelper ContextHelper;

public static int IgnorePDEventsCounter = 0;

#region "misc constants"
public const short NEVER_ATTEMPTED = -999;
public static string INITIAL_MAGICCOLOR;
public const bool INITIAL_AICDISPLAY = false;
#endregion

#region "spec search subs and functions"

#region "saturated and null model stuff"
public static CFunctionValue FSaturated;
/// <summary>
/// Indexed by grid column number; AddAColumn grows it as benchmark columns are appended.
/// </summary>
public static CColumnStuff[] ColumnInfo;
public static CFunctionValue FNull1;
public static CFunctionValue FNull2;
public static CFunctionValue FNull3;
public static CFunctionValue FNull4;
#endregion

#region "Major outcome from estimation of each model"
public static CSpecSearch SpecSearch;  // collection of all estimated models (see AddAResult)
#endregion

public static C1FlexGrid gVS; // grid to display rows of results for each estimated model
public static string MagicDrawingColorHexString;
public static string DefaultDrawingColorHexString;
#endregion

public const short AllPossibleLimit = 30;

#region "public properties"
public const string PropName = "jlaopt";
public const string PropNameColor = "jlaoptcolor";
#endregion

#region "fit measures"
public const int Reset_NBest = 10;
public static int Default_NBest;
public static int Default_MaxOptional;
public const int ALG_FORWARD = 0;
public const int ALG_BACKWARD = 1;
public const int ALG_ALLSUBSETS = 2;
public const int ALG_STEPWISE = 3;
public const int ALG_ANNEALING = 4;
public static int Default_Algorithm;

public static int Current_NBest;
public static int Current_Algorithm;
public static int Current_MaxOptional; // should not exceed num_list & NOptional
public static short Default_OptionAIC;

public const short OPTIONAIC_RAW = 0;
public const short OPTIONAIC_ZEROBASED = 1;
public const short OPTIONAIC_WEIGHTMAX = 2;
public const short OPTIONAIC_WEIGHTSUM = 3;

public static CheckState DefaultIgnoreAdmiss;
public static CheckState DefaultIgnoreStable;
/// <summary>
/// Indexed by grid column; ColumnLabel reads ShortName from it.
/// </summary>
public static CFitMeasure[] FitMeasures;
#endregion

#region "fit measure constants & functions"
public static bool ProblemConstantsEvaluated;
public static double AicFactor;
public static double BccFactor;
public static double BicFactor;
public static double CaicFactor;
public static double GrandN;
public static double GrandNMinusR;
public static int gNSampleMoments;
public static bool gAnyMissingValues;
public static bool gPValueAvailable;
#endregion

#region "API stuff"
[DllImport("gdi32", EntryPoint = "GetDeviceCaps", ExactSpelling = true, CharSet = CharSet.Ansi, SetLastError = true)]
public static extern int GetDeviceCaps(int hDC, int nIndex);
#endregion

public static int NOptional;

/// <summary>
/// Win32 index passed to GetDeviceCaps for horizontal pixels per logical inch.
/// </summary>
public const short logpixelsx = 88;

#region "strings"
public static string NAME_SATURATED;
public static string NAME_NULL1;
public static string NAME_NULL2;
public static string NAME_NULL3;
public static string NAME_NULL4;

public static string LONGNAME_SATURATED;
public static string LONGNAME_NULL1;
public static string LONGNAME_NULL2;
public static string LONGNAME_NULL3;
public static string LONGNAME_NULL4;

public const string NAME_RMSEA = "RMSEA";
public const string NAME_CFI = "CFI";
public const string NAME_CFI1 = "CFI 1";
public const string NAME_CFI2 = "CFI 2";
public const string NAME_CFI3 = "CFI 3";
public const string NAME_CFI4 = "CFI 4";
public const string NAME_NFI = "NFI";
public const string NAME_NFI1 = "NFI 1";
public const string NAME_NFI2 = "NFI 2";
public const string NAME_NFI3 = "NFI 3";
public const string NAME_NFI4 = "NFI 4";
public const string NAME_RFI = "RFI";
public const string NAME_RFI1 = "RFI 1";
public const string NAME_RFI2 = "RFI 2";
public const string NAME_RFI3 = "RFI 3";
public const string NAME_RFI4 = "RFI 4";
public const string NAME_TLI = "TLI";
public const string NAME_TLI1 = "TLI 1";
public const string NAME_TLI2 = "TLI 2";
public const string NAME_TLI3 = "TLI 3";
public const string NAME_TLI4 = "TLI 4";
#endregion

#region "local vars"
public static bool customPropertiesHaveChanged;
private static string mTestID;
#endregion

#region "miscellaneous"
internal const string SKIP_SCTERM = @"\\\\skipscterm";
#endregion

internal static string GetTestID()
{
	return mTestID;
}

#region "string utilities"
public static void InitStrings()
{
	NAME_SATURATED = ClassLibrary1.Rr.Xr("11546_Sat");
	NAME_NULL1 = ClassLibrary1.Rr.Xr("11542_Null 1");
	NAME_NULL2 = ClassLibrary1.Rr.Xr("11543_Null 2");
	NAME_NULL3 = ClassLibrary1.Rr.Xr("11544_Null 3");
	NAME_NULL4 = ClassLibrary1.Rr.Xr("11545_Null 4");
	LONGNAME_SATURATED = "[" + ClassLibrary1.Rr.Xr("11537_Saturated") + "]";
	LONGNAME_NULL1 = ClassLibrary1.Rr.Xr("11542_Null 1");
	LONGNAME_NULL2 = ClassLibrary1.Rr.Xr("11543_Null 2");
	LONGNAME_NULL3 = ClassLibrary1.Rr.Xr("11544_Null 3");
	LONGNAME_NULL4 = ClassLibrary1.Rr.Xr("11545_Null 4");
}

public static string Noxr(string S)
{
	return S;
}

public static string PseudoValue1(int i)
{
	return "jla_" + Conversions.ToString(i);
}
#endregion

#region "FIT MEASURES"
public static double F_AIC(double CMin, double q)
{
	return CMin + AicFactor * q;
}

public static double F_AICC(double CMin, double q)
{
	// Small-sample AIC: CMin plus 2q·N/(N−q−1); with N = 200 and q = 10 the penalty is
	// 2·10·200/189 ≈ 21.16.
	return CMin + 2d * q * (GrandN / (GrandN - q - 1d));
}

public static double F_BCC(double CMin, double q)
{
	return CMin + BccFactor * q;
}

public static double F_BIC(double CMin, double q)
{
	return CMin + BicFactor * q;
}

public static double F_CAIC(double CMin, double q)
{
	return CMin + CaicFactor * q;
}

public static int EffectiveOptionAIC()
{
	// The weight-sum option survives only when Current_NBest is 0 or less and the algorithm is
	// all-subsets; otherwise it falls back to raw. For example, NBest 10 gives raw.
	int result = Default_OptionAIC;

	// OptionAIC 0 or 1 (raw display) is always valid
	if (result == OPTIONAIC_WEIGHTSUM)
	{
		if (Current_NBest > 0 || Current_Algorithm != ALG_ALLSUBSETS)
		{
			result = OPTIONAIC_RAW;
		}
	}
	return result;
}

public static string ColumnLabel(int col)
{
	string tt;
	tt = FitMeasures[col].ShortName;
	// Only the AIC, BCC and BIC columns get a subscript, separated by a space, so zero-based
	// display turns the short name into that name followed by " 0".
	switch (col)
	{
		case (int)FrmSpecSearch.EnumFitMeasure.colAIC:
		case (int)FrmSpecSearch.EnumFitMeasure.colBCC:
		case (int)FrmSpecSearch.EnumFitMeasure.colBIC:
			{
				string ss;
				ss = AICSubscript();
					if (!string.IsNullOrEmpty(ss))
					{
						ss = " " + ss;
					}
				tt = tt + ss;
				break;
			}
	}
	return tt;
}

public static string AICSubscript()
{
	switch (EffectiveOptionAIC())
	{
		case OPTIONAIC_RAW:
			{
				return "";
			}

		case OPTIONAIC_ZEROBASED:
			{
				return "0";
			}

		case OPTIONAIC_WEIGHTMAX:
			{
				return "L";
			}

		case OPTIONAIC_WEIGHTSUM:
			{
				return "p";
			}
	}
	return "";
}

public static void AppendOrRemoveExtraFitMeasures()
{
	// The inner work runs inside both using scopes, which are disposed in reverse order even if it
	// throws.
	using (new CRedrawSuppress())
	{
		using (new CReformatter())
		{
			AppendOrRemoveExtraFitMeasures0();
		}
	}
}

private static void AppendOrRemoveExtraFitMeasures0()
{
	// Columns past colDerived are the benchmark columns added below, so they are cut off before
	// being rebuilt; this keeps repeated calls from piling up duplicates.
	if (gVS.Cols.Count - 1 > Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colDerived)) // remove any existing benchmark columns
	{
		gVS.Cols.Count = 14; // last one is colDerived at this writing
	}

	// When RMSEA is hidden, the benchmark columns stay removed and LabelColumns is not called.
	if (!CConfigSpecSearch.ConfigSpecSearch.ColumnVisibility[(int)(FrmOptions.EnumColumnVisibility.colRMSEA)])
	{
		return;
	}

	if (FSaturated.y_Status == 0)
	{
		int col;
		col = AddAColumn(NAME_RMSEA, "", 11530);
		// Row 0 is the header, so data rows start at 1. Negative results are Rmsea's -1 failure
		// marker and leave the cell empty.
		for (int i = 1, loopTo = gVS.Rows.Count - 1; i <= loopTo; i++)
		{
			double cv = Rmsea(Convert.ToDouble(gVS[i, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colCMin)]), Convert.ToDouble(gVS[i, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colDF)]));
			if (!double.IsNaN(cv))
			{
				if (cv >= 0d)
				{
					gVS[i, col] = cv;
				}
			}
		}

		// For RMSEA the smallest value is best, so the minimum is underlined; CFI columns
		// underline the maximum.
		UnderlineMostExtreme(col, true);

		AddCFIColumn("1", FNull1, 11531);
		AddCFIColumn("2", FNull2, 11532);
		AddCFIColumn("3", FNull3, 11533);
		AddCFIColumn("4", FNull4, 11534);
	}

	FrmSpecSearch.DefInstance.LabelColumns();
}

private static void AddCFIColumn(string Subscript, CFunctionValue F, int HelpID)
{
	// A null model whose status is nonzero gets no column at all.
	if (F.y_Status == 0)
	{
		int col = AddAColumn(NAME_CFI, Subscript, HelpID);
		for (int i = 1, loopTo = gVS.Rows.Count - 1; i <= loopTo; i++)
		{
			double cv = CFI(F, Convert.ToDouble(gVS[i, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colCMin)]), Convert.ToDouble(gVS[i, Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colDF)]));
			if (cv >= 0d)
			{
				gVS[i, col] = cv;
			}
		}

		UnderlineMostExtreme(col, false);
	}
}

public static double CFI(CFunctionValue FNull, double CMin, double df)
{
	double tt;
	double value;
	if (FNull.y_Status != 0)
	{
		return -1d;
	}
	try
	{
		// Null-model df is sample moments minus its parameters. With CMin 30, df 10, null value
		// 200, 21 moments and 6 parameters: 1 − 20/185 ≈ 0.892, then the result is clamped to the
		// range 0 to 1.
		tt = 1d - (CMin - df) / (FNull.y_Value - (gNSampleMoments - FNull.y_NParameters));
		if (tt < 0d)
		{
			tt = 0d;
		}
		if (tt > 1d)
		{
			tt = 1d;
		}
		value = tt;
	}
	catch 
	{
		value = -1d;
	}
	return value;
}

public static double NFI(CFunctionValue FNull, double CMin)
{
	if (FNull.y_Status != 0)
	{
		return -1d;
	}
	try
	{
		// With CMin 30 and a null value of 200 this gives 1 − 0.15 = 0.85.
		return 1d - CMin / FNull.y_Value;
	}
	catch 
	{
		return -1d;
	}
}

public static void RFI(CFunctionValue FNull, double CMin, double df, ref double value, ref bool ECode)
{
	ECode = false;
	if (FNull.y_Status != 0)
	{
		ECode = true;
		return;
	}
	try
	{
		// This compares CMin/df against the null value over its df. With 30/10 = 3 and 200/15 ≈
		// 13.33 it gives 1 − 0.225 = 0.775. On ECode, value is left as the caller passed it.
		value = 1d - CMin / df / (FNull.y_Value / (gNSampleMoments - FNull.y_NParameters));
	}
	catch 
	{
		ECode = true;
	}
}

public static void TLI(CFunctionValue FNull, double CMin, double df, ref double value, ref bool ECode)
{
	double d;
	ECode = false;
	if (FNull.y_Status != 0)
	{
		ECode = true;
		return;
	}
	try
	{
		// d is the null model's value over its df. With d ≈ 13.33 and CMin/df = 3, (13.33 −
		// 3)/12.33 ≈ 0.838.
		d = FNull.y_Value / (gNSampleMoments - FNull.y_NParameters);
		value = (d - CMin / df) / (d - 1d);
	}
	catch 
	{
		ECode = true;
	}
}

private static int AddAColumn(string NameX, string NameY, int HelpID)
{
	int col;
	// The new column is always the last one, and its index is what the caller fills.
	gVS.Cols.Count = gVS.Cols.Count + 1;
	col = gVS.Cols.Count - 1;
	// A new CColumnStuff is created only when the array grows; an existing entry at that index is
	// reused and its fields overwritten.
	if (col > ColumnInfo.GetUpperBound(0))
	{
		Array.Resize(ref ColumnInfo, col + 1);
		ColumnInfo[col] = new CColumnStuff();
	}
	FrmSpecSearch.DefInstance.MakePicture(col);
	ColumnInfo[col].HelpID = HelpID;
	ColumnInfo[col].NameX = NameX;
	ColumnInfo[col].NameY = NameY;
	return col;
}

/// <summary>
/// Find extreme value in the column, whose heading is col, underlines the extreme value(s) in a column
/// </summary>
/// <param name="col"></param>
/// <param name="Ascending"></param>
private static void UnderlineMostExtreme(int col, bool Ascending)
{
	int irow;
	int Last;
	object it;
	double psychVal;
	// Only cells holding doubles are compared, so empty cells never win. Every cell within
	// AboutEqual of the extreme is styled, so ties all get underlined.
	Last = gVS.Rows.Count - 1;
	if (Ascending)
	{
		psychVal = 1E+307d;
		for (irow = 1; irow <= Last; irow++)
		{
			it = gVS[irow, col];
			if (it is double)
			{
				if (Conversions.ToDouble(it) < psychVal)
				{
					psychVal = Conversions.ToDouble(it);
				}
			}
		}
	}
	else
	{
		psychVal = -1E+307d;
		for (irow = 1; irow <= Last; irow++)
		{
			it = gVS[irow, col];
			if (it is double)
			{
				if (Conversions.ToDouble(it) > psychVal)
				{
					psychVal = Conversions.ToDouble(it);
				}
			}
		}
	}

	for (irow = 1; irow <= Last; irow++)
	{
		it = gVS[irow, col];
		if (it is double)
		{
			if (AboutEqual(Conversions.ToDouble(it), psychVal))
			{
				gVS.SetCellStyle(irow, col, gVS.Styles["bestincolumn"]);
			}
		}
	}
}

/// <summary>
/// C is Chi-Squared; df is degrees of freedom
/// </summary>
/// <param name="C"></param>
/// <param name="df"></param>
/// <returns></returns>
public static double Rmsea(double C, double df)
{
	double tt;
	double value;
	if (FSaturated.y_Status != 0)
	{
		return -1d;
	}
	try
	{
		// If C is below df the result is 0. Otherwise, with C 30, df 10 and GrandNMinusR 199,
		// sqrt(20/1990) ≈ 0.100. A nonzero saturated status gives -1.
		if (C - df < 0d)
		{
			tt = 0d;
		}
		else if (df * GrandNMinusR == 0d)
		{
			// Double division does not throw, so no df gives no value here as the catch below would.
			return -1d;
		}
		else
		{
			tt = (C - df) / (df * GrandNMinusR);
			tt = Math.Sqrt(tt);
		}
		value = tt;
	}
	catch 
	{
		value = -1d;
	}
	return value;
}

public static void NewBenchmarks()
{
	// Fresh objects replace the previous benchmarks, discarding any earlier results.
	FSaturated = new CFunctionValue();
	FNull1 = new CFunctionValue();
	FNull2 = new CFunctionValue();
	FNull3 = new CFunctionValue();
	FNull4 = new CFunctionValue();
}

public static void NewPathDiagram()
{
	// Marks the problem constants as not yet evaluated so they are derived again for the new
	// diagram.
	ProblemConstantsEvaluated = false;
	NewBenchmarks();
	FrmSpecSearch.DefInstance.ListInit();
	FrmOptions.DefInstance.StartTimer();
	HideModelNameWhenOneGroup();
}

public static void HideModelNameWhenOneGroup()
{
	// The column shows if the user enabled it or if there is more than one graphics model.
	gVS.Cols[Convert.ToInt32(FrmSpecSearch.EnumFitMeasure.colModelName)].Visible = CConfigSpecSearch.ConfigSpecSearch.ColumnVisibility[(int)(FrmOptions.EnumColumnVisibility.colModelName)] || BranchBound.gNGraphicsModels > 1;
}

public static bool CheckMultipleGroups()
{
	return Pd.NGroups > 1;
}

public static void AnalysisCompleted()
{
	FrmOptions.DefInstance.chkShowSaturated.Enabled = FSaturated.y_Status == 0;
	// The expression reduces to: enabled when at least one of the four null models has status 0.
	FrmOptions.DefInstance.chkShowNull.Enabled = !(FNull1.y_Status != 0 && FNull2.y_Status != 0 && FNull3.y_Status != 0) || FNull4.y_Status == 0;
}

public static void SpecSearchMain(string testID)
{
    // Stored before any other step so GetTestID returns it for the whole run.
    mTestID = testID;
	ClassLibrary1.Rr.Init("Specification Search");
	if (CheckMultipleGroups())
	{
		ClassLibrary1.Rr.XrMsgBox("11548_A specification search cannot be performed for a multiple-group model.", MsgBoxStyle.SystemModal);
		return;
	}
	ClassLibrary1.Su.ClearAppDataOneTime();
	// Full-alpha magenta becomes "#ffff00ff".
	INITIAL_MAGICCOLOR = HexFromDrawingColor(System.Drawing.Color.FromArgb(255, 0, 255));
	NewBenchmarks();
	// This must exist before AddAColumn runs. Entries 1 to 13 are filled and index 0 stays null.
	ColumnInfo = new CColumnStuff[14];
	for (int i = 1; i <= 13; i++)
	{
		ColumnInfo[i] = new CColumnStuff();
	}
	MODULE1.Show_wf_over_mainform(FrmSpecSearch.DefInstance);
}

public static bool AboutEqual(double x, double Y)
{
	double ax;
	double aY;
	ax = Math.Abs(x);
	aY = Math.Abs(Y);
	if (aY > ax)
	{
		ax = aY;
	}
	try
	{
		// When both values are 0 the ratio would be NaN, so exact zeros are compared directly
		// instead.
		return ax == 0d ? x == Y : Math.Abs(x - Y) / ax < 1E-10d;
	}
	catch 
	{
		return x == Y;
	}
}

public static DialogResult MsgBoxOnTop(string Prompt, MsgBoxStyle Buttons = MsgBoxStyle.OkOnly)
{
	DialogResult result;
	// The form is forced topmost while the box is open. Afterwards it is set from the KeepOnTop
	// setting, not from its state before the call.
	FrmSpecSearch.DefInstance.TopMost = true;
	result = (DialogResult)Interaction.MsgBox(Prompt, Buttons);
	FrmSpecSearch.DefInstance.TopMost = CConfigSpecSearch.ConfigSpecSearch.KeepOnTop;
	return result;
}

public static string MacroIDFromTrickyModelIndex(int Index)
{
	string result;
	// Zero and -1 to -4 are reserved for the saturated and null benchmarks. Any other index is
	// passed with the "Model %1" template.
	switch (Index)
	{
		case 0:
			{
				result = LONGNAME_SATURATED;
				break;
			}
		case -1:
			{
				result = LONGNAME_NULL1;
				break;
			}
		case -2:
			{
				result = LONGNAME_NULL2;
				break;
			}
		case -3:
			{
				result = LONGNAME_NULL3;
				break;
			}
		case -4:
			{
				result = LONGNAME_NULL4;
				break;
			}
		default:
			{
				result = ClassLibrary1.Su.Macro("Model %1", Conversions.ToString(Index));
				break;
			}
	}
	return result;
}

/// <summary>
/// Each character of sb carries a 1-based element index as its Strings.Asc code. Those entries
/// become false and all others true. With N = 4 and codes 2 and 4, b is true, false, true, false. N
/// = 0 leaves b untouched.
/// </summary>
public static void UnpackPackedSubsetToBoolean(int N, ref bool[] b, string sb)
{
	if (N == 0)
	{
		return;
	}
	b = new bool[N + 1];
	for (int i = 1; i <= N; i++)
	{
		b[i] = true;
	}
	int Nb;

	Nb = sb.Length;
	for (int i = 1, loopTo = Nb; i <= loopTo; i++)
	{
		b[Strings.Asc(sb.Substring(i - 1, 1))] = false;
	}
}

public static void UnpackPackedSubsetToIndices(int N, ref int[] Included, ref int NIncluded, ref int[] Excluded, ref int NExcluded, string sb)
{
	int i;
	int j;

	if (N == 0)
	{
		return;
	}
	Included = new int[N + 1];
	Excluded = new int[N + 1];
	// Included first serves as a marker array, with 1 meaning excluded, and is then compacted in
	// place.
	for (i = 1; i <= N; i++)
	{
		Included[i] = 0;
	}
	NExcluded = 0;
	int Nb;
	Nb = sb.Length;
	// Excluded lists indices in string order, and duplicates in sb are counted twice.
	for (i = 1; i <= Nb; i++)
	{
		j = Strings.Asc(sb.Substring(i - 1, 1));
		NExcluded++;
		Excluded[NExcluded] = j;
		Included[j] = 1;
	}
	NIncluded = 0;
	// Compaction in place works because NIncluded never exceeds i. With N = 4 and codes 2 and 4
	// the result is Included 1, 3 and NIncluded 2; slots past NIncluded keep leftover markers.
	for (i = 1; i <= N; i++)
	{
		if (Included[i] == 0)
		{
			NIncluded++;
			Included[NIncluded] = i;
		}
	}
}

public static Infragistics.Win.UltraWinToolbars.StateButtonTool StateButton(string Key)
{
	return StateButton(FrmSpecSearch.DefInstance.UBar1.Tools[Key]);
}

public static Infragistics.Win.UltraWinToolbars.StateButtonTool StateButton(Infragistics.Win.UltraWinToolbars.ToolBase t)
{
	// Returns null when the keyed tool is some other tool type, so callers must check.
	if (t is Infragistics.Win.UltraWinToolbars.StateButtonTool)
	{
		return (Infragistics.Win.UltraWinToolbars.StateButtonTool)t;
	}
	else
	{
		return null;
	}
}

public static void DisallowCustomization(Infragistics.Win.UltraWinToolbars.UltraToolbarsManager ubar1)
{
	ubar1.RuntimeCustomizationOptions = Infragistics.Win.UltraWinToolbars.RuntimeCustomizationOptions.None;
	ubar1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.False;
	ubar1.ToolbarSettings.AllowHiding = Infragistics.Win.DefaultableBoolean.False;
	ubar1.ToolbarSettings.GrabHandleStyle = Infragistics.Win.UltraWinToolbars.GrabHandleStyle.Hidden;
}

public static string HexFromDrawingColor(System.Drawing.Color aColor)
{
	// ToArgb packs alpha, red, green and blue into 8 lowercase hex digits after '#'.
	return "#" + aColor.ToArgb().ToString("x8");
}

public static System.Drawing.Color DrawingColorFromHex(string hexNumber)
{
	// Base-16 parsing of eight digits wraps values above int.MaxValue to the same negative int
	// ToArgb produced, so HexFromDrawingColor output round-trips.
	return System.Drawing.Color.FromArgb(Convert.ToInt32(hexNumber.Trim('#'), 16));
}
#endregion
}
