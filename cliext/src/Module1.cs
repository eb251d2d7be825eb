using PXMLPackager3;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Xml;

internal partial class Module1
{
	// The C runtime and Win32 calls of the native engine, done in managed code: memory comes from
	// the process heap (Marshal), so free and DeleteArray release what malloc, new and NewArray return.
	internal unsafe static void free(void* memory)
	{
		// A null pointer is skipped, so callers may free buffers that were never allocated; any
		// other pointer must come from malloc, @new or NewArray.
		if (memory != null) Marshal.FreeHGlobal((IntPtr)memory);
	}

	/// <summary>
	/// The size argument is ignored because FreeHGlobal needs only the pointer; the signature keeps
	/// the shape of a sized C++ delete.
	/// </summary>
	internal unsafe static void delete(void* pointer, ulong size)
	{
		free(pointer);
	}

	internal unsafe static void* @new(ulong size)
	{
		return malloc(size);
	}

	internal unsafe static void DeleteArray(void* pointer, ulong size)
	{
		free(pointer);
	}

	internal unsafe static void* malloc(ulong size)
	{
		// A request for 0 bytes is raised to 1, so every call returns a distinct block that free
		// can release. AllocHGlobal reports failure with OutOfMemoryException rather than a null
		// return.
		return (void*)Marshal.AllocHGlobal((IntPtr)(long)Math.Max(size, 1uL));
	}

	internal unsafe static void* memmove(void* destination, void* source, ulong count)
	{
		// Buffer.MemoryCopy takes source first, the reverse of memmove. Passing count as the
		// destination capacity means it never throws for size, so the caller must make sure the
		// destination really holds count bytes. The count is in bytes, not elements.
		System.Buffer.MemoryCopy(source, destination, count, count);
		return destination;
	}

	internal unsafe static char* NativeWcsrchr(char* text, [MarshalAs(UnmanagedType.U2)] char c)
	{
		char* found = null;
		// Scans the whole string and keeps the last match. The match is tested before the
		// terminator, so searching for '\0' returns the terminator itself; for example, "a.b.c"
		// searched for '.' returns the second dot, and no dot returns null.
		for (; ; text++) { if (*text == c) found = text; if (*text == '\0') return found; }
	}

	internal unsafe static uint GetTempFileNameW(char* pathName, char* prefix, uint unique, char* tempFileName)
	{
		// Builds path\prefix + hexadecimal number + ".tmp". When unique is 0 the number comes from
		// Environment.TickCount, so two calls with the same tick value give the same name.
		// Example: path "C:\t", prefix "ab", unique 26 gives "C:\t\ab1A.tmp". No file is created.
		string name = Path.Combine(new string(pathName), new string(prefix) + (unique != 0 ? unique : (uint)Environment.TickCount).ToString("X") + ".tmp");
		// Copies the name without a length check, so tempFileName must hold name.Length + 1
		// characters including the terminator written next.
		for (int i = 0; i < name.Length; i++) tempFileName[i] = name[i];
		tempFileName[name.Length] = '\0';
		// Returns the caller's unique number, or 1 when it was 0, so callers that treat 0 as
		// failure always see success.
		return unique != 0 ? unique : 1u;
	}

	internal unsafe static char* NativeWcschr(char* text, [MarshalAs(UnmanagedType.U2)] char c)
	{
		// Returns the first position of c. The match is tested before the end-of-string test, so
		// searching for '\0' returns a pointer to the terminator, and an absent character returns
		// null.
		for (; ; text++) { if (*text == c) return text; if (*text == '\0') return null; }
	}

	internal unsafe static int MessageBoxW(HWND__* window, char* text, char* caption, uint type)
	{
		// Win32 MB_ and DialogResult numbers line up with the WinForms enums: the low four bits
		// pick the buttons (4 is Yes/No), bits 4 to 7 pick the icon (0x20 is the question mark),
		// and the result is the clicked button's number, where 6 is Yes.
		return (int)System.Windows.Forms.MessageBox.Show(new string(text), new string(caption), (System.Windows.Forms.MessageBoxButtons)(type & 0xF), (System.Windows.Forms.MessageBoxIcon)(type & 0xF0));
	}

	internal unsafe static long DispatchMessageW(tagMSG* message)
	{
		// The message argument is ignored; one pass of Application.DoEvents processes all pending
		// WinForms messages, and the result is always 0.
		System.Windows.Forms.Application.DoEvents();
		return 0;
	}

	/// <summary>
	/// Continuation point for wcstok calls that pass a null context. It is one static field shared
	/// by every such caller, so only one such tokenization can be in progress at a time.
	/// </summary>
	private unsafe static char* wcstokNext;

	internal unsafe static char* wcstok(char* text, char* delimiters, char** context)
	{
		// A non-null text starts a new scan; a null text resumes where the previous call stopped,
		// from *context when one is given or from wcstokNext otherwise. With nothing to resume
		// from, the result is null.
		char* s = text != null ? text : (context != null ? *context : wcstokNext);
		if (s == null) return null;
		while (*s != '\0' && NativeWcschr(delimiters, *s) != null) s++;
		// Example with delimiters ",": "a,,b" gives "a" on the first call, then the second call
		// skips the empty field and gives "b", then the third call gives null because only the
		// terminator is left.
		char* token = null, e = s;
		if (*s != '\0')
		{
			token = s;
			while (*e != '\0' && NativeWcschr(delimiters, *e) == null) e++;
			// The token is ended by writing '\0' over the delimiter in the caller's buffer, so the
			// input string is changed in place; e then moves past the delimiter so the next call
			// starts after it.
			if (*e != '\0') *e++ = '\0';
		}
		// At the end of the input, e stays on the terminator, so the next resumed call finds an
		// empty rest and returns null.
		if (context != null) *context = e; else wcstokNext = e;
		return token;
	}

	// No C stream is ever opened here; there is nothing to close.
	internal unsafe static int fclose(_iobuf* stream)
	{
		return 0;
	}

	internal static void exit(int status)
	{
		// Ends the whole process with status as its exit code; control does not come back to the
		// caller.
		Environment.Exit(status);
	}

	internal unsafe static char* NativeWcsstr(char* text, char* subString)
	{
		// Copies both strings into managed strings and searches by ordinal. The char index maps
		// straight onto a pointer offset. An empty subString matches at index 0 and returns text
		// itself.
		string s = new string(text);
		int k = s.IndexOf(new string(subString), StringComparison.Ordinal);
		return k < 0 ? null : text + k;
	}

	internal static int clock()
	{
		// Milliseconds since system start from Environment.TickCount. The value wraps around after
		// about 24.9 days, so differences taken across a wrap come out negative; second() divides
		// it by 1000.
		return Environment.TickCount;
	}

	internal unsafe static void* NewArray(ulong size)
	{
		return malloc(size);
	}

	internal unsafe static void DeleteArray(void* pointer)
	{
		free(pointer);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool EqualsIgnoreCase(string stringA, string stringB)
	{
		// Ordinal comparison that ignores case and does not depend on culture; two null strings
		// compare equal.
		return string.Equals(stringA, stringB, StringComparison.OrdinalIgnoreCase);
	}

	internal static int GetGroupSampleSize(CEngine ce)
	{
		// The GetGroup accessors read the group stored by SetExportCurrentGroup. Without one set,
		// ce.currentGroup is null and reading a field throws NullReferenceException.
		return GetExportCurrentGroup(ce).nsize;
	}

	internal static int GetGroupVariableCount(CEngine ce)
	{
		return GetExportCurrentGroup(ce).nv;
	}

	internal static int GetGroupObservedCount(CEngine ce)
	{
		return GetExportCurrentGroup(ce).nobsvm;
	}

	internal unsafe static double* GetGroupCovariance(CEngine ce)
	{
		return GetExportCurrentGroup(ce).scov;
	}

	internal unsafe static CAddins* AsAddins(CAddins* addins)
	{
		// Returns its argument unchanged; it serves as a typed identity cast for pointer call
		// sites.
		return addins;
	}

	internal unsafe static void InstallBuiltins()
	{
		// 24 bytes are allocated natively; if InitBootstrapAddins throws, the finally block frees them because
		// flag is still false.
		CBootstrapAddins* ptr = (CBootstrapAddins*)@new(24uL);
		bool flag = false;
		CBootstrapAddins* a;
		try
		{
			if (ptr != null)
			{
				a = InitBootstrapAddins(ptr);
				flag = true;
			}
			else
			{
				a = null;
				flag = true;
			}
		}
		finally
		{
			if (!flag)
			{
				delete(ptr, 24uL);
			}
		}
		// a is null when the allocation returned null; SetFirstBootUserCall stores it in
		// FirstCallToBootUser and ignores its second argument.
		SetFirstBootUserCall(a, 1);
	}

	internal unsafe static void FreeAddinLibraries()
	{
		// After CleanupAllAddins runs, both static first-call pointers are reset to null so no
		// later call reaches the addin records through them.
		CleanupAllAddins();
		FirstCallToBootUser = null;
		FirstCallToFitAddin = null;
	}

	internal unsafe static void SetCurrentCallToAddin(CAddins* p)
	{
		CurrentCallToAddin = p;
	}

	internal unsafe static void SetFirstBootUserCall(CBootstrapAddins* a, int reserved)
	{
		// Only the pointer is stored; reserved has no effect.
		FirstCallToBootUser = a;
	}

	internal unsafe static CFitPrePostCallsToZenrara* InitFitPrePostCalls(CFitPrePostCallsToZenrara* a)
	{
		// The same pointer is initialized as a CCallsToZenrara and returned, so the call can be
		// chained onto an allocation expression.
		InitCallsToZenrara((CCallsToZenrara*)a);
		return a;
	}

	internal unsafe static double* GetSKeep(CEngine ce)
	{
		// The *Keep accessors below return fields of ce as they stand and change nothing; the two
		// null-pointer getters return null whatever the engine state.
		return ce.sKeep;
	}

	internal unsafe static double* GetNullPointer()
	{
		return null;
	}

	internal unsafe static double* GetSigKeep(CEngine ce)
	{
		return ce.sigKeep;
	}

	internal unsafe static double* GetNullPointerAlternate()
	{
		return null;
	}

	internal unsafe static double* GetLsWeightMatrixKeep(CEngine ce)
	{
		return ce.LSWeightMatrixKeep;
	}

	internal static double GetGroupWeightKeep(CEngine ce)
	{
		return ce.GroupWeightKeep;
	}

	internal static double GetGfiNumeratorKeep(CEngine ce)
	{
		return ce.GFINumeratorKeep;
	}

	internal static double GetGfiDenominatorKeep(CEngine ce)
	{
		return ce.GFIDenominatorKeep;
	}

	internal unsafe static CAutoDouble* AllocDoubleBuffer(CAutoDouble* a, int size)
	{
		// The count of doubles is turned into bytes. If size is above ulong.MaxValue / 8
		// (2305843009213693951), the product would overflow, so the byte count is pinned at
		// ulong.MaxValue, which no allocation can satisfy. A negative size becomes a huge ulong
		// and hits the same guard. Example: size 10 gives 80 bytes.
		ulong num = (ulong)size;
		// The new pointer is stored in the first eight bytes of the CAutoDouble record, the same
		// slot FreeDoubleBuffer reads back.
		ulong num2 = ((num > 2305843009213693951uL) ? ulong.MaxValue : (num * 8));
		*(long*)a = (long)NewArray(num2);
		return a;
	}

	internal unsafe static void FreeDoubleBuffer(CAutoDouble* a)
	{
		// Releases the pointer held in the first eight bytes of the record; it pairs with
		// AllocDoubleBuffer.
		DeleteArray(*(void**)a);
	}

	internal unsafe static void RestoreGroupMatrices(CEngine ce)
	{
		// Restores each group's working covariance from its backup copy scov_b and, when a weight
		// matrix exists, restores weight from weight_b.
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			int num = group_record.nobsvm;
			// Packed lower-triangle length: nobsvm 4 gives 5 * 4 / 2 = 10 doubles, which is 80
			// bytes copied.
			int num2 = (num + 1) * num / 2;
			memmove(group_record.scov, group_record.scov_b, (ulong)num2 * 8uL);
			// Code 1 means the weight matrix is as long as the triangle, 2 means it is the
			// triangle of a triangle, and 0 means there is none. With nobsvm 4, code 2 gives (10 +
			// 1) * 10 / 2 = 55 doubles.
			int num3 = weight_matrix_size(ce);
			if (num3 == 1)
			{
				num3 = num2;
			}
			else if (num3 == 2)
			{
				num3 = (num2 + 1) * num2 / 2;
			}
			if (num3 > 0)
			{
				memmove(group_record.weight, group_record.weight_b, (ulong)num3 * 8uL);
			}
		}
	}

	internal static int PromptMethod1Interrupt(int original_ind)
	{
		// Only interrupt codes 7 and 8 trigger the question; any other code passes through. Style
		// 36 shows Yes/No buttons with a question icon, and an msgbox result of 6 (Yes) maps to 8
		// while anything else maps to 7.
		if (original_ind == 7 || original_ind == 8)
		{
			return (msgbox(ClassLibrary1.Rr.Xr("833_You have interrupted estimation method 1 for a bootstrap sample. Do you want to try the more effective method 2 on the same bootstrap sample? If you answer 'No', no more bootstrap samples will be generated."), 36u) != 6) ? 7 : 8;
		}
		return original_ind;
	}

	internal static int PromptMethod2Interrupt(int original_ind)
	{
		// Same mapping as PromptMethod1Interrupt: 7 or 8 triggers the question, a result of 6
		// returns 8, any other answer returns 7, and other codes are returned unchanged.
		if (original_ind == 7 || original_ind == 8)
		{
			return (msgbox(ClassLibrary1.Rr.Xr("834_You have interrupted estimation method 2 for a bootstrap sample. After abandoning the current bootstrap sample, do you want to continue with any remaining bootstrap samples?"), 36u) != 6) ? 7 : 8;
		}
		return original_ind;
	}

	internal unsafe static void ComputeTriangularVectors(double* x, int nobsvm, group_record g)
	{
		// x is transformed in place twice, first with scov_chinv and then with sig_chsqrt, so the
		// second call works on the result of the first.
		ltrivec(nobsvm, g.scov_chinv, x);
		ltrivec(nobsvm, g.sig_chsqrt, x);
	}

	internal static void NoOpModelName(string model_name)
	{
	}

	internal unsafe static int xCalculateEstimand(double* resultMatrix, CEngine.FBootUserCallBack_CalculateEstimandDelegate BootUserCallBack_CalculateEstimand, int bootstrapSampleNumber, CEngine ce)
	{
		// The result buffer is parked on the engine so the callback can write estimands into it.
		// The callback gets a 1-based group number and mode 0, and a return of -1 is turned into a
		// QError.
		ce.resultMatrixTemp = resultMatrix;
		if (BootUserCallBack_CalculateEstimand(GetExportCurrentGroup(ce).index + 1, bootstrapSampleNumber, 0) == -1)
		{
			throw new QError(2, "BOOT_ESTIMAND_ERROR", -1, ce.XmlOutput);
		}
		return 0;
	}

	internal unsafe static int xCountEstimands(double* resultMatrix, CEngine.FBootUserCallBack_CalculateEstimandDelegate BootUserCallBack_CalculateEstimand, int bootstrapSampleNumber, CEngine ce)
	{
		ce.resultMatrixTemp = resultMatrix;
		// The same delegate is called with mode -1, which asks it to return the number of
		// estimands instead of computing them; -1 still signals failure.
		int num = BootUserCallBack_CalculateEstimand(GetExportCurrentGroup(ce).index + 1, bootstrapSampleNumber, -1);
		if (num == -1)
		{
			throw new QError(2, "BOOT_ESTIMAND_ERROR", 1, ce.XmlOutput);
		}
		return num;
	}

	internal static string xLabelForEstimandScalar(int estimandIndex1, int groupNumber1, CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel)
	{
		// Flag 1 asks for a label of one estimand; xLabelForEstimandMatrix passes 0 and index 0 to
		// label the whole matrix.
		return MakeEstimandLabelFromCharacters(1, estimandIndex1, groupNumber1, BootUserCallBack_EstimandLabel);
	}

	internal static string xLabelForEstimandMatrix(int groupNumber1, CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel)
	{
		return MakeEstimandLabelFromCharacters(0, 0, groupNumber1, BootUserCallBack_EstimandLabel);
	}

	internal static string UserEstimandName(CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel)
	{
		// The callback is not called; the text comes from Rr.Xr for the keyed string, followed by
		// a colon.
		return ClassLibrary1.Rr.Xr("11318_User-defined estimands") + ":";
	}

	internal static int xInitialize(ref int nRows, ref int nColumns, CEngine.FBootUserCallBack_InitializeDelegate BootUserCallBack_Initialize)
	{
		// The callback fills in the matrix size through the ref arguments; the method itself
		// always returns 0.
		BootUserCallBack_Initialize(ref nRows, ref nColumns);
		return 0;
	}

	internal static int xCleanup()
	{
		return 0;
	}

	internal static string make_label(string aString, int n)
	{
		// Appends a space and the number, so ("Group", 3) gives "Group 3".
		return aString + string.Format(" {0}", n);
	}

	internal static void WriteRowValue(XmlElement RowNode, double x, CXMLPackager3 packager)
	{
		// The exact value 1.7E+307, which ComputeTwoTailedSignificance and ComputePercentileBound
		// return in place of a probability of 1, is shown as "..." instead of a number.
		if (x != 1.7E+307)
		{
			packager.FPrint(RowNode, x);
		}
		else
		{
			packager.Sprint(RowNode, "...");
		}
	}

	internal unsafe static void WriteBootstrapRowByIndex(XmlElement TableBodyNode, int ivn1, int ivn2, ref List<ZenraraVariable> vnam_L, int itype, int longn, thing_to_bootstrap* ttboots, int indexp1, int nrep, XmlOutputter xo)
	{
		// ivn1 and ivn2 are 1-based variable numbers, turned here into 0-based indexes of vnam_L.
		WriteBootstrapRow(TableBodyNode, vnam_L[ivn1 - 1], vnam_L[ivn2 - 1], itype, longn, ttboots, indexp1, nrep, xo);
	}

	internal static string UpperBoundsLabel([MarshalAs(UnmanagedType.U1)] bool BiasCorrected)
	{
		// Returns the keyed string with its numeric prefix; unlike the other headers it is not
		// passed through Rr.Xr here. BC labels go with bias-corrected bounds and PC labels with
		// percentile bounds.
		if (BiasCorrected)
		{
			return "565_Upper Bounds (BC)";
		}
		return "836_Upper Bounds (PC)";
	}

	internal static string LowerBoundsLabel([MarshalAs(UnmanagedType.U1)] bool BiasCorrected)
	{
		if (BiasCorrected)
		{
			return "564_Lower Bounds (BC)";
		}
		return "835_Lower Bounds (PC)";
	}

	internal static string TwoTailedSignificanceLabel([MarshalAs(UnmanagedType.U1)] bool BiasCorrected)
	{
		if (BiasCorrected)
		{
			return "837_Two Tailed Significance (BC)";
		}
		return "566_Two Tailed Significance (PC)";
	}

	internal static void WriteEstimateTableHeader(XmlElement TableHeadNode, XmlOutputter xo)
	{
		CXMLPackager3 packager = xo.packager;
		XmlElement xmlElement = packager.StartRow(TableHeadNode, "");
		// The Parameter header spans three columns, matching the three cells pictur writes for
		// each row: first variable, arrow, second variable.
		XmlElement xmlElement2 = packager.SprintLeftClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("18_Parameter"), 0, "B1");
		xo.Xml_SetAttribute(xmlElement2, "colspan", "3");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("21_Estimate"), 0, "B2");
		// The Lower and Upper columns hold the confidence bounds, and P the two-tailed
		// significance.
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("22_Lower"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("23_Upper"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("351_P"), 0, "B2");
	}

	internal unsafe static void WriteBootstrapSeRowByIndex(XmlElement TableBodyNode, int ivn1, int ivn2, ref List<ZenraraVariable> vnam_L, int itype, int longn, thing_to_bootstrap* ttboots, int indexp1, int nrep, CEngine ce)
	{
		WriteBootstrapSeRow(TableBodyNode, vnam_L[ivn1 - 1], vnam_L[ivn2 - 1], itype, longn, ttboots, indexp1, nrep, ce);
	}

	internal static void WriteStandardErrorTableHeader(XmlElement TableHeadNode, XmlOutputter xo)
	{
		CXMLPackager3 packager = xo.packager;
		XmlElement xmlElement = packager.StartRow(TableHeadNode, "");
		// Same three-column Parameter header as the estimate table; five statistic columns follow.
		XmlElement xmlElement2 = packager.SprintLeftClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("18_Parameter"), 0, "B1");
		xo.Xml_SetAttribute(xmlElement2, "colspan", "3");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("933_SE"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("934_SE-SE"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("935_Mean"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("936_Bias"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("937_SE-Bias"), 0, "B2");
	}

	internal static void start_clock(int k, CEngine ce)
	{
		// Charges the seconds since the last switch to the category that was running
		// (cclock_kold), adds their square to cclock_ctime2, counts one more start of category k,
		// then makes k the running category. Example: told 10.0, now 10.5, kold 3 gives ctime[3]
		// += 0.5 and ctime2[3] += 0.25.
		double num = second();
		double num2 = num - ce.cclock_told;
		int cclock_kold = ce.cclock_kold;
		ce.cclock_ctime[cclock_kold] = ce.cclock_ctime[cclock_kold] + num2;
		int cclock_kold2 = ce.cclock_kold;
		ce.cclock_ctime2[cclock_kold2] = ce.cclock_ctime2[cclock_kold2] + num2 * num2;
		int[] cclock_ktime = ce.cclock_ktime;
		// k indexes the clock arrays directly, so it must be within their bounds; clkini resets
		// indexes 1 to 17.
		cclock_ktime[k]++;
		ce.cclock_kold = k;
		ce.cclock_told = num;
	}

	internal static void clkini(CEngine ce)
	{
		// Resets categories 1 to 17, leaving index 0 as it was. It starts with category 1 marked
		// as running and counted once, so the first start_clock charges the time since clkini to
		// category 1.
		int num = 1;
		ce.cclock_kold = 1;
		ce.cclock_told = second();
		do
		{
			ce.cclock_ctime[num] = 0.0;
			ce.cclock_ctime2[num] = 0.0;
			ce.cclock_ktime[num] = 0;
			num++;
		}
		while (num <= 17);
		ce.cclock_ktime[1] = 1;
	}

	internal static int clkask(CEngine ce)
	{
		// Returns the category that start_clock made current most recently.
		return ce.cclock_kold;
	}

	internal static string StripNumericPrefix(string s)
	{
		// Drops everything up to and including the first underscore: "565_Upper Bounds (BC)" gives
		// "Upper Bounds (BC)". A string without an underscore is returned unchanged.
		int num = s.IndexOf('_');
		if (num != -1)
		{
			return s.Substring(num + 1);
		}
		return s;
	}

	internal static string StripLeadingSpace(string s)
	{
		// Removes at most one leading space.
		if (s.StartsWith(" "))
		{
			return s.Substring(1);
		}
		return s;
	}

	internal static int ParseNumericPrefix(string s)
	{
		// Reads the number before the first underscore: "565_Upper" gives 565. No underscore, or
		// text that int.TryParse rejects, gives 0. TryParse also accepts surrounding white space
		// and a sign, so "-5_x" gives -5.
		int num = s.IndexOf('_');
		if (num == -1)
		{
			return 0;
		}
		if (!int.TryParse(s.Substring(0, num), out var result))
		{
			return 0;
		}
		return result;
	}

	internal unsafe static XmlElement ppml(XmlElement ParentNode, int m, int n, double* x_L, string UntranslatedTitle1, string UntranslatedTitle2, int nbig, ref List<ZenraraVariable> labr_L, ref List<ZenraraVariable> labc_L, int* indobr_L, int* indobc_L, int labfl, CEngine ce)
	{
		// Forwards with no label callback and group number 0.
		return ppml(ParentNode, m, n, x_L, UntranslatedTitle1, UntranslatedTitle2, nbig, ref labr_L, ref labc_L, indobr_L, indobc_L, labfl, null, 0, ce);
	}

	internal static group_record GetGroupByNumber(int i, CEngine ce)
	{
		// Numbers are 1-based; any i of 1 or less returns the first group. The walk follows i - 1
		// links without checking for the end of the list, so i must not exceed the group count;
		// GroupRecordFromGroupNumber is the variant that throws instead.
		group_record group_record = ce.first_group;
		if (1 < i)
		{
			int num = i - 1;
			do
			{
				group_record = group_record.next;
				num--;
			}
			while (num != 0);
		}
		return group_record;
	}

	internal static void AddModelNote(string aString, int HelpID, CEngine ce)
	{
		// The note goes under the model-notes node of the current submodel's result node and is
		// then added to the tab order.
		XmlElement xmlElement = ce.XmlOutput.Xml_ResultChildOf(ce.XmlOutput.Xml_ModelNotesChildOf(ce.XmlOutput.Xml_CurrentSubmodelNode()));
		XmlElement xmlElement2 = ce.XmlOutput.packager.AddLine(xmlElement, aString, HelpID);
		ce.XmlOutput.packager.AddTabIndex(xmlElement2);
	}

	internal static void WriteRemarkIfPrinting(int remark_level, int key, string StringForAmo, string StringForAmp, int HelpID, CEngine ce)
	{
		// Remarks are written only while gPhysicalPrint is set; PresentEstimationResults clears it
		// while it runs. The key argument is not passed on.
		if (gPhysicalPrint)
		{
			WriteRemark(remark_level, StringForAmo, StringForAmp, HelpID, ce);
		}
	}

	internal static int GetGroupDegreesOfFreedom(group_record g)
	{
		int num;
		// When the group carries a moments row (needmo), one of its nobsvm entries is that extra
		// row: nobsvm 5 gives 4.
		if (g.needmo != 0)
		{
			num = g.nobsvm - 1;
		}
		else
		{
			num = g.nobsvm;
		}
		return num;
	}

	internal static int weight_matrix_size(CEngine ce)
	{
		// Gives a code for the size of the weight matrix: 0 for estimation type 0, 2 for types 5
		// and 6 (IsAdfOrWls), and 1 for the rest. RestoreGroupMatrices and PermuteGroupMatrices
		// read it.
		if (ce.glo_kftype == 0)
		{
			return 0;
		}
		int num;
		if (IsAdfOrWls(ce) == 0)
		{
			num = 1;
		}
		else
		{
			num = 2;
		}
		return num;
	}

	internal static int nkreal(int k)
	{
		// Returns k unchanged.
		return k;
	}

	internal static int nkint(int k)
	{
		// Integer division truncates toward zero: k 5 gives 3, k 4 gives 2, k 1 gives 1, and k 0
		// also gives 1 because (0 - 1) / 2 is 0.
		int num = (k - 1) / 2;
		return num + 1;
	}

	internal static int chrls1Variables(string cand, List<ZenraraVariable> vvector)
	{
		// Returns the 1-based position of the first name equal to cand, ignoring case, or 0 when
		// none matches.
		for (int num = 0; num < vvector.Count; num++)
		{
			if (string.Equals(vvector[num].sname(), cand, StringComparison.OrdinalIgnoreCase))
			{
				return num + 1;
			}
		}
		return 0;
	}

	internal unsafe static void chrls1Parameters(string cand, ref List<CParameter> vvector, int* idx)
	{
		// Same search over parameter labels; the 1-based position, or 0, is written through idx
		// instead of being returned.
		for (int num = 0; num < vvector.Count; num++)
		{
			if (string.Equals(vvector[num].label(), cand, StringComparison.OrdinalIgnoreCase))
			{
				*idx = num + 1;
				return;
			}
		}
		*idx = 0;
	}

	internal unsafe static CAutoInt* AllocIntBuffer(CAutoInt* a, int size)
	{
		// Same overflow guard as AllocDoubleBuffer with four-byte elements: sizes above
		// ulong.MaxValue / 4 (4611686018427387903) pin the byte count at ulong.MaxValue. Example:
		// size 10 gives 40 bytes.
		ulong num = (ulong)size;
		ulong num2 = ((num > 4611686018427387903uL) ? ulong.MaxValue : (num * 4));
		int* value = (int*)NewArray(num2);
		*(long*)a = (long)value;
		return a;
	}

	internal unsafe static void FreeIntBuffer(CAutoInt* a)
	{
		// Releases the pointer held in the first eight bytes; it pairs with AllocIntBuffer.
		DeleteArray(*(void**)a);
	}

	internal static string wsTypeOfMoments(string moments, string statistic)
	{
		string text = null;
		string text2 = null;
		string text3 = null;
		string text4 = null;
		string text5 = null;
		string text6 = null;
		string text7 = null;
		string text8 = null;
		string text9 = null;
		string text10 = null;
		string text11 = null;
		string text12 = null;
		string text13 = null;
		string text14 = null;
		string text15 = null;
		string text16 = null;
		string text17 = null;
		string text18 = null;
		string text19 = null;
		string text20 = null;
		string text21 = null;
		string text22 = null;
		string text23 = null;
		string text24 = null;
		string text25 = null;
		string text26 = null;
		string text27 = null;
		string text28 = null;
		// Both arguments are compared ignoring case. For Sample, Implied and Implied (for all
		// variables) the name comes from CEngine.MatrixNames (13 to 15, 10 to 12, and 7 to 9 for
		// Covariances, Correlations, Means); the other groups return keyed literal strings.
		// Example: ("implied", "MEANS") gives MatrixNames[12]. An unknown statistic or moments
		// kind gives "".
		text = "Sample";
		if (string.Equals(moments, text, StringComparison.OrdinalIgnoreCase))
		{
			text2 = "Covariances";
			if (string.Equals(statistic, text2, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[13];
			}
			text3 = "Correlations";
			if (string.Equals(statistic, text3, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[14];
			}
			text4 = "Means";
			if (string.Equals(statistic, text4, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[15];
			}
			return "";
		}
		text5 = "Residual";
		if (string.Equals(moments, text5, StringComparison.OrdinalIgnoreCase))
		{
			text6 = "Covariances";
			if (string.Equals(statistic, text6, StringComparison.OrdinalIgnoreCase))
			{
				return "614_Residual Covariances";
			}
			text7 = "Correlations";
			if (string.Equals(statistic, text7, StringComparison.OrdinalIgnoreCase))
			{
				return "615_Residual Correlations";
			}
			text8 = "Means";
			if (string.Equals(statistic, text8, StringComparison.OrdinalIgnoreCase))
			{
				return "616_Residual Means";
			}
			return "";
		}
		text9 = "Implied";
		if (string.Equals(moments, text9, StringComparison.OrdinalIgnoreCase))
		{
			text10 = "Covariances";
			if (string.Equals(statistic, text10, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[10];
			}
			text11 = "Correlations";
			if (string.Equals(statistic, text11, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[11];
			}
			text12 = "Means";
			if (string.Equals(statistic, text12, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[12];
			}
			return "";
		}
		text13 = "Implied (for all variables)";
		if (string.Equals(moments, text13, StringComparison.OrdinalIgnoreCase))
		{
			text14 = "Covariances";
			if (string.Equals(statistic, text14, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[7];
			}
			text15 = "Correlations";
			if (string.Equals(statistic, text15, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[8];
			}
			text16 = "Means";
			if (string.Equals(statistic, text16, StringComparison.OrdinalIgnoreCase))
			{
				return CEngine.MatrixNames[9];
			}
			return "";
		}
		text17 = "Bootstrap Implied";
		if (string.Equals(moments, text17, StringComparison.OrdinalIgnoreCase))
		{
			text18 = "Covariances";
			if (string.Equals(statistic, text18, StringComparison.OrdinalIgnoreCase))
			{
				return "620_Bootstrap Implied Covariances";
			}
			text19 = "Correlations";
			if (string.Equals(statistic, text19, StringComparison.OrdinalIgnoreCase))
			{
				return "621_Bootstrap Implied Correlations";
			}
			text20 = "Means";
			if (string.Equals(statistic, text20, StringComparison.OrdinalIgnoreCase))
			{
				return "622_Bootstrap Implied Means";
			}
			return "";
		}
		text21 = "Bootstrap Sample";
		if (string.Equals(moments, text21, StringComparison.OrdinalIgnoreCase))
		{
			text22 = "Covariances";
			if (string.Equals(statistic, text22, StringComparison.OrdinalIgnoreCase))
			{
				return "623_Bootstrap Sample Covariances";
			}
			text23 = "Correlations";
			if (string.Equals(statistic, text23, StringComparison.OrdinalIgnoreCase))
			{
				return "624_Bootstrap Sample Correlations";
			}
			text24 = "Means";
			if (string.Equals(statistic, text24, StringComparison.OrdinalIgnoreCase))
			{
				return "625_Bootstrap Sample Means";
			}
			return "";
		}
		text25 = "Bootstrap Implied (for all variables)";
		if (string.Equals(moments, text25, StringComparison.OrdinalIgnoreCase))
		{
			text26 = "Covariances";
			if (string.Equals(statistic, text26, StringComparison.OrdinalIgnoreCase))
			{
				return "626_Bootstrap Implied (for all variables) Covariances";
			}
			text27 = "Correlations";
			if (string.Equals(statistic, text27, StringComparison.OrdinalIgnoreCase))
			{
				return "627_Bootstrap Implied (for all variables) Correlations";
			}
			text28 = "Means";
			if (string.Equals(statistic, text28, StringComparison.OrdinalIgnoreCase))
			{
				return "628_Bootstrap Implied (for all variables) Means";
			}
			return "";
		}
		return "";
	}

	internal unsafe static void ScaledObjective(double* scale_L, int n, double* x_L, double* f, double* g_L, int* ind, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		// Forwards every argument unchanged to EvaluateScaledObjective.
		EvaluateScaledObjective(scale_L, n, x_L, f, g_L, ind, passValue, ce);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool SpecialContains(string s, CEngine ce)
	{
		return ce.stringSpecial1.Contains(s);
	}

	internal unsafe static char* wcschr(char* _String, [MarshalAs(UnmanagedType.U2)] char _C)
	{
		// The C-named wrappers below pass their arguments straight to the managed versions, so
		// they have the same null and terminator behaviour.
		return NativeWcschr(_String, _C);
	}

	internal unsafe static char* wcsrchr(char* _String, [MarshalAs(UnmanagedType.U2)] char _C)
	{
		return NativeWcsrchr(_String, _C);
	}

	internal unsafe static uint GetTempFileName(char* lpPathName, char* lpPrefixString, uint uUnique, char* lpTempFileName)
	{
		return GetTempFileNameW(lpPathName, lpPrefixString, uUnique, lpTempFileName);
	}

	internal unsafe static void CreateTempFileName(char* TempPath, char* FileName, char* Prefix)
	{
		// Passes unique 0, so the name takes its number from Environment.TickCount and the call
		// always reports success.
		GetTempFileNameW(TempPath, Prefix, 0u, FileName);
	}

	internal static void exper(XmlOutputter xo)
	{
		_ = XmlOutputter.QELEVEL_NONE;
	}

	internal static void SetExportCurrentGroup(group_record g, CEngine ce)
	{
		// Sets the group that the GetGroup accessors, variableName, nVariables, MatrixOut and the
		// estimand callbacks read; it must be set before any of them is called.
		ce.currentGroup = g;
	}

	internal static group_record GetExportCurrentGroup(CEngine ce)
	{
		return ce.currentGroup;
	}

	internal static string variableName(int variableNumber, CEngine ce)
	{
		// variableNumber is 1-based and indexes the current group's VariableVector.
		return ce.currentGroup.VariableVector[variableNumber - 1].sname();
	}

	internal static int nVariables(CEngine ce)
	{
		return ce.currentGroup.nv;
	}

	internal static int NumberOfGroups(CEngine ce)
	{
		return ce.glo_ngroup;
	}

	internal unsafe static int MatrixOut(XmlElement SectionNode, int NRows, int NColumns, double* matrix, string untranslatedTitle1, string untranslatedTitle2, CEngine.FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel, int groupNumber1, CEngine ce)
	{
		List<ZenraraVariable> labr_L = null;
		labr_L = ce.currentGroup.VariableVector;
		// The current group's variable list serves for both row and column labels; nbig 0 and
		// labfl 1 are passed through to ppml together with the estimand label callback.
		ppml(SectionNode, NRows, NColumns, matrix, untranslatedTitle1, untranslatedTitle2, 0, ref labr_L, ref labr_L, null, null, 1, BootUserCallBack_EstimandLabel, groupNumber1, ce);
		return 0;
	}

	internal unsafe static int SymmetricMatrixOut(XmlElement SectionNode, int n, double* matrix, string untranslatedTitle1, string untranslatedTitle2, int* labels, CEngine ce)
	{
		List<ZenraraVariable> labr_L = null;
		labr_L = ce.currentGroup.VariableVector;
		// The same label index array serves rows and columns, and nbig is -1 for the symmetric
		// layout; there is no label callback.
		ppml(SectionNode, n, n, matrix, untranslatedTitle1, untranslatedTitle2, -1, ref labr_L, ref labr_L, labels, labels, 1, ce);
		return 0;
	}

	internal unsafe static int MessageBox(HWND__* hWnd, char* lpText, char* lpCaption, uint uType)
	{
		return MessageBoxW(hWnd, lpText, lpCaption, uType);
	}

	internal static group_record GroupRecordFromGroupNumber(int GroupNumber, CEngine ce)
	{
		// GroupNumber 1 or less returns the first group, which is null when there are no groups.
		// Walking past the last group throws QError instead of returning null.
		group_record group_record = ce.first_group;
		int num2 = GroupNumber - 1;
		for (int num = 0; num < num2; num++)
		{
			group_record = group_record.next;
			if (group_record == null)
			{
				throw new QError(2, ClassLibrary1.Rr.Xr("718_There is no such group."), ce.XmlOutput);
			}
		}
		return group_record;
	}

	internal static void CheckPositiveValue(double Value, string Message, CEngine ce)
	{
		try
		{
			if (Value <= 0.0)
			{
				throw new QError(1, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("671_%1 must be positive."), Message), ce.XmlOutput);
			}
		}
		catch (QError)
		{
		}
	}

	internal static void histogram_init(CHistogram x, double smallest, double largest)
	{
		x.SampleCount = 0;
		x.Variance = 0.0;
		x.xbar = 0.0;
		x.Deviation = 0.0;
		// Widens a zero-width range: the top is raised to at least smallest plus a millionth of
		// |smallest|, and to at least smallest + 1E-06, so step is never zero.
		double num = Math.Abs(smallest) * 1E-06 + smallest;
		double num2 = ((!(largest > num)) ? num : largest);
		double num3 = smallest + 1E-06;
		double num4 = ((num2 > num3) ? num2 : num3);
		// Fifteen bins with centres from smallest to the top: the range is split into 14 steps and
		// start sits half a step below smallest. Example: smallest 0, largest 14 gives step 1 and
		// start -0.5, so 0 falls in bin 0 and 14 in bin 14.
		double num5 = (num4 - smallest) / 14.0;
		x.step = num5;
		x.start = smallest - num5 * 0.5;
		int num6 = 0;
		do
		{
			x.count[num6] = 0;
			num6++;
		}
		while (num6 < 15);
	}

	internal static void histogram_add(CHistogram x, double value)
	{
		double step = x.step;
		// With step 0 the value is dropped entirely and is neither binned nor counted.
		if (step != 0.0)
		{
			// Truncation puts value v into bin (v - start) / step; values must lie within the
			// range given to histogram_init so the index stays in 0 to 14.
			int num = (int)((value - x.start) / step);
			int[] array = x.count;
			array[num]++;
			int num2 = x.SampleCount + 1;
			x.SampleCount = num2;
			if (num2 == 1)
			{
				x.xbar = value;
				x.Deviation = value;
				x.Variance = 0.0;
				return;
			}
			// Running mean and sum of squared deviations in one pass: Deviation is the change from
			// the old mean, xbar moves by Deviation / n, and Variance grows by Deviation times
			// (value - new mean). Variance therefore holds the sum, not the sample variance.
			// Example: values 2 then 4 give xbar 3 and Variance 0 + 2 * 1 = 2.
			double xbar = x.xbar;
			double num3 = value - xbar;
			x.Deviation = num3;
			double num4 = num3 / (double)num2 + xbar;
			x.xbar = num4;
			x.Variance = x.Deviation * (value - num4) + x.Variance;
		}
	}

	internal static void histogram_show(XmlElement ParentNode, CHistogram x, string stringTitle1, string stringTitle2, int helptitle, int helpuseit, CEngine ce)
	{
		CXMLPackager3 packager = ce.XmlOutput.packager;
		string text = "|*******************************************************";
		string stringTitle3 = stringTitle1 + " " + stringTitle2;
		XmlElement tablenode = ce.XmlOutput.packager.LittleStartTable(ParentNode, 3, stringTitle3, stringTitle3, helptitle);
		// The titled table is created before this test, so an empty histogram still produces a
		// table with no rows.
		if (x.SampleCount == 0 || x.step == 0.0)
		{
			return;
		}
		int[] count = x.count;
		int num = 0;
		for (int j = 0; j < 15; j++)
		{
			if (num <= count[j])
			{
				num = count[j];
			}
		}
		// Scales the counts so the tallest bar has at most 20 stars: divisor d = (max - 1) / 20 +
		// 1, and each count is divided rounding up. Example: max 45 gives d 3, so 45 becomes 15
		// and 1 stays 1. x.count is overwritten with the scaled values, so add no more values
		// afterwards.
		int num2 = (num - 1) / 20 + 1;
		int num4 = num2 - 1;
		for (int num3 = 0; num3 < 15; num3++)
		{
			count = x.count;
			count[num3] = (count[num3] + num4) / num2;
		}
		XmlElement xmlElement = packager.StartRow(tablenode, "");
		packager.Sprint(xmlElement, "");
		packager.Sprint(xmlElement, "");
		packager.SprintLeft(xmlElement, "|--------------------");
		for (int i = 0; i < 15; i++)
		{
			XmlElement xmlElement2 = packager.StartRow(tablenode, "");
			if (i == 7)
			{
				packager.SprintLeft(xmlElement2, ClassLibrary1.Su.Macro("N = %1", x.SampleCount), 7609);
			}
			else if (i == 8)
			{
				XmlElement xmlElement3 = packager.SprintLeft(xmlElement2, "");
				packager.FPrintMacro1(xmlElement3, ClassLibrary1.Rr.Xr("46_Mean = %1"), x.xbar, helpuseit);
			}
			else if (i == 9)
			{
				// Standard error of the mean, square root of the sum of squares over (n - 1) * n.
				// Example: values 2 and 4 give sqrt(2 / (1 * 2)) = 1. With n of 1 the divisor is
				// 0.
				double num5 = x.SampleCount;
				XmlElement xmlElement4 = packager.SprintLeft(xmlElement2, "");
				packager.FPrintMacro1(xmlElement4, ClassLibrary1.Rr.Xr("47_S. e. = %1"), Math.Sqrt(x.Variance / ((num5 - 1.0) * num5)), 7610);
			}
			else
			{
				packager.Sprint(xmlElement2, "");
			}
			double num6 = x.step;
			// The number in each row is the bin centre: start plus half a step plus i steps.
			packager.FPrint(xmlElement2, x.start + num6 * 0.5 + (double)i * num6);
			// Taking count + 1 characters always keeps the leading "|", so an empty bin shows a
			// bare bar; scaled counts are at most 20, well within the string.
			packager.SprintLeft(xmlElement2, text.Substring(0, x.count[i] + 1));
		}
		XmlElement xmlElement5 = packager.StartRow(tablenode, "");
		packager.SprintLeft(xmlElement5, "");
		packager.SprintLeft(xmlElement5, "");
		packager.SprintLeft(xmlElement5, "|--------------------");
	}

	internal unsafe static long DispatchMessage(tagMSG* lpMsg)
	{
		return DispatchMessageW(lpMsg);
	}

	internal static void domany(int n)
	{
		// Calls doevents n times; n of zero or less does nothing.
		if (0 < n)
		{
			int num = n;
			do
			{
				doevents();
				num--;
			}
			while (num != 0);
		}
	}

	internal unsafe static void PassMomentValues(double* s, group_record g, int GroupNumber, CEngine.F_PassValueDelegate passValue)
	{
		if (passValue == null)
		{
			return;
		}
		int nobsvm = g.nobsvm;
		int needmo = g.needmo;
		// With a moments row, the covariances cover only the first nobsvm - 1 variables and are
		// sent with kind 1 over the lower triangle, then the means are sent with kind 2 on the
		// diagonal. Example: nobsvm 4 gives 6 covariance calls and 3 mean calls.
		if (needmo != 0)
		{
			for (int i = 1; i <= nobsvm - 1; i++)
			{
				for (int j = 1; j <= i; j++)
				{
					passValue(1, GroupNumber, i, j, CovFromMom(needmo, s, i, j));
				}
			}
			for (int k = 1; k <= nobsvm - 1; k++)
			{
				passValue(2, GroupNumber, k, k, MeanFromMom(needmo, s, k));
			}
			return;
		}
		// Without a moments row every variable has a covariance: nobsvm 4 gives 10 kind-1 calls
		// and no means.
		for (int l = 1; l <= nobsvm; l++)
		{
			for (int m = 1; m <= l; m++)
			{
				passValue(1, GroupNumber, l, m, CovFromMom(0, s, l, m));
			}
		}
	}

	internal static int GetUseDde(CEngine ce)
	{
		return ce.use_dde;
	}

	internal unsafe static void interact_show_sig(double* sig, group_record agroup, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		// Does nothing unless the use_dde flag of the engine is set.
		if (GetUseDde(ce) == 0)
		{
			return;
		}
		group_record group_record = ce.first_group;
		if (group_record != null)
		{
			// Finds the 1-based position of agroup in the group list; a group that is not in the
			// list sends nothing.
			int num = 0;
			while (true)
			{
				num++;
				if (group_record == agroup)
				{
					break;
				}
				group_record = group_record.next;
				if (group_record == null)
				{
					return;
				}
			}
			PassMomentValues(sig, group_record, num, passValue);
		}
	}

	internal static void interact_send_parametermap(CEngine ce)
	{
	}

	internal unsafe static COriginalRNG* SeedRng(COriginalRNG* rng)
	{
		*(int*)rng = 11;
		return rng;
	}

	internal static void StartDebuggingHeap()
	{
	}

	internal static void set_windows_kbd_stop(int k)
	{
		// Stores k in the static InterruptRequest.
		InterruptRequest = k;
	}

	internal unsafe static char* TokenizeWide(char* _String, char* _Delimiter)
	{
		// Passes a null context, so the continuation is the shared wcstokNext.
		return wcstok(_String, _Delimiter, null);
	}

	internal static model FindModelByName(string cand, CEngine ce)
	{
		// Returns the first model whose name matches ignoring case, or null.
		for (model model = ce.first_model; model != null; model = model.next)
		{
			if (string.Equals(model.name, cand, StringComparison.OrdinalIgnoreCase))
			{
				return model;
			}
		}
		return null;
	}

	internal static constraint AddConstraint(model m)
	{
		// Appends to the model's constraint list and keeps first_constraint and last_constraint
		// consistent; the caller fills in the returned record.
		constraint constraint = new constraint();
		constraint.next = null;
		constraint last_constraint = m.last_constraint;
		if (last_constraint == null)
		{
			m.last_constraint = constraint;
			m.first_constraint = constraint;
		}
		else
		{
			last_constraint.next = constraint;
			m.last_constraint = constraint;
		}
		return constraint;
	}

	internal static void rmsr_gfi_initialize(model ptr)
	{
		// Clears the numerator and denominator accumulators of the model.
		ptr.rmsr_n = 0.0;
		ptr.rmsr_d = 0.0;
		ptr.gfi_n = 0.0;
		ptr.gfi_d = 0.0;
	}

	internal static void ResetNoncentrality(model m)
	{
		// Clearing the flag makes the next ComputeNoncentrality recompute the estimate and its
		// bounds.
		m.NoncentralityHasBeenAttempted = 0;
	}

	internal unsafe static model model_create(string stringCand_L, CEngine ce)
	{
		model model = new model();
		model.next = null;
		model.first_constraint = null;
		model.last_constraint = null;
		model last_model = ce.last_model;
		// Models are numbered from 0 in creation order by taking the previous last model's index
		// plus one, and are appended at the tail.
		if (last_model == null)
		{
			model.index = 0;
			ce.last_model = model;
			ce.first_model = model;
		}
		else
		{
			model.index = last_model.index + 1;
			ce.last_model.next = model;
			ce.last_model = model;
		}
		model.name = string.Copy(stringCand_L);
		rmsr_gfi_initialize(model);
		// nparams -1 marks a model that has not been fitted; RemoveUnfittedModels unlinks such
		// models, and the comparison routines skip models with negative nparams.
		model.probability = double.MinValue;
		model.nparams = -1;
		model.FitValue = 0.0;
		model.is_defined = 0;
		// One double per addin fit measure; with no measures, malloc still hands back one byte.
		// The block is not freed here.
		model.AddinFitMeasures = (double*)malloc((ulong)NAddinFitMeasures * 8uL);
		ResetNoncentrality(model);
		return model;
	}

	internal static model FindOrCreateModel(string cand_L, CEngine ce)
	{
		// Looking up first keeps names unique ignoring case; a new model is created only on a
		// miss.
		model model = FindModelByName(cand_L, ce);
		if (model == null)
		{
			model = model_create(cand_L, ce);
		}
		return model;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool CloseToLEAVE_BLANK(double x)
	{
		// The threshold is half of double.MinValue, so double.MinValue, the value the fit routines
		// return when a statistic cannot be computed, counts as blank while ordinary negatives do
		// not.
		return x < -8.988465674311579E+307;
	}

	internal static int CountFreeDataPoints(CEngine ce)
	{
		// When flag 58 is set the count is total sample size minus one per group: nstot 300 with 2
		// groups gives 298. Otherwise the value in igot[61] is taken off instead.
		if (ce.GotFlags[58] != 0)
		{
			return ce.glo_nstot - ce.glo_ngroup;
		}
		return ce.glo_nstot - ce.igot[61];
	}

	internal static int IsWeightedOrMlEstimation(CEngine ce)
	{
		int glo_kftype = ce.glo_kftype;
		// True for estimation types 0, 1, 4, 5 and 6; false for 2 and 3.
		return (glo_kftype == 0 || 4 == glo_kftype || 1 == glo_kftype || IsAdfOrWls(ce) != 0) ? 1 : 0;
	}

	internal static int ShouldUseFitMeasures(CEngine ce)
	{
		return IsWeightedOrMlEstimation(ce);
	}

	internal static int ShouldReportNoncentrality(CEngine ce)
	{
		// Requires a type that IsWeightedOrMlEstimation accepts, and then either flag 23 unset, or
		// flag 60 set with the preset saturated fit marked usable.
		if (IsWeightedOrMlEstimation(ce) != 0 && (ce.GotFlags[23] == 0 || (ce.GotFlags[60] != 0 && SaturatedOK(ce))))
		{
			return 1;
		}
		return 0;
	}

	internal unsafe static void ComputeNoncentrality(model m)
	{
		// Runs at most once per model until ResetNoncentrality clears the flag.
		if (m.NoncentralityHasBeenAttempted == 0)
		{
			m.NoncentralityHasBeenAttempted = 1;
			int num = m.ndf;
			if (num > 0)
			{
				double num2 = num;
				double f = m.FitValue;
				// The point estimate is fit value minus degrees of freedom: FitValue 30 with ndf
				// 20 gives 10. The bounds come from general_find_noncentrality at 0.05 and 0.95,
				// and all three are pinned at 0 from below.
				m.noncentrality = f - num2;
				long value = NoncentralitySearchSteps;
				m.noncentrality_lo = general_find_noncentrality(num2, 0.05, f, value);
				double num3 = (m.noncentrality_hi = general_find_noncentrality(m.ndf, 0.95, m.FitValue, value));
				if (m.noncentrality < 0.0)
				{
					m.noncentrality = 0.0;
				}
				if (m.noncentrality_lo < 0.0)
				{
					m.noncentrality_lo = 0.0;
				}
				if (num3 < 0.0)
				{
					m.noncentrality_hi = 0.0;
				}
			}
			else
			{
				// With no positive degrees of freedom all three values are 0.
				m.noncentrality = 0.0;
				m.noncentrality_lo = 0.0;
				m.noncentrality_hi = 0.0;
			}
		}
	}

	internal static void DisposeGroups(CEngine ce)
	{
		group_record next;
		for (group_record group_record = ce.first_group; group_record != null; group_record = next)
		{
			// The next link is read before Dispose so the walk does not depend on the disposed
			// record. ce.first_group is left pointing at the first disposed group.
			next = group_record.next;
			((IDisposable)group_record).Dispose();
		}
	}

	internal static void TraverseModels(CEngine ce)
	{
		model model = ce.first_model;
		if (model != null)
		{
			do
			{
				model = model.next;
			}
			while (model != null);
		}
	}

	internal static void CheckParameterNumber(int ParameterNumber, CEngine ce)
	{
		// Valid numbers run from 1 to glo_nconst + glo_ntheta, the same range that
		// ResolveNegativeParameter maps negative references into.
		if (ParameterNumber < 1 || ParameterNumber > ce.glo_nconst + ce.glo_ntheta)
		{
			throw new QError(1, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("717_%1 is not a valid parameter number."), ParameterNumber), ce.XmlOutput);
		}
	}

	internal static void SetCommandValueIfUnset(int CommandNumber, int value, CEngine ce)
	{
		int[] got = ce.GotFlags;
		// Only a command that is not set yet takes the value, stored as both int and double; an
		// existing setting is left untouched.
		if (got[CommandNumber] == 0)
		{
			got[CommandNumber] = 1;
			ce.igot[CommandNumber] = value;
			ce.fgot[CommandNumber] = value;
		}
	}

	internal static void zenrara_exit(int return_code, CEngine ce)
	{
		// Runs zenrara_cleanup before the process ends, since exit does not return.
		zenrara_cleanup(ce);
		exit(return_code);
	}

	internal static int AnyGroupNeedsMoments(CEngine ce)
	{
		// Returns 1 as soon as any group has a moments row, else 0.
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			if (group_record.needmo != 0)
			{
				return 1;
			}
		}
		return 0;
	}

	internal static void dout123(XmlElement RowNode, double x, int HelpID, CXMLPackager3 packager)
	{
		// Blank sentinels become empty cells so missing fit values do not print as huge negative
		// numbers.
		if (CloseToLEAVE_BLANK(x))
		{
			packager.Sprint(RowNode, "");
		}
		else
		{
			packager.FPrint(RowNode, x, HelpID);
		}
	}

	internal static string TranslateModelName(string TranslatedString)
	{
		// Turns the text Rr.Xr returns for the four built-in model names back into fixed English
		// names, ignoring case; any other name is returned as given.
		if (string.Equals(TranslatedString, ClassLibrary1.Rr.Xr("710_Saturated model"), StringComparison.OrdinalIgnoreCase))
		{
			return "Saturated model";
		}
		if (string.Equals(TranslatedString, ClassLibrary1.Rr.Xr("727_Independence model"), StringComparison.OrdinalIgnoreCase))
		{
			return "Independence model";
		}
		if (string.Equals(TranslatedString, ClassLibrary1.Rr.Xr("728_Zero model"), StringComparison.OrdinalIgnoreCase))
		{
			return "Zero model";
		}
		if (string.Equals(TranslatedString, ClassLibrary1.Rr.Xr("711_Null model"), StringComparison.OrdinalIgnoreCase))
		{
			return "Null model";
		}
		return TranslatedString;
	}

	internal unsafe static void WriteFitMeasure(XmlElement RowNode, model m, char* label, double x, int HelpID, CEngine ce)
	{
		CXMLPackager3 packager = ce.XmlOutput.packager;
		// Writes the cell and then passes the label and raw value to dak and punchout, even when
		// the cell was left blank.
		dout123(RowNode, x, HelpID, packager);
		dak(m, ce);
		punchout(label, x, ce);
	}

	internal unsafe static void WriteFitMeasureInteger(XmlElement RowNode, model m, char* label, double x, int HelpID, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 packager = xo.packager;
		if (CloseToLEAVE_BLANK(x))
		{
			packager.Sprint(RowNode, "", HelpID);
		}
		else
		{
			// Adds 0.01 before truncating toward zero, so 4.995 prints as 5 while 3.98 prints as
			// 3.
			packager.IPrint(RowNode, (int)(x + 0.01), HelpID);
		}
		dak(m, ce);
		punchout(label, x, ce);
	}

	internal static void dout93(XmlElement RowNode, double x, CXMLPackager3 packager)
	{
		if (CloseToLEAVE_BLANK(x))
		{
			packager.Sprint(RowNode, "");
		}
		else
		{
			packager.FPrint(RowNode, x);
		}
	}

	internal static void dout103(XmlElement RowNode, double x, CXMLPackager3 packager)
	{
		if (CloseToLEAVE_BLANK(x))
		{
			packager.Sprint(RowNode, "");
		}
		else if (x > 99999.0 || x < -9999.0)
		{
			packager.FPrint(RowNode, x);
		}
		else
		{
			packager.FPrint(RowNode, x);
		}
	}

	internal static double MultiplyIfValid(double a, double b)
	{
		// Either input being blank makes the product blank (double.MinValue) instead of a huge
		// number.
		if (!CloseToLEAVE_BLANK(a) && !CloseToLEAVE_BLANK(b))
		{
			return a * b;
		}
		return double.MinValue;
	}

	internal static void WriteDegreesOfFreedomTable(CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 packager = xo.packager;
		if (xo.Xml_SuppressingOutput())
		{
			return;
		}
		XmlElement tfileNode = null;
		XmlElement xmlElement = null;
		// The table goes under the second child node of the current submodel node. Example: 20
		// sample moments and 12 parameters give 8 degrees of freedom.
		XmlElement xmlElement2 = (XmlElement)xo.Xml_CurrentSubmodelNode().ChildNodes.Item(1);
		XmlElement tablenode = packager.StartTable(xmlElement2, ref xmlElement, ref tfileNode, 2, ClassLibrary1.Rr.Xr("690_Computation of degrees of freedom"), "same", 690);
		xo.Xml_SetAttribute(tfileNode, "class", "PLAINTABLE");
		XmlElement xmlElement3 = packager.StartRow(tablenode, "");
		packager.SprintRowHeader(xmlElement3, ClassLibrary1.Rr.Xr("691_Number of distinct sample moments:"));
		packager.IPrint(xmlElement3, ce.DegreesOfFreedomModel);
		XmlElement xmlElement4 = packager.StartRow(tablenode, "");
		packager.SprintRowHeader(xmlElement4, ClassLibrary1.Rr.Xr("692_Number of distinct parameters to be estimated:"));
		packager.IPrint(xmlElement4, ce.glo_ntheta);
		XmlElement xmlElement5 = packager.StartRow(tablenode, "");
		packager.SprintRowHeader(xmlElement5, ClassLibrary1.Rr.XrMacro2("51_Degrees of freedom (%1 - %2):", ce.DegreesOfFreedomModel, ce.glo_ntheta));
		packager.IPrint(xmlElement5, ce.DegreesOfFreedomModel - ce.glo_ntheta);
	}

	internal static void ResolveNegativeParameter(ref int i, CEngine ce)
	{
		int num = i;
		// A negative reference -j becomes glo_ntheta + j, placing it after the free parameters:
		// with ntheta 10, -3 becomes 13.
		if (num < 0)
		{
			i = ce.glo_ntheta - num;
		}
	}

	internal static void ResolveModelEqualities(model m, CEngine ce)
	{
		for (constraint constraint = m.first_constraint; constraint != null; constraint = constraint.next)
		{
			// Only element type 1 (an equal pair) holds parameter references; other constraint
			// types are left alone.
			if (constraint.element_type == 1)
			{
				ResolveNegativeParameter(ref constraint.equal_pair.left, ce);
				ResolveNegativeParameter(ref constraint.equal_pair.right, ce);
			}
		}
	}

	internal static void ResolveAllEqualities(CEngine ce)
	{
		model model = ce.first_model;
		if (model != null)
		{
			do
			{
				ResolveModelEqualities(model, ce);
				model = model.next;
			}
			while (model != null);
		}
	}

	internal static void CheckAllEqualities(CEngine ce)
	{
		for (model model = ce.first_model; model != null; model = model.next)
		{
			for (constraint constraint = model.first_constraint; constraint != null; constraint = constraint.next)
			{
				// Each side of each equal pair in every model goes through
				// CheckConstraintParameter, normally after ResolveAllEqualities has mapped
				// negative references.
				if (constraint.element_type == 1)
				{
					CheckConstraintParameter(model, constraint.equal_pair.left, ce);
					CheckConstraintParameter(model, constraint.equal_pair.right, ce);
				}
			}
		}
	}

	internal static int CountEqualityConstraints(model m)
	{
		int num = 0;
		for (constraint constraint = m.first_constraint; constraint != null; constraint = constraint.next)
		{
			// Type 2 constraints refer to another model, whose equalities are counted recursively
			// and added; type 1 counts one each.
			switch (constraint.element_type)
			{
			case 2:
				num += CountEqualityConstraints(constraint.other_model);
				break;
			case 1:
				num++;
				break;
			}
		}
		return num;
	}

	internal static double SearchChiUpperBound(double alpha, double df, double actual_chi2, int nstot, int correct)
	{
		// num is the chi-square per unit of sample size (actual_chi2 / (nstot - correct)). The
		// search looks for the smallest whole N for which ChiSquareCdf(N * num, df), an upper-tail
		// probability, is no more than alpha; -1 means no answer.
		double num = actual_chi2 / (double)(nstot - correct);
		if (df < 0.5 || num < df * 1E-07)
		{
			return -1.0;
		}
		// The search starts at df / num and steps by sqrt(2 df) / num + 1 until the tail drops to
		// alpha, giving up above 10,000,000.
		int num2 = (int)(df / num);
		if (num2 > 10000000)
		{
			return -1.0;
		}
		int num3 = (int)(Math.Sqrt(df * 2.0) / num + 1.0);
		int num4 = num3 + num2;
		while (ChiSquareCdf((double)num4 * num, df) > alpha)
		{
			num2 = num4;
			if (num4 > 10000000)
			{
				return -1.0;
			}
			num4 += num3;
		}
		int num5 = num4;
		// Bisection on whole numbers keeps num2 where the tail is still above alpha and num5 where
		// it is not, until they are adjacent.
		while (num5 - num2 > 1)
		{
			num4 = (num5 + num2) / 2;
			if (ChiSquareCdf((double)num4 * num, df) > alpha)
			{
				num2 = num4;
				if (num4 > 10000000)
				{
					return -1.0;
				}
			}
			else
			{
				num5 = num4;
			}
		}
		// The count is shifted back by correct - 1, the reverse of the divisor used for num.
		return (double)num5 + (double)correct - 1.0;
	}

	internal static double ComputeNestedFitRatio(model m1, model m2, model m3)
	{
		if (m1.ndf != 0 && m2.ndf != 0 && m3.ndf != 0 && m3.FitValue != 0.0)
		{
			// Difference of fit-per-degree-of-freedom between m1 and m2 over the same ratio for
			// m3. WriteNestedModelComparisons shows it in the RFI column. A zero ndf, or a zero m3
			// fit, gives the blank value.
			return (m1.FitValue / (double)m1.ndf - m2.FitValue / (double)m2.ndf) / (m3.FitValue / (double)m3.ndf);
		}
		return double.MinValue;
	}

	internal static double ComputeNestedFitRatioMinusOne(model m1, model m2, model m3)
	{
		if (m1.ndf != 0 && m2.ndf != 0 && m3.ndf != 0 && m3.FitValue != 0.0)
		{
			// Same as ComputeNestedFitRatio but with 1 taken off the m3 ratio; it fills the TLI
			// column.
			return (m1.FitValue / (double)m1.ndf - m2.FitValue / (double)m2.ndf) / (m3.FitValue / (double)m3.ndf - 1.0);
		}
		return double.MinValue;
	}

	internal static double ComputeRho1(model m1, model m2, model m3)
	{
		if (m1.nparams >= 0 && m2.nparams >= 0 && m3.nparams >= 0)
		{
			// Excess fit over degrees of freedom for each model, pinned at 0. Result: (max(d1, d2)
			// - d2) / max(d3, d2). Example: d1 30, d2 10, d3 100 gives 0.2. A zero denominator or
			// any negative nparams gives the blank value.
			double num = m1.FitValue - (double)m1.ndf;
			double num2 = ((!(num > 0.0)) ? 0.0 : num);
			double num3 = m2.FitValue - (double)m2.ndf;
			double num4 = ((!(num3 > 0.0)) ? 0.0 : num3);
			double num5 = m3.FitValue - (double)m3.ndf;
			double num6 = ((!(num5 > 0.0)) ? 0.0 : num5);
			double num7 = ((!(num2 > num4)) ? num4 : num2);
			double num8 = ((!(num6 > num4)) ? num4 : num6);
			if (num8 == 0.0)
			{
				return double.MinValue;
			}
			return (num7 - num4) / num8;
		}
		return double.MinValue;
	}

	internal static double ComputeDeltaFromNull(model m1, model m2, model m3)
	{
		if (m1.nparams >= 0 && m2.nparams >= 0 && m3.nparams >= 0)
		{
			// (F1 - F2) / F3, shown in the NFI column; a zero F3 gives the blank value.
			double f = m3.FitValue;
			if (f == 0.0)
			{
				return double.MinValue;
			}
			return (m1.FitValue - m2.FitValue) / f;
		}
		return double.MinValue;
	}

	internal static double ComputeRho2Ratio(model m1, model m2, model m3)
	{
		if (m1.nparams >= 0 && m2.nparams >= 0 && m3.nparams >= 0)
		{
			double num = m2.ndf;
			double f = m3.FitValue;
			// (F1 - F2) / (F3 - df2), shown in the IFI column; a zero denominator gives the blank
			// value.
			if (f == num)
			{
				return double.MinValue;
			}
			return (m1.FitValue - m2.FitValue) / (f - num);
		}
		return double.MinValue;
	}

	internal unsafe static void WriteNestedModelComparisons(model null_model, model saturated_model, CEngine ce)
	{
		CXMLPackager3 packager = ce.XmlOutput.packager;
		XmlElement tableBodyNode = null;
		XmlElement xmlElement = null;
		int num = 0;
		// The largest equality count over all models sizes both pair buffers; with no equalities
		// malloc still returns a one-byte block.
		for (model model3 = ce.first_model; model3 != null; model3 = model3.next)
		{
			int constraintCount = CountEqualityConstraints(model3);
			if (constraintCount >= num)
			{
				num = constraintCount;
			}
		}
		int* ptr = (int*)malloc((ulong)(num * 2) * 4uL);
		int* ptr2 = (int*)malloc((ulong)(num * 4) * 4uL);
		int num2 = 0;
		for (model model4 = ce.first_model; model4 != null; model4 = model4.next)
		{
			// Each model other than the baseline models is taken in turn as the model assumed
			// correct.
			if (model4 == null_model || model4 == saturated_model)
			{
				continue;
			}
			// WriteEqualityPairs returns a pointer past the last written entry; dividing the distance by 2 gives
			// the number of pairs.
			int num3 = (int)(WriteEqualityPairs(model4, ptr) - ptr) / 2;
			int i = 0;
			for (model model5 = ce.first_model; model5 != null; model5 = model5.next)
			{
				if (model5 == null_model || model5 == saturated_model || model5 == model4)
				{
					continue;
				}
				// Only models with fewer parameters than the assumed model, and at least one
				// equality of their own, are compared, and only when EqualitiesImpliedBy accepts
				// the two pair lists.
				int num4 = model4.nparams - model5.nparams;
				if (num4 <= 0)
				{
					continue;
				}
				int num5 = (int)(WriteEqualityPairs(model5, ptr2) - ptr2) / 2;
				if (num5 <= 0 || EqualitiesImpliedBy(ptr, num3, ptr2, num5) == 0)
				{
					continue;
				}
				// The section is created at the first qualifying pair only, and each assumed model
				// gets a table only when it has a row, so no empty tables are written.
				if (num2 == 0)
				{
					xmlElement = packager.StartSection(ce.XmlOutput.Xml_GetRootNode(), "", ClassLibrary1.Rr.Xr("56_Model Comparison"), ClassLibrary1.Rr.Xr("57_Nested Model Comparisons"), 960);
					num2 = 1;
				}
				if (i == 0)
				{
					tableBodyNode = packager.LittleStartTable(xmlElement, 8, ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("698_Assuming model %1 to be correct:"), model4.name), "same", 0);
					XmlElement xmlElement2 = packager.StartRow(tableBodyNode, "");
					packager.SprintLeftClass(xmlElement2, ClassLibrary1.Rr.Xr("695_Model"), 0, "B1");
					packager.SprintClass(xmlElement2, ClassLibrary1.Rr.Xr("904_DF"), 0, "B2");
					packager.SprintClass(xmlElement2, "CMIN", 0, "B2");
					packager.SprintClass(xmlElement2, ClassLibrary1.Rr.Xr("351_P"), 0, "B2");
					XmlElement xmlElement3 = packager.SprintClass(xmlElement2, "NFI", 0, "B2");
					packager.AddPiece(xmlElement3, "br", "Delta-1");
					XmlElement xmlElement4 = packager.SprintClass(xmlElement2, "IFI", 0, "B2");
					packager.AddPiece(xmlElement4, "br", "Delta-2");
					XmlElement xmlElement5 = packager.SprintClass(xmlElement2, "RFI", 0, "B2");
					packager.AddPiece(xmlElement5, "br", "rho-1");
					XmlElement xmlElement6 = packager.SprintClass(xmlElement2, "TLI", 0, "B2");
					packager.AddPiece(xmlElement6, "br", "rho2");
					i = 1;
				}
				XmlElement xmlElement7 = packager.StartRow(tableBodyNode, "");
				packager.SprintLeftClass(xmlElement7, model5.name, 0, "B3");
				packager.IPrint(xmlElement7, num4);
				// CMIN is the fit difference with DF the parameter difference; P is its upper-tail
				// chi-square probability, or blank for estimation types 2 and 3.
				double x = model5.FitValue - model4.FitValue;
				dout93(xmlElement7, x, packager);
				if (ShouldUseFitMeasures(ce) != 0)
				{
					dout93(xmlElement7, ChiSquareCdf(x, num4), packager);
				}
				else
				{
					dout93(xmlElement7, double.MinValue, packager);
				}
				dout93(xmlElement7, ComputeDeltaFromNull(model5, model4, null_model), packager);
				dout93(xmlElement7, ComputeRho2Ratio(model5, model4, null_model), packager);
				dout93(xmlElement7, ComputeNestedFitRatio(model5, model4, null_model), packager);
				dout93(xmlElement7, ComputeNestedFitRatioMinusOne(model5, model4, null_model), packager);
			}
		}
		free(ptr2);
		free(ptr);
	}

	internal static void RemoveUnfittedModels(CEngine ce)
	{
		model previous = null;
		// Unlinks models with nparams == -1, meaning never fitted. ce.last_model is moved back to
		// the last model kept when the removed model was the last one.
		for (model model = ce.first_model; model != null; model = model.next)
		{
			if (model.nparams == -1)
			{
				if (previous != null)
				{
					// previous stays on the last model kept, so a run of removed models is
					// unlinked in one stretch.
					previous.next = model.next;
				}
				else
				{
					ce.first_model = model.next;
				}
				if (model == ce.last_model)
				{
					ce.last_model = previous;
				}
			}
			else
			{
				previous = model;
			}
		}
	}

	internal static void SummarizeGroups(CEngine ce)
	{
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			// Records each group's longest printable variable name and its indac flag; parmlist
			// reads longest_vname_length afterwards.
			summa9(ref group_record.longest_vname_length, ref group_record.indac, ref group_record.VariableVector, group_record.nv);
		}
	}

	internal unsafe static CArchivedMatrix GetArchivedMatrix(group_record g, int MatrixNumber, CEngine ce)
	{
		try
		{
			// Any QError here, the missing group and the matrix whose row and column maps are both
			// null, is recorded through SetQErrorDescription and rethrown with its stack intact.
			if (g == null)
			{
				throw new QError(2, ClassLibrary1.Rr.Xr("718_There is no such group."), ce.XmlOutput);
			}
			CArchivedMatrix cArchivedMatrix = g.marcher.GetMatrix(MatrixNumber);
			if (cArchivedMatrix.m_RowMap == null && cArchivedMatrix.m_ColumnMap == null)
			{
				throw new QError(2, ClassLibrary1.Rr.Xr("719_This matrix is not available. Be sure to use the NeedEstimates method."), ce.XmlOutput);
			}
			return cArchivedMatrix;
		}
		catch (QError ex)
		{
			ce.SetQErrorDescription(ex.ShowReason);
			throw;
		}
	}

	internal unsafe static void PresentEstimationResults(int ind, double f, model m, double* theta_L, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		// Remark output is switched off for the whole presentation and switched back on at the
		// end. It always ends true, whatever it was before, and an exception leaves it false.
		gPhysicalPrint = false;
		// Indicator values of 21 and up skip the result and summary output; the information-matrix
		// output depends only on the estimation type and identification flag.
		if (ind < 21)
		{
			resou(f, m, 1, ce);
		}
		// Clearing the user-name mode makes parnam return stored parameter labels during the
		// summary.
		set_parnam_user(tf: false, ce);
		if (ind < 21)
		{
			summa(theta_L, m, true, ref ce.MostRecentModel_AdmissResult, ref ce.MostRecentModel_StabilityResult, passValue, ce);
		}
		int glo_kftype = ce.glo_kftype;
		if ((glo_kftype == 0 || 4 == glo_kftype || 1 == glo_kftype || IsAdfOrWls(ce) != 0) && ce.glo_ModelIsIdentified == 0)
		{
			infout(ce.glo_ntheta, theta_L, ce);
		}
		gPhysicalPrint = true;
	}

	internal unsafe static void FreeFitWorkspace(CEngine ce)
	{
		// Every field must hold a malloc pointer or null, since free skips null; the pointers keep
		// their values after release.
		free(ce.fw_bwork_L);
		free(ce.FwBbb);
		free(ce.FwScale);
		free(ce.FwZb);
		free(ce.FwZa);
		free(ce.FwWork3);
		free(ce.FwWork2);
		free(ce.FwWork1);
		free(ce.FwHessian);
		free(ce.FwGradient);
	}

	internal static List<CParameter> CopyParameterList(List<CParameter> oldParameterVector)
	{
		int num = 0;
		// Makes a new list holding the same elements in the same order; an empty input gives an
		// empty list.
		List<CParameter> list = new List<CParameter>();
		if (0 < oldParameterVector.Count)
		{
			do
			{
				list.Add(oldParameterVector[num]);
				num++;
			}
			while (num < oldParameterVector.Count);
		}
		return list;
	}

	internal static model unused_ModelPointer(int ModelIndex, CEngine ce)
	{
		// Index 0 is the first model; each step follows one link, and walking past the end returns
		// null.
		int num = 0;
		model model = ce.first_model;
		if (model != null)
		{
			while (num < ModelIndex)
			{
				num++;
				model = model.next;
				if (model == null)
				{
					break;
				}
			}
		}
		return model;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool BisectStep(int n, double* a, double* b, int k, double* bot, double* top)
	{
		// Halves the bracket [bot, top]: when naboveFunction at the midpoint is below k the top
		// comes down, otherwise the bottom goes up. The return is false when the midpoint equals
		// the bound it replaces, meaning double precision can split the bracket no further; the
		// loops in condi stop on that.
		double num = (*bot + *top) * 0.5;
		if (naboveFunction(a, b, n, num) < k)
		{
			bool changedTop = *top != num;
			*top = num;
			return changedTop;
		}
		bool changedBottom = *bot != num;
		*bot = num;
		return changedBottom;
	}

	internal unsafe static double condi(int n, double* a, double* b, double* bot1, double* top1, double* bot2, double* top2, int nsig)
	{
		// The relative tolerance is 10 to the power -nsig: nsig 3 gives 0.001.
		double num = 1.0;
		for (int i = 0; i < nsig; i++)
		{
			num *= 0.1;
		}
		while (true)
		{
			// A top of zero or below gives 0. Otherwise bracket 1 is bisected with k = n until its
			// bottom is positive, giving up with 0 when the bracket is narrower than 1E-30.
			double num5 = *top1;
			if (num5 <= 0.0)
			{
				return 0.0;
			}
			double num6 = *bot1;
			if (!(num6 <= 0.0))
			{
				break;
			}
			if (num5 - num6 < 1E-30)
			{
				return 0.0;
			}
			if (!BisectStep(n, a, b, n, bot1, top1))
			{
				break;
			}
		}
		// Raises bracket 2 until its bottom reaches bracket 1's bottom, then lowers bracket 1's
		// top to bracket 2's top, then bisects both while they still overlap.
		while (*bot2 < *bot1 && BisectStep(n, a, b, 1, bot2, top2))
		{
		}
		while (*top1 > *top2 && BisectStep(n, a, b, n, bot1, top1))
		{
		}
		while (*top1 > *bot2)
		{
			bool num7 = BisectStep(n, a, b, n, bot1, top1);
			bool flag = BisectStep(n, a, b, 1, bot2, top2);
			if (!num7 && !flag)
			{
				break;
			}
		}
		double num8 = *bot2;
		double num9 = *top1;
		double num10 = num8 / num9;
		double num11 = *top2;
		double num12 = *bot1;
		// Refines until the ratio top2 / bot1 is within the tolerance of bot2 / top1, always
		// bisecting the bracket that is wider relative to its midpoint.
		while (!((num11 / num12 - num10) / num10 < num))
		{
			if ((num9 - num12) / (num9 + num12) > (num11 - num8) / (num8 + num11))
			{
				BisectStep(n, a, b, n, bot1, top1);
			}
			else
			{
				BisectStep(n, a, b, 1, bot2, top2);
			}
			num8 = *bot2;
			num9 = *top1;
			num10 = num8 / num9;
			num11 = *top2;
			num12 = *bot1;
		}
		// Returns the ratio of the two bracket midpoints.
		return (*bot2 + *top2) / (*bot1 + *top1);
	}

	internal unsafe static void RunNewtonStep(int n, double* x_L, double* y_L, double* g_L, double* h_L, double* d_L, double* e_L, double* f, int* ind, int* iter, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		// Allocates the Newton work buffers on the engine, iterates, and frees them again; the
		// FwZa, FwZb and FwScale buffers are only valid between these calls.
		AllocateNewtonWorkspace(ce);
		NewtonIteration(ce.FwZa, ce.FwZb, ce.FwScale, n, x_L, y_L, g_L, h_L, d_L, e_L, f, ind, iter, passValue, ce);
		FreeNewtonWorkspace(ce);
	}

	internal unsafe static void newt_zenrara(int n, double* x_L, double* y_L, double* g_L, double* h_L, double* d_L, double* e_L, double* f, int* ind, int* iter, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		int glo_kftype = ce.glo_kftype;
		if (glo_kftype != 0)
		{
			int[] got = ce.GotFlags;
			int num = got[48];
			// For estimation types other than 0, when flag 48 is unset or its value is above 1, a
			// first pass runs as type 0 with flag 48 set to 100 and flag 56 cleared. The saved
			// settings are then restored and a second pass runs on the same x_L, f, ind and iter
			// buffers.
			if (num == 0 || ce.igot[48] > 1)
			{
				int[] igot = ce.igot;
				int num3 = igot[48];
				int num4 = got[56];
				int num5 = igot[56];
				ce.glo_kftype = 0;
				got[48] = 1;
				ce.igot[48] = 100;
				ce.GotFlags[56] = 0;
				ce.igot[56] = 0;
				RunNewtonStep(n, x_L, y_L, g_L, h_L, d_L, e_L, f, ind, iter, passValue, ce);
				ce.glo_kftype = glo_kftype;
				ce.GotFlags[48] = num;
				ce.igot[48] = num3;
				ce.GotFlags[56] = num4;
				ce.igot[56] = num5;
				RunNewtonStep(n, x_L, y_L, g_L, h_L, d_L, e_L, f, ind, iter, passValue, ce);
				return;
			}
		}
		RunNewtonStep(n, x_L, y_L, g_L, h_L, d_L, e_L, f, ind, iter, passValue, ce);
	}

	internal static double gfactfun(group_record G, CEngine ce)
	{
		if (ce.GotFlags[58] != 0)
		{
			// Group share of the sample size. With flag 58 each group loses one case: groups of
			// 101 and 201 (nstot 302) give 100 / 300 for the first. Otherwise nsize / nstot.
			return (double)(G.nsize - 1) / (double)(ce.glo_nstot - ce.glo_ngroup);
		}
		return (double)G.nsize / (double)ce.glo_nstot;
	}

	internal unsafe static model null_models(CEngine ce)
	{
		double* ptr = null;
		double* ptr2 = null;
		// Returns null when flag 60 is set; otherwise the independence model fitted for the
		// current estimation type.
		if (ce.GotFlags[60] != 0)
		{
			return null;
		}
		int num = 0;
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			// The two work buffers are sized for the largest group: n doubles and an n(n+1)/2
			// triangle.
			int num2 = group_record.nobsvm;
			num = ((num <= num2) ? num2 : num);
		}
		ptr = (double*)malloc((ulong)num * 8uL);
		ptr2 = (double*)malloc((ulong)((num + 1) * num / 2) * 8uL);
		model result = null;
		switch (ce.glo_kftype)
		{
		case 0:
			result = FitMlBaselineModel(0, ClassLibrary1.Rr.Xr("727_Independence model"), ptr, ptr2, ce);
			break;
		// Type 1 fits no baseline and returns null. Types 2 to 4 also fit a zero model, which is
		// added to the model list but not returned.
		case 1:
			break;
		case 2:
			result = FitBaselineModel(ClassLibrary1.Rr.Xr("727_Independence model"), &IndependenceSpecUls, ptr, ptr2, ce);
			FitBaselineModel(ClassLibrary1.Rr.Xr("728_Zero model"), &ZeroModelSpec, ptr, ptr2, ce);
			break;
		case 3:
			result = FitBaselineModel(ClassLibrary1.Rr.Xr("727_Independence model"), &IndependenceSpecSls, ptr, ptr2, ce);
			FitBaselineModel(ClassLibrary1.Rr.Xr("728_Zero model"), &ZeroModelSpec, ptr, ptr2, ce);
			break;
		case 4:
			result = FitBaselineModel(ClassLibrary1.Rr.Xr("727_Independence model"), &IndependenceSpecMlGls, ptr, ptr2, ce);
			FitBaselineModel(ClassLibrary1.Rr.Xr("728_Zero model"), &ZeroModelSpec, ptr, ptr2, ce);
			break;
		case 5:
		case 6:
			result = FitBaselineModel(ClassLibrary1.Rr.Xr("727_Independence model"), &IndependenceSpecAdfWls, ptr, ptr2, ce);
			break;
		}
		free(ptr2);
		free(ptr);
		return result;
	}

	internal unsafe static model saturate(string stringModelName, CEngine ce)
	{
		if (ce.GotFlags[60] != 0)
		{
			return null;
		}
		// The saturated model fits each group perfectly, so each group's fit measures use scov as
		// both the sample and the implied matrix.
		model model = model_create(stringModelName, ce);
		FitMakeAllPreCallsToAddin(model.AddinFitMeasures);
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			// Setting the current group lets fit_measures and the group accessors see the group
			// being measured.
			SetExportCurrentGroup(group_record, ce);
			double* scov = group_record.scov;
			fit_measures(model, group_record.weight, scov, scov, group_record.nobsvm, gfactfun(group_record, ce), ce);
		}
		FitMakeAllPostCallsToAddin(model.AddinFitMeasures);
		// Fit value 0 and 0 degrees of freedom, with as many parameters as distinct moments;
		// probability -1 marks it as having no test.
		model.FitValue = 0.0;
		model.nparams = ce.DegreesOfFreedomModel;
		model.ndf = 0;
		model.probability = -1.0;
		return model;
	}

	internal static int varconst(ZenraraVariable v)
	{
		// Names starting with '%' count as constants; the name must have at least one character.
		if (v.sname()[0] != '%')
		{
			return 0;
		}
		return 1;
	}

	internal unsafe static void parmlist(CEngine ce)
	{
		CXMLPackager3 packager = ce.XmlOutput.packager;
		XmlOutputter xo = ce.XmlOutput;
		XmlElement tableBodyNode = null;
		XmlElement tableFootNode = null;
		tableBodyNode = packager.StartTable(xo.Xml_GetRootNode(), ref tableBodyNode, ref tableFootNode, 7, ClassLibrary1.Rr.Xr("19_Parameter list"), "same");
		XmlElement xmlElement = packager.StartRow(tableBodyNode, "");
		packager.Sprint(xmlElement, "Index");
		XmlElement xmlElement2 = packager.SprintLeft(xmlElement, "Parameter");
		xo.Xml_SetAttribute(xmlElement2, "colspan", "3");
		packager.SprintLeft(xmlElement, "Type");
		packager.SprintLeft(xmlElement, "Label");
		packager.SprintLeft(xmlElement, "Group");
		int num = 0;
		// The width is the longest name over all groups, so summa9 must have run for every group
		// first.
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			int longest_vname_length = group_record.longest_vname_length;
			num = ((num <= longest_vname_length) ? longest_vname_length : num);
		}
		// Parameter number is the outer loop, so each parameter's rows from all groups appear
		// together, and WriteParameterRows is called glo_ntheta times the number of groups.
		int num3 = 1;
		if (1 <= ce.glo_ntheta)
		{
			do
			{
				for (group_record group_record2 = ce.first_group; group_record2 != null; group_record2 = group_record2.next)
				{
					WriteParameterRows(tableBodyNode, group_record2.name, num3, group_record2.npath, group_record2.ipathl, group_record2.ipathr, group_record2.ithp, group_record2.ncov, group_record2.icovl, group_record2.icovr, group_record2.ithc, group_record2.VariableVector, num, ce);
				}
				num3++;
			}
			while (num3 <= ce.glo_ntheta);
		}
	}

	internal unsafe static char* wcsstr(char* _String, char* _SubStr)
	{
		return NativeWcsstr(_String, _SubStr);
	}

	internal static int SaveArgumentState(int DollarCommandIndex, CEngine ce)
	{
		// Saves the set flag and values of one command index and then marks it set with zero
		// values. Only one save slot exists, so calls must not nest before RestoreArgumentState.
		// It always returns 0.
		ce.Arguments0_KeepDollarCommandIndex = DollarCommandIndex;
		ce.Arguments0_KeepGot = ce.GotFlags[DollarCommandIndex];
		ce.Arguments0_KeepIgot = ce.igot[DollarCommandIndex];
		ce.Arguments0_KeepFgot = ce.fgot[DollarCommandIndex];
		ce.GotFlags[DollarCommandIndex] = 1;
		ce.igot[DollarCommandIndex] = 0;
		ce.fgot[DollarCommandIndex] = 0.0;
		return 0;
	}

	internal static void RestoreArgumentState(CEngine ce)
	{
		// Writes back all three saved values at the saved index; it must follow SaveArgumentState.
		ref int reference = ref ce.GotFlags[ce.Arguments0_KeepDollarCommandIndex];
		reference = ce.Arguments0_KeepGot;
		ref int reference2 = ref ce.igot[ce.Arguments0_KeepDollarCommandIndex];
		reference2 = ce.Arguments0_KeepIgot;
		ref double reference3 = ref ce.fgot[ce.Arguments0_KeepDollarCommandIndex];
		reference3 = ce.Arguments0_KeepFgot;
	}

	internal static void ValidateBootstrapOptions(CEngine ce)
	{
		int[] got = ce.GotFlags;
		if (got[49] != 0)
		{
			int[] igot = ce.igot;
			// Flag 49 with a value other than 1 turns off flags 82 and 83 and records a global
			// note.
			if (igot[49] != 1 && (got[82] != 0 || got[83] != 0))
			{
				got[82] = 0;
				got[83] = 0;
				ce.XmlOutput.GlobalNote(ClassLibrary1.Rr.Xr("11391_Bootstrap confidence intervals are not reported because you specified a bootfactor value greater than 1."));
			}
		}
		// Under estimation type 6, flag 42 is cleared with a note.
		if (ce.glo_kftype != 6)
		{
			return;
		}
		got = ce.GotFlags;
		if (got[42] != 0)
		{
			got[42] = 0;
			ce.XmlOutput.GlobalNote(ClassLibrary1.Rr.Xr("744_You requested bootstrap sampling, but Zenrara does not allow bootstrapping together with WLS estimation."));
		}
	}

	internal static int ArgumentInteger(int DollarCommandIndex, int x, CEngine ce)
	{
		int num = SaveArgumentState(DollarCommandIndex, ce);
		// Save always returns 0, so x is always stored, as both int and double.
		if (num == 0)
		{
			ce.igot[DollarCommandIndex] = x;
			ce.fgot[DollarCommandIndex] = x;
		}
		return num;
	}

	internal static int ReadPositiveInteger(int DollarCommandIndex, int x, CEngine ce)
	{
		int num = ArgumentInteger(DollarCommandIndex, x, ce);
		// ArgumentInteger returns 0, so the flag is 1 when x is zero or negative and 0 otherwise:
		// x 5 gives 0, x 0 gives 1. The flag goes to RejectArgument and is returned.
		if (num < 1)
		{
			num = ((x <= 0) ? 1 : num);
		}
		RejectArgument(DollarCommandIndex, num, ClassLibrary1.Rr.Xr("746_Argument must be positive."), ce);
		return num;
	}

	internal static int ReadNonNegativeInteger(int DollarCommandIndex, int x, CEngine ce)
	{
		int num = ArgumentInteger(DollarCommandIndex, x, ce);
		if (num < 1)
		{
			// The flag is 1 only when x is negative, so 0 is accepted.
			num = ((x < 0) ? 1 : num);
		}
		RejectArgument(DollarCommandIndex, num, ClassLibrary1.Rr.Xr("747_Argument must be non-negative."), ce);
		return num;
	}

	internal static int ArgumentDouble(int DollarCommandIndex, double x, CEngine ce)
	{
		int num = SaveArgumentState(DollarCommandIndex, ce);
		if (num == 0)
		{
			// The int copy truncates toward zero: 2.9 is stored as 2 and -2.9 as -2, while fgot
			// keeps the full value.
			ce.igot[DollarCommandIndex] = (int)x;
			ce.fgot[DollarCommandIndex] = x;
		}
		return num;
	}

	internal static int ArgumentString(int DollarCommandIndex, CEngine ce)
	{
		return SaveArgumentState(DollarCommandIndex, ce);
	}

	internal static void AddGroup(CEngine ce)
	{
		// The new group is appended and numbered from 0, the per-group parse counters are reset, a
		// default name with the 1-based number is set, and an XML group node with that name is
		// created before initgr runs.
		ce.glo_ngroup++;
		if (ce.first_group == null)
		{
			group_record group_record = new group_record();
			ce.first_group = group_record;
			ce.parse1_this_group = group_record;
		}
		else
		{
			ce.parse1_this_group.next = new group_record();
			ce.parse1_this_group = ce.parse1_this_group.next;
		}
		ce.parse1_this_group.next = null;
		ce.parse1_this_group.index = ce.glo_ngroup - 1;
		ce.parse1_nv = 0;
		ce.parse1_npath = 0;
		ce.parse1_ncov = 0;
		ce.parse1_nsamp = 0;
		ce.parse1_nobs = 0;
		ce.parse1_n_observedvariables = 0;
		ce.parse1_n_unobservedvariables = 0;
		ce.glo_gotac = 0;
		ce.parse1_this_group.name = ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("123_Group Number %1"), ce.glo_ngroup);
		string text = ce.parse1_this_group.name;
		ce.XmlOutput.Xml_NewGroupNode(text, text);
		initgr(ce);
	}

	internal static group_record FindGroupByName(string sGroupName, CEngine ce)
	{
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			// The group being parsed is skipped, so a name is checked only against earlier groups.
			if (group_record != ce.parse1_this_group && string.Equals(group_record.name, sGroupName, StringComparison.OrdinalIgnoreCase))
			{
				return group_record;
			}
		}
		return null;
	}

	internal static double LinearInterpolate(double x1, double n1, double x2, double n2, double ntarg)
	{
		// Straight-line value at ntarg: (0, 10) to (1, 20) at 15 gives 0.5. Equal n1 and n2 divide
		// by zero.
		return (ntarg - n1) / (n2 - n1) * (x2 - x1) + x1;
	}

	internal unsafe static void ComputeConfidenceBounds(double pbelow, double confidence, double* pleft, double* pright, XmlOutputter xo)
	{
		// Bias-corrected tails: z0 is the normal deviate of pbelow and za that of half the
		// non-confidence. Left tail Φ(2 z0 - za), right tail 1 - Φ(2 z0 + za). Example: confidence
		// 90 and pbelow 0.5 give z0 0 and both tails 0.05, the same as ComputeTailProbabilities.
		double num = normdev1(pbelow, xo);
		double num2 = 0.0 - normdev1((100.0 - confidence) * 0.005, xo);
		double num3 = num * 2.0;
		*pleft = darea(num3 - num2);
		*pright = 1.0 - darea(num3 + num2);
	}

	internal unsafe static void ComputeTailProbabilities(double confidence, double* pleft, double* pright)
	{
		// Half the non-confidence on each side plus 1E-12: confidence 95 gives 0.025 plus that
		// amount.
		double num = (100.0 - confidence) * 0.005 + 1E-12;
		*pleft = num;
		*pright = num;
	}

	internal static double ComputeProportionBelow(int n, int nties0, int nbelow0, int nabovepja0, int ntiespja0, double pja0, int nbelowpjb0, double pjb0)
	{
		double num;
		// With ties at zero, or no bootstrap values below zero on the first path, the proportion
		// is a count over n.
		if (nties0 > 0)
		{
			num = (double)nbelow0 / (double)n;
		}
		else if (nbelow0 == 0)
		{
			int num2 = n - nabovepja0;
			int num3 = num2 + ntiespja0;
			num = (double)num3 / (double)n;
		}
		else if (nbelowpjb0 == 0)
		{
			num = (double)nbelow0 / (double)n;
		}
		else
		{
			// Otherwise the count below zero is found by linear interpolation between the count at
			// pja0 and the count at pjb0. Example: 4 at -0.2 and 6 at 0.3 give 4.8, then divided
			// by n.
			int num2 = n - nabovepja0 + ntiespja0;
			double num4 = LinearInterpolate(num2, pja0, nbelowpjb0, pjb0, 0.0);
			num = num4 / (double)n;
		}
		return num;
	}

	internal static double ComputeTwoTailedSignificance(int nbelow0, int nabove0, double pja0, double pjb0, int nabovepja0, int nbelowpjb0, int ntiespja0, int ntiespjb0, int nties0, int n)
	{
		// The second call swaps the below and above roles. The smaller proportion is doubled and
		// capped at 1, so 0.03 below and 0.97 above give 0.06. A result of exactly 1 becomes
		// 1.7E+307, which WriteRowValue prints as "...".
		double num = ComputeProportionBelow(n, nties0, nbelow0, nabovepja0, ntiespja0, pja0, nbelowpjb0, pjb0);
		double num2 = ComputeProportionBelow(n, nties0, nabove0, nbelowpjb0, ntiespjb0, pjb0, nabovepja0, pja0);
		double num3 = ((!(num < num2)) ? num2 : num);
		double num4 = num3 * 2.0;
		double num5 = ((!(num4 < 1.0)) ? 1.0 : num4);
		num4 = num5;
		if (num5 == 1.0)
		{
			num4 = 1.7E+307;
		}
		return num4;
	}

	internal static double ComputePercentileBound(int nbelow, int nbelow0, int nabove0, double pja0, double pjb0, int nabovepja0, int nbelowpjb0, int ntiespja0, int ntiespjb0, int nties0, int n, XmlOutputter xo)
	{
		// nbelow / n must lie strictly between 0 and 1, or normdev1 raises its error.
		double num = normdev1((double)nbelow / (double)n, xo);
		double num2 = ComputeProportionBelow(n, nties0, nbelow0, nabovepja0, ntiespja0, pja0, nbelowpjb0, pjb0);
		double num3 = ComputeProportionBelow(n, nties0, nabove0, nbelowpjb0, ntiespjb0, pjb0, nabovepja0, pja0);
		// Proportions strictly between 0 and 1 are moved through the bias correction 1 - Φ(±2z -
		// Φ⁻¹(p)); proportions of 0 or 1 stay as they are. Doubling, capping and the 1.7E+307 case
		// then follow ComputeTwoTailedSignificance.
		if (0.0 < num2 && num2 < 1.0)
		{
			double num4 = normdev1(num2, xo);
			num2 = 1.0 - darea(num * 2.0 - num4);
		}
		if (0.0 < num3 && num3 < 1.0)
		{
			double num4 = normdev1(num3, xo);
			num3 = 1.0 - darea(num * -2.0 - num4);
		}
		double num5 = ((!(num2 < num3)) ? num3 : num2);
		double num6 = num5 * 2.0;
		double num7 = ((!(num6 < 1.0)) ? 1.0 : num6);
		num6 = num7;
		if (num7 == 1.0)
		{
			num6 = 1.7E+307;
		}
		return num6;
	}

	internal unsafe static void PermuteGroupMatrices(int weightSizeCode, group_record g, int* maptemp, int nobsvm, CEngine ce)
	{
		// The weight matrix is permuted as a plain triangle for code 1, as a moment weight for
		// code 2, and not at all for code 0, following weight_matrix_size.
		permute0(g.scov, g.scov_p, maptemp, nobsvm);
		if (weightSizeCode == 1)
		{
			permute0(g.weight, g.weight_p, maptemp, nobsvm);
		}
		else if (weightSizeCode == 2)
		{
			PermuteMomentWeights(g.weight, g.weight_p, maptemp, nobsvm, ce.XmlOutput);
		}
	}

	internal unsafe static int RunCovanQuietly(double* theta_L, double* f, int* iterations, CEngine.F_PassValueDelegate passValue, CEngine ce)
	{
		// Remarks and flag 15 are switched off for the covan call and restored after it returns.
		bool gShowRemarks = ce.gShowRemarks;
		ce.gShowRemarks = false;
		int[] got = ce.GotFlags;
		int num = got[15];
		got[15] = 0;
		int result = covan(theta_L, f, 0, iterations, passValue, ce);
		ce.gShowRemarks = gShowRemarks;
		ce.GotFlags[15] = num;
		return result;
	}

	internal static void WriteIterationInfo(XmlElement ParentNode, int ind, double f, int admiss_result, int stability_result, int iterations, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 packager = xo.packager;
		// Writes only when flag 138 is set; the F value and the admissibility and stability words
		// follow only when ind is 0.
		if (ce.GotFlags[138] != 0)
		{
			XmlElement xmlElement = packager.AddLine(ParentNode, ClassLibrary1.Rr.XrMacro2("58_iterations=%1 ind=%2", iterations, ind));
			xo.Xml_SpaceHorizontal(xmlElement);
			if (ind == 0)
			{
				packager.FPrintMacro1(xmlElement, " F=%1 ", fdisp(f, ce));
				if (admiss_result != 0)
				{
					packager.AddPiece(xmlElement, "", ClassLibrary1.Rr.Xr("74_Admissible"));
				}
				else
				{
					packager.AddPiece(xmlElement, "", ClassLibrary1.Rr.Xr("75_Inadmissible"));
				}
				packager.AddPiece(xmlElement, "", " ");
				if (stability_result != 0)
				{
					packager.AddPiece(xmlElement, "", ClassLibrary1.Rr.Xr("76_Stable"));
				}
				else
				{
					packager.AddPiece(xmlElement, "", ClassLibrary1.Rr.Xr("77_Unstable"));
				}
			}
		}
	}

	internal static string ChangeExtensionIfNeeded(string pathName, string extension, XmlOutputter xo)
	{
		// An existing extension is kept. Otherwise ChangeExtension adds one, supplying the dot:
		// ("data", "txt") gives "data.txt".
		if (Path.HasExtension(pathName))
		{
			return string.Copy(pathName);
		}
		return Path.ChangeExtension(pathName, extension);
	}

	internal static string aprefix(string fileName, string extension, XmlOutputter xo)
	{
		// The prefix helpers differ only in the base folder they take from xo.
		return PrefixPath(fileName, xo.zenraraPath, extension, xo);
	}

	internal static string dprefix(string fileName, string extension, XmlOutputter xo)
	{
		return PrefixPath(fileName, xo.dataPath, extension, xo);
	}

	internal static string tprefix(string fileName, string extension, XmlOutputter xo)
	{
		return PrefixPath(fileName, xo.tempPath, extension, xo);
	}

	internal unsafe static string tprefix(char* fileName, char* extension, XmlOutputter xo)
	{
		return tprefix(new string(fileName), new string(extension), xo);
	}

	internal static string environprefix(string fileName, string extension, XmlOutputter xo)
	{
		return PrefixPath(fileName, xo.environPath, extension, xo);
	}

	internal static string EnsureTrailingBackslash(string path)
	{
		// An empty path stays empty rather than becoming a lone backslash.
		if (path.Length > 0 && !path.EndsWith("\\"))
		{
			return path + "\\";
		}
		return string.Copy(path);
	}

	internal unsafe static ulong ReadHugeBufferSize(CHugeBuffer* buffer)
	{
		// The size is the first eight bytes of the buffer record.
		return *(ulong*)buffer;
	}

	internal static void WriteParameterSummaryRow(XmlElement TableBodyNode, string aString, int column, CEngine ce)
	{
		CXMLPackager3 packager = ce.XmlOutput.packager;
		XmlElement xmlElement = packager.StartRow(TableBodyNode, "");
		int num = 0;
		int num2 = 0;
		// Sums the five rows (weights, covariances, variances, means, intercepts) of the selected
		// column for the Total cell; the row order matches the column headers.
		do
		{
			num += ce.isumf[num2, column];
			num2++;
		}
		while (num2 < 5);
		packager.SprintClassRowHeader(xmlElement, aString, 0, "B3");
		packager.IPrint(xmlElement, ce.isumf[0, column]);
		packager.IPrint(xmlElement, ce.isumf[1, column]);
		packager.IPrint(xmlElement, ce.isumf[2, column]);
		packager.IPrint(xmlElement, ce.isumf[3, column]);
		packager.IPrint(xmlElement, ce.isumf[4, column]);
		packager.IPrint(xmlElement, num);
	}

	internal static void NormalizeCountMatrix(int[,] isumf, int numberOfExogenousVariables, int numberOfEndogenousVariables)
	{
		// Adds to the fixed means count (row 3, column 0) the exogenous variables whose means are
		// not already counted, and to the fixed intercepts (row 4, column 0) the endogenous ones
		// not yet counted. Example: 4 exogenous with row 3 at (1, 1, 0) gives 1 + (4 - 2) = 3.
		int num = isumf[3, 2] + isumf[3, 1];
		int num2 = isumf[3, 0] + num;
		int num3 = numberOfEndogenousVariables - isumf[4, 2] - isumf[4, 1] - isumf[4, 0];
		isumf[3, 0] = isumf[3, 0] + (numberOfExogenousVariables - num2);
		isumf[4, 0] = isumf[4, 0] + num3;
	}

	internal static void WriteParameterSummaryTable(CEngine ce, int numberOfExogenousVariables, int numberOfEndogenousVariables, int needmo)
	{
		XmlOutputter xo = ce.XmlOutput;
		CXMLPackager3 packager = xo.packager;
		XmlElement xmlElement = null;
		XmlElement xmlElement2 = null;
		XmlElement xmlElement3 = null;
		XmlElement tablenode = packager.StartTableH(xo.Xml_CurrentGroupNode(), ref xmlElement, ref xmlElement2, ref xmlElement3, 7, ClassLibrary1.Rr.Xr("753_Parameter Summary"), "same", 753);
		xo.Xml_SetAttribute(xmlElement, "ntype", "parametersummary");
		XmlElement xmlElement4 = packager.StartRow(xmlElement3, "");
		packager.SprintClass(xmlElement4, "", 0, "B1");
		packager.SprintClassColumnHeader(xmlElement4, ClassLibrary1.Rr.Xr("868_Weights"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement4, ClassLibrary1.Rr.Xr("869_Covariances"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement4, ClassLibrary1.Rr.Xr("870_Variances"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement4, ClassLibrary1.Rr.Xr("871_Means"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement4, ClassLibrary1.Rr.Xr("872_Intercepts"), 0, "B2");
		packager.SprintClassColumnHeader(xmlElement4, ClassLibrary1.Rr.Xr("873_Total"), 0, "B2");
		if (needmo != 0)
		{
			NormalizeCountMatrix(ce.isumf, numberOfExogenousVariables, numberOfEndogenousVariables);
		}
		// Column 0 is Fixed, 2 Labeled and 1 Unlabeled.
		WriteParameterSummaryRow(tablenode, ClassLibrary1.Rr.Xr("874_Fixed"), 0, ce);
		WriteParameterSummaryRow(tablenode, ClassLibrary1.Rr.Xr("875_Labeled"), 2, ce);
		WriteParameterSummaryRow(tablenode, ClassLibrary1.Rr.Xr("876_Unlabeled"), 1, ce);
		// Column 2 is then overwritten with the sum of all three columns for the Total row, so
		// isumf no longer holds the labeled counts after this call.
		for (int i = 0; i < 5; i++)
		{
			int num3 = ce.isumf[i, 2];
			int num2 = ce.isumf[i, 1] + num3;
			ce.isumf[i, 2] = ce.isumf[i, 0] + num2;
		}
		WriteParameterSummaryRow(tablenode, ClassLibrary1.Rr.Xr("877_Total"), 2, ce);
	}

	internal unsafe static void WriteLocalizedRow(XmlElement TBodyNode, char* @string, int k, CXMLPackager3 packager)
	{
		XmlElement xmlElement = packager.StartRow(TBodyNode, "");
		packager.SprintLeftRowHeader(xmlElement, ClassLibrary1.Rr.Xr(uu.StringConvert(@string)));
		packager.IPrint(xmlElement, k);
	}

	internal static int HasDuplicateVariable(ref List<ZenraraVariable> array, int k)
	{
		for (int num = 0; num < k; num++)
		{
			// Compares name k only with the names before it, using ordinal case-sensitive ==,
			// unlike the case-insensitive searches elsewhere.
			if (array[num].sname() == array[k].sname())
			{
				return 1;
			}
		}
		return 0;
	}

	internal static double SaturatedFit(CEngine ce)
	{
		return ce.PresetDefaultModelFits_SaturatedFit;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool SaturatedOK(CEngine ce)
	{
		return ce.PresetDefaultModelFits_SaturatedOK;
	}

	internal static int SaturatedNparams(CEngine ce)
	{
		int num = 0;
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			int num2 = group_record.nobsvm;
			// Distinct moments less one per group: (n + 2)(n - 1) / 2 equals n(n + 1) / 2 - 1, so
			// nobsvm 4 gives 9.
			num += (num2 + 2) * (num2 - 1) / 2;
		}
		return num;
	}

	internal static double IndependenceFit(CEngine ce)
	{
		return ce.PresetDefaultModelFits_IndependenceFit;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IndependenceOK(CEngine ce)
	{
		return ce.PresetDefaultModelFits_IndependenceOK;
	}

	internal static int IndependenceNparams(CEngine ce)
	{
		int num = 0;
		for (group_record group_record = ce.first_group; group_record != null; group_record = group_record.next)
		{
			// One less than nobsvm per group, summed.
			num += group_record.nobsvm - 1;
		}
		return num;
	}

	internal static void SetColHelpAttribute(XmlElement e, int ColHelp, XmlOutputter xo)
	{
		xo.Xml_SetAttribute(e, "colhelp", itostring(ColHelp));
	}

	internal static void pictur(XmlElement RowNode, int imax, ZenraraVariable vn1, ZenraraVariable vn2, int itype, int longn, XmlOutputter xo)
	{
		CXMLPackager3 packager = xo.packager;
		// Type 3 writes the variable as a row header and two empty cells. Other types write name,
		// "<---" for type 1 or "<-->" otherwise, and the second name; so each row has three cells,
		// matching the three-column Parameter header.
		if (itype == 3)
		{
			packager.SprintVariableNameLeftClassRowHeader(RowNode, vn1.sname(), 0, "nopad");
			packager.Sprint(RowNode, "");
			packager.SprintClass(RowNode, "", 0, "B3");
			return;
		}
		packager.SprintVariableNameLeftClass(RowNode, vn1.sname(), 0, "nopad");
		XmlElement xmlElement;
		if (itype == 1)
		{
			xmlElement = packager.SprintLeftClass(RowNode, "<---", 0, "nopad");
		}
		else
		{
			xmlElement = packager.SprintLeftClass(RowNode, "<-->", 0, "nopad");
		}
		xo.Xml_SetAttribute(xmlElement, "nowrap", "");
		packager.SprintVariableNameLeftClass(RowNode, vn2.sname(), 0, "B3");
	}

	internal static double TwoTailedP(double X)
	{
		// Both tails under the normal curve: 2 Φ(-|X|), so X = 1.96 gives about 0.05.
		double num = ((!(X < 0.0)) ? (0.0 - X) : X);
		return darea(num) * 2.0;
	}

	internal static int IsModelIdentifiedOrForced(CEngine ce)
	{
		// True when the model is not marked identified, or flag 30 is set, and the estimation type
		// is one that IsWeightedOrMlEstimation accepts.
		if (ce.glo_ModelIsIdentified == 0 || ce.GotFlags[30] != 0)
		{
			int glo_kftype = ce.glo_kftype;
			if (glo_kftype == 0 || 4 == glo_kftype || 1 == glo_kftype || IsAdfOrWls(ce) != 0)
			{
				return 1;
			}
		}
		return 0;
	}

	internal static void WriteEstimationMethodHeader(XmlElement SectionNode, CEngine ce)
	{
		CXMLPackager3 packager = ce.XmlOutput.packager;
		// Type 0 gets a second-level heading; types 1 to 6 get a plain line, and any other type
		// writes nothing.
		if (ce.glo_kftype == 2)
		{
			packager.AddLine(SectionNode, ClassLibrary1.Rr.Xr("803_Unweighted Least Squares Estimates"), 803);
		}
		if (ce.glo_kftype == 3)
		{
			packager.AddLine(SectionNode, ClassLibrary1.Rr.Xr("804_Scale-free Least Squares Estimates"), 804);
		}
		if (ce.glo_kftype == 4)
		{
			packager.AddLine(SectionNode, ClassLibrary1.Rr.Xr("805_Generalized Least Squares Estimates"), 805);
		}
		if (ce.glo_kftype == 0)
		{
			packager.AddHead2(SectionNode, ClassLibrary1.Rr.Xr("806_Maximum Likelihood Estimates"), 806);
		}
		if (ce.glo_kftype == 1)
		{
			packager.AddLine(SectionNode, ClassLibrary1.Rr.Xr("807_Iteratively Reweighted Least Squares Estimates"), 807);
		}
		if (ce.glo_kftype == 5)
		{
			packager.AddLine(SectionNode, ClassLibrary1.Rr.Xr("808_Asymptotically Distribution-free Estimates"), 808);
		}
		if (ce.glo_kftype == 6)
		{
			packager.AddLine(SectionNode, ClassLibrary1.Rr.Xr("809_Weighted Least Squares Estimates"), 809);
		}
	}

	internal static void set_parnam_user([MarshalAs(UnmanagedType.U1)] bool tf, CEngine ce)
	{
		ce.resou_parnam_user = tf;
	}

	internal static string parnam(int k, CEngine ce)
	{
		// Stored labels are used unless user-name mode is on. Otherwise numbers above glo_ntheta,
		// or none of flags 35 to 37 set, give "". The rest get "par_" or "usr-" plus the number,
		// for example "usr-7".
		if (!ce.resou_parnam_user && k <= ce.ParameterVector.Count)
		{
			return ce.ParameterVector[k - 1].label();
		}
		if (k > ce.glo_ntheta)
		{
			return "";
		}
		int[] got = ce.GotFlags;
		if (got[35] == 0 && got[36] == 0 && got[37] == 0)
		{
			return "";
		}
		string text = ((!ce.resou_parnam_user) ? "par_" : "usr-");
		return text + itostring(k);
	}

	internal static string parnamString(int k, CEngine ce)
	{
		return parnam(k, ce);
	}

	internal static double fdisp(double f, CEngine ce)
	{
		double num;
		double num2;
		// Turns a fit function value into a chi-square-like statistic, 2 f times the effective
		// sample size. For type 0, detsuc_detsuf is taken off, scaled by that size over nstot
		// unless flag 58 is set. Example without the determinant term: f 0.1 with size 200 gives
		// 40.
		if (ce.glo_kftype == 0)
		{
			int[] got = ce.GotFlags;
			double num3;
			if (got[58] != 0)
			{
				num3 = ce.detsuc_detsuf;
				num = ce.glo_nstot - ce.glo_ngroup;
			}
			else
			{
				int num4 = ce.glo_nstot;
				num = num4 - ce.igot[61];
				num3 = ce.detsuc_detsuf * num / (double)num4;
			}
			num2 = (f + f) * num - num3;
		}
		else
		{
			int[] got = ce.GotFlags;
			num = ((got[58] == 0) ? (ce.glo_nstot - ce.igot[61]) : (ce.glo_nstot - ce.glo_ngroup));
			num2 = (f + f) * num;
		}
		int[] got2 = ce.GotFlags;
		// With flag 60 set and the preset saturated fit usable, the saturated fit is subtracted as
		// well.
		if (got2[60] != 0 && SaturatedOK(ce))
		{
			num2 -= SaturatedFit(ce);
		}
		return num2;
	}

	internal static double second()
	{
		return (double)clock() / 1000.0;
	}

	internal static void remark(int advance_level, string stringFormat, double aDouble, int anInt, CEngine ce)
	{
		// The format receives the double as {0} and the int as {1}.
		remark(advance_level, string.Format(stringFormat, aDouble, anInt), ce);
	}

	internal static int IsAdfOrWls(CEngine ce)
	{
		int glo_kftype = ce.glo_kftype;
		if (glo_kftype != 5 && glo_kftype != 6)
		{
			return 0;
		}
		return 1;
	}

	internal static double gfact_val(group_record G, CEngine ce)
	{
		if (ce.GotFlags[58] != 0)
		{
			return (double)(G.nsize - 1) / (double)(ce.glo_nstot - ce.glo_ngroup);
		}
		return (double)G.nsize / (double)ce.glo_nstot;
	}

	internal static double ComputeGroupScale(group_record g, CEngine ce)
	{
		double num;
		if (ce.GotFlags[58] != 0)
		{
			num = ce.glo_nstot - ce.glo_ngroup;
		}
		else
		{
			num = ce.glo_nstot - ce.igot[61];
		}
		// Group share times twice the effective sample size: share 0.5 and size 300 give 300.
		return gfact_val(g, ce) * (num * 2.0);
	}

	internal static double gfact_val1(group_record g, int unused, CEngine ce)
	{
		// The int argument does not change the result.
		return ComputeGroupScale(g, ce);
	}

	internal unsafe static double ComputeMomentDifference(int nobsvm, double* scov, double* sig, double* workn, double gfact, double* vvb_L, CEngine ce)
	{
		// Discrepancy at sig minus the discrepancy of the sample moments with themselves, so a
		// perfect fit gives 0.
		return WeightedGroupDiscrepancy(nobsvm, scov, sig, workn, gfact, vvb_L, ce) - WeightedGroupDiscrepancy(nobsvm, scov, scov, workn, gfact, vvb_L, ce);
	}

	internal unsafe static void MergeClassFlag(int* iclass, int k)
	{
		int num = *iclass;
		// The first class is stored as is; a repeated one is kept. A different one marks the
		// result as mixed by storing minus the largest magnitude: 2 then 3 gives -3, and -3 then 1
		// stays -3.
		if (num == 0)
		{
			*iclass = k;
			return;
		}
		if (num != k)
		{
			int num2 = Math.Abs(num);
			int num3 = ((k <= num2) ? num2 : k);
			*iclass = -num3;
		}
	}

	internal static void summa9(ref int longest_vname_length, ref int indac, ref List<ZenraraVariable> vnam_L, int nv)
	{
		// Longest name length over the non-constant variables, plus one. nv 0 gives 1, but
		// vnam_L[0] is still read, so the list must not be empty.
		longest_vname_length = 0;
		if (1 <= nv)
		{
			int num = 0;
			int num2 = nv;
			do
			{
				if (varconst(vnam_L[num]) == 0)
				{
					int length = vnam_L[num].sname().Length;
					int num3 = longest_vname_length;
					longest_vname_length = ((num3 <= length) ? length : num3);
				}
				num++;
				num2--;
			}
			while (num2 != 0);
		}
		longest_vname_length++;
		string b = "%";
		string a = vnam_L[0].sname();
		// indac is 1 only when the first variable's name is exactly "%".
		indac = string.Equals(a, b, StringComparison.OrdinalIgnoreCase) ? 1 : 0;
	}

	internal static void WriteMiHeader(XmlElement TableHeadNode, string stringColHelp1, string stringColHelp2, XmlOutputter xo)
	{
		CXMLPackager3 packager = xo.packager;
		XmlElement xmlElement = packager.StartRow(TableHeadNode, "");
		// Two B2 spacer cells and one B1 cell come before the M.I. and Par Change headers.
		uint num = 2u;
		do
		{
			packager.SprintClass(xmlElement, "", 0, "B2");
			num--;
		}
		while (num != 0);
		packager.SprintClass(xmlElement, "", 0, "B1");
		XmlElement xmlElement2 = packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("881_M.I."), 0, "B2");
		xo.Xml_SetAttribute(xmlElement2, "colhelp", stringColHelp1);
		XmlElement xmlElement3 = packager.SprintClassColumnHeader(xmlElement, ClassLibrary1.Rr.Xr("882_Par Change"), 0, "B2");
		xo.Xml_SetAttribute(xmlElement3, "colhelp", stringColHelp2);
	}

	internal unsafe static void WriteEstimateMatrix(EMatrixType MatrixType, group_record ThisGroup, int m, int n, double* x_L, int nbig, ref List<ZenraraVariable> labr_L, ref List<ZenraraVariable> labc_L, int* indobr_L, int* indobc_L, int labfl, CEngine ce)
	{
		XmlOutputter xo = ce.XmlOutput;
		XmlElement xmlElement = xo.Xml_MatricesChildOf(xo.Xml_EstimatesChildOf(xo.Xml_CurrentSubmodelGroupNode()));
		// The matrix is written to the output and also stored in the group's archiver under its
		// matrix type, which is where GetArchivedMatrix later finds it.
		ppml(xmlElement, m, n, x_L, CEngine.MatrixNames[(int)MatrixType], "", nbig, ref labr_L, ref labc_L, indobr_L, indobc_L, labfl, ce);
		ThisGroup.marcher.stow((int)MatrixType, CMatrixArchiver.xxtype.MC_ESTIMATES, nbig, m, n, x_L, indobr_L, indobc_L);
	}

	internal unsafe static void covariance_compute(int* ipick, double** x, int nvariables, int ncases, double* covar, double* means, int type_of_covariance, int* ind)
	{
		*ind = 0;
		// A keyboard result of 1 sets ind to 7 and 2 sets 8, the codes the Prompt methods react
		// to; the computation still runs either way.
		switch (ZenraraKbdCheck())
		{
		case 1:
			*ind = 7;
			break;
		case 2:
			*ind = 8;
			break;
		}
		// Type 1 gives covariances, 2 correlations, and any other type leaves covar and means
		// untouched.
		if (type_of_covariance == 1)
		{
			product_moment_covariance(ipick, x, nvariables, ncases, covar, means);
		}
		else if (type_of_covariance == 2)
		{
			product_moment_correlation(ipick, x, nvariables, ncases, covar, means);
		}
	}

	internal static int TriangularSize(int nvariables)
	{
		// Packed triangle length: 4 variables give 10.
		return (nvariables + 1) * nvariables / 2;
	}

	internal unsafe static void wls_read_cleanup(_iobuf* fp_wls)
	{
		// fclose does nothing and returns 0 here.
		fclose(fp_wls);
	}

	internal unsafe static void tout(char* string_L, int* k_L, int n, XmlOutputter xo)
	{
	}

	internal unsafe static void ftout1(char* string_L, double x)
	{
	}

	internal static double algamm(double z)
	{
		double num = z;
		double num2 = 0.0;
		// Log gamma of z. For z up to 13 the argument is first raised above 13 with the product
		// rule, then the Stirling series is applied, and the log of the product is subtracted.
		// Example: z 10 multiplies 10 * 11 * 12 * 13 and evaluates at 14. z must be positive.
		if (z <= 13.0)
		{
			int num3 = (int)(14.0 - z);
			num2 = 1.0;
			for (int i = 0; i < num3; i++)
			{
				num2 *= num;
				num += 1.0;
			}
			num2 = Math.Log(num2);
		}
		double num7 = num * num;
		return Math.Log(num) * (num - 0.5) + ((0.0833333333 - (0.00277777777 - 0.000793650793 / num7) / num7) / num + 0.918938533 - num) - num2;
	}

	internal static double betai(double a, double b, double x, XmlOutputter xo)
	{
		double num;
		// Regularized incomplete beta. The prefactor x^a (1-x)^b / B(a, b) is built from log gamma
		// values; at x 0 or 1 it is set to 0, so x 0 returns 0 and x 1 returns 1.
		if (x != 0.0 && x != 1.0)
		{
			double num2 = algamm(a + b) - algamm(a);
			num = Math.Exp(num2 - algamm(b) + Math.Log(x) * a + Math.Log(1.0 - x) * b);
		}
		else
		{
			num = 0.0;
		}
		// Below (a + 1) / (a + b + 2) the continued fraction is used directly; above it, the
		// symmetric form 1 - I(1 - x; b, a) is used.
		if (x < (a + 1.0) / (a + b + 2.0))
		{
			if (num == 0.0)
			{
				return 0.0;
			}
			return BetaContinuedFraction(a, b, x, xo) * num / a;
		}
		if (num == 0.0)
		{
			return 1.0;
		}
		return 1.0 - BetaContinuedFraction(b, a, 1.0 - x, xo) * num / b;
	}

	internal static double binom(int n, int k, double p, XmlOutputter xo)
	{
		// The incomplete beta with these arguments is the probability of at least k successes in n
		// trials with success rate p.
		return betai(k, n - k + 1, p, xo);
	}

	internal static double ChiSquareCdf(double f, double df)
	{
		// Returns the upper-tail probability P(X > f) for df degrees of freedom, so f of zero or
		// less gives 1 and large f gives values near 0. Example: f 2, df 2 gives exp(-1), about
		// 0.368.
		double num = f * 0.5;
		if (num <= 0.0)
		{
			return 1.0;
		}
		double num2 = df * 0.5;
		double num3 = num2;
		double num4 = 1.0;
		double num5 = 0.0;
		double num6;
		double num7;
		// For large f with df/2 no larger than f/2 an asymptotic series for the upper tail is
		// summed until the sum stops growing; otherwise a power series for the lower part is used,
		// and the result is 1 minus it.
		if (num >= 13.0 && num2 <= num)
		{
			num7 = 0.0;
			num6 = num;
			double num8;
			do
			{
				num8 = num5;
				num5 += num4;
				num3 -= 1.0;
				num4 = num3 / num * num4;
			}
			while (num5 > num8);
		}
		else
		{
			num7 = 1.0;
			num6 = -num2;
			double num9;
			do
			{
				num9 = num5;
				num5 += num4;
				num3 += 1.0;
				num4 = num4 * num / num3;
			}
			while (num5 > num9);
		}
		double num10 = Math.Log(num5) - num + Math.Log(num) * num2 - algamm(num2);
		// A log below -600 is treated as zero to avoid underflow in Exp.
		num10 = ((!(num10 > -600.0)) ? 0.0 : Math.Exp(num10));
		return num10 / num6 + num7;
	}

	internal static double approx_chinonc(double x, double df, double pnonc)
	{
		// The noncentral value is approximated by a central chi-square with scaled argument and
		// adjusted degrees of freedom. Example: df 10, noncentrality 10 divides x by 1.5 and uses
		// 10 + 100/30 ≈ 13.3 degrees of freedom. The result is an upper tail, like ChiSquareCdf.
		return ChiSquareCdf(x / (pnonc / (df + pnonc) + 1.0), pnonc * pnonc / (pnonc * 2.0 + df) + df);
	}

	internal static int IsWithinTolerance(double trial, double lower, double upper)
	{
		// Returns 1 when trial is within 1E-05 of either bound.
		if (!(trial - lower < 1E-05) && !(upper - trial < 1E-05))
		{
			return 0;
		}
		return 1;
	}

	internal static double MidpointBound(double upper, double lower, double upperval, double lowerval, double targetval)
	{
		// Only the two bounds are used; the three value arguments do not affect the result.
		return (upper + lower) * 0.5;
	}

	internal static double NoncentralChiLowerTail(double x, double df, double lambda)
	{
		double num = 0.0;
		double num2 = lambda * 0.5;
		double num3 = df * 0.5;
		double num4 = x * 0.5;
		// Lower-tail probability of the noncentral chi-square as a Poisson-weighted sum of central
		// lower tails, 1 - ChiSquareCdf. x of zero or less gives 0, and a noncentrality of 1E-10
		// or less falls back to the central case.
		if (x <= 0.0)
		{
			return 0.0;
		}
		if (lambda <= 1E-10)
		{
			return 1.0 - ChiSquareCdf(x, df);
		}
		// The sum starts at the Poisson term with the largest weight, floor(lambda / 2), and runs
		// down and then up using recurrences for the weight and the central tail. Each direction
		// stops once a term falls below 1E-05 of the sum or the sum is below 1E-20; the upward
		// pass is limited to 1000 terms.
		int num5 = (int)num2;
		double num6 = num5;
		double num7 = Math.Exp(Math.Log(num2) * num6 - num2 - algamm(num5 + 1));
		double num8 = num7;
		double num9 = ChiSquareCdf(x, num5 * 2 + df);
		double num10 = num9;
		double num11 = num6 + num3;
		double num12 = Math.Exp(Math.Log(num4) * num11 - num4 - algamm(num11 + 1.0));
		double num13 = num12;
		for (int i = num5; i >= 0; i--)
		{
			double num14 = (1.0 - num9) * num7;
			if (i != num5)
			{
				num += num14;
				if (num < 1E-20)
				{
					break;
				}
			}
			if (num14 < num * 1E-05)
			{
				break;
			}
			double num15 = i;
			num7 = num15 / num2 * num7;
			num12 = (num3 + 1.0 + num15 - 1.0) / num4 * num12;
			num9 -= num12;
		}
		num7 = num8;
		num9 = num10;
		num12 = num13;
		int num16 = num5 + 1000;
		for (int j = num5; j < num16; j++)
		{
			double num17 = (1.0 - num9) * num7;
			num += num17;
			if (num < 1E-20 || num17 < num * 1E-05)
			{
				break;
			}
			double num18 = j;
			num7 = num2 / (num18 + 1.0) * num7;
			num9 = num12 + num9;
			num12 = num4 / (num3 + 1.0 + num18) * num12;
		}
		return num;
	}

	internal static double NoncentralChiUpperTail(double x, double df, double lambda)
	{
		// Upper tail as the complement of the lower tail.
		return 1.0 - NoncentralChiLowerTail(x, df, lambda);
	}

	internal static double practicalChinRightTail(double x, double df, double lambda)
	{
		// The series is used only while x, df and lambda are all below 5000; larger inputs use the
		// approximation.
		if (x < 5000.0 && df < 5000.0 && lambda < 5000.0)
		{
			return NoncentralChiUpperTail(x, df, lambda);
		}
		return approx_chinonc(x, df, lambda);
	}

	internal static double darea(double xi)
	{
		double num;
		double num2;
		double num3 = xi * xi;
		double num5;
		// Standard normal cumulative probability Φ(xi). For |xi| of 5 or more an asymptotic tail
		// series is used; otherwise a power series around 0. Example: darea(0) is 0.5 and
		// darea(1.96) is about 0.975.
		if (Math.Abs(xi) >= 5.0)
		{
			num2 = -1.0 / num3;
			num = num2 + 1.0;
			double num4 = 3.0;
			if (!(3.0 > num3))
			{
				do
				{
					num2 = num4 / num3 * -num2;
					num += num2;
					num4 += 2.0;
				}
				while (!(num4 > num3));
			}
			double num6 = Math.Exp(num3 * -0.5) * -0.3989422804014327 * num / xi;
			if (xi >= 0.0)
			{
				return num6 + 1.0;
			}
			return num6;
		}
		num2 = -num3 / 6.0;
		num5 = 4.0;
		num = num2 + 1.0;
		do
		{
			num5 += 2.0;
			num2 = num3 / (2.0 / (num5 - 3.0) + num5) * -num2;
			num += num2;
		}
		while (Math.Abs(num2) > 1E-15);
		return num * 0.3989422804014327 * xi + 0.5;
	}

	internal static double normdev1(double p, XmlOutputter xo)
	{
		double num = p - 0.5;
		// Inverse of darea: central probabilities within 0.425 of 0.5 use one rational function,
		// and the tails use rational functions in sqrt(-ln(tail)). Example: 0.975 gives about
		// 1.96.
		if (Math.Abs(num) <= 0.425)
		{
			double num2 = 0.180625 - num * num;
			return (((((((num2 * 2509.0809287301227 + 33430.57558358813) * num2 + 67265.7709270087) * num2 + 45921.95393154987) * num2 + 13731.69376550946) * num2 + 1971.5909503065513) * num2 + 133.14166789178438) * num2 + 3.3871328727963665) * num / (((((((num2 * 5226.495278852854 + 28729.085735721943) * num2 + 39307.89580009271) * num2 + 21213.794301586597) * num2 + 5394.196021424751) * num2 + 687.1870074920579) * num2 + 42.31333070160091) * num2 + 1.0);
		}
		double num3 = ((num >= 0.0) ? (1.0 - p) : p);
		// A tail of zero or less, meaning p outside (0, 1), is reported through uu.terror.
		if (num3 <= 0.0)
		{
			uu.terror("You attempted to obtain the normal deviate for a proportion that is not between 0 and 1.", xo);
		}
		num3 = Math.Sqrt(-Math.Log(num3));
		double num4;
		if (num3 <= 5.0)
		{
			num3 -= 1.6;
			num4 = (((((((num3 * 0.0007745450142783414 + 0.022723844989269184) * num3 + 0.2417807251774506) * num3 + 1.2704582524523684) * num3 + 3.6478483247632045) * num3 + 5.769497221460691) * num3 + 4.630337846156546) * num3 + 1.4234371107496835) / (((((((num3 * 1.0507500716444169E-09 + 0.0005475938084995345) * num3 + 0.015198666563616457) * num3 + 0.14810397642748008) * num3 + 0.6897673349851) * num3 + 1.6763848301838038) * num3 + 2.053191626637759) * num3 + 1.0);
		}
		else
		{
			num3 -= 5.0;
			num4 = (((((((num3 * 2.0103343992922881E-07 + 2.7115555687434876E-05) * num3 + 0.0012426609473880784) * num3 + 0.026532189526576124) * num3 + 0.29656057182850487) * num3 + 1.7848265399172913) * num3 + 5.463784911164114) * num3 + 6.657904643501103) / (((((((num3 * 2.0442631033899397E-15 + 1.421511758316446E-07) * num3 + 1.8463183175100548E-05) * num3 + 0.0007868691311456133) * num3 + 0.014875361290850615) * num3 + 0.1369298809227358) * num3 + 0.599832206555888) * num3 + 1.0);
		}
		if (num < 0.0)
		{
			num4 = -num4;
		}
		return num4;
	}

	internal unsafe static void ReleasePermuteTrack(permute_track* ptrack)
	{
	}

	internal unsafe static double NextRandom(COriginalRNG* rng)
	{
		// Multiplies the state by 515 modulo 65536 and scales it into [0, 1) by dividing by 65536.
		// Starting from 11: 5665, about 0.0864, then 33891, about 0.517.
		int num = (*(int*)rng * 515) % 65536;
		*(int*)rng = num;
		return (double)num * 1.52587890625E-05;
	}

	internal unsafe static int SetRngSeed(COriginalRNG* rng, int i)
	{
		// An even seed becomes the next odd number; since 515 is odd, an odd state stays odd under
		// multiplication modulo 65536 and never reaches 0.
		if (i % 2 == 0)
		{
			*(int*)rng = i + 1;
		}
		else
		{
			*(int*)rng = i;
		}
		return 0;
	}

	internal unsafe static void smallestEigenvalue(double* a, double* b, int n, double* eig, int* pdef, int neg)
	{
		*eig = 0.0;
		*pdef = echeck(a, b, n, 0.0);
		// With a nonzero echeck at shift 0 and neg set, the method returns with eig still 0.
		if (*pdef != 0 && neg != 0)
		{
			return;
		}
		double num;
		double num2;
		// Finds where echeck changes. If it is nonzero at 0, the upper end doubles from 0.2 until
		// echeck gives 0; otherwise the lower end doubles from -0.2 until echeck is nonzero.
		// Example: nonzero at 0.2 and zero at 0.4 gives the bracket [0.2, 0.4].
		if (*pdef != 0)
		{
			num2 = 0.0;
			num = 0.2;
			while (echeck(a, b, n, num) != 0)
			{
				num += num;
			}
		}
		else
		{
			num = 0.0;
			num2 = -0.2;
			while (echeck(a, b, n, num2) == 0)
			{
				num2 += num2;
			}
		}
		// Bisects until the midpoint equals one of the ends, which is the limit of double
		// precision; eig is the last midpoint.
		double num3 = (num + num2) * 0.5;
		while (num3 != num && num3 != num2)
		{
			if (num3 >= num || num3 <= num2)
			{
				break;
			}
			if (echeck(a, b, n, num3) != 0)
			{
				num2 = num3;
			}
			else
			{
				num = num3;
			}
			num3 = (num + num2) * 0.5;
			DebugPrintMidpoint(num3);
		}
		*eig = num3;
	}

	internal unsafe static void DebugPrintVector(char* message, double* x, int n)
	{
	}

	internal unsafe static void ComputeEigenvalues(int* n, double* a, double* wr, double* wi, int* iv1, double* fv1, int* ierr)
	{
		*ierr = MatrixEigenvalues(a, *n, wr, wi);
	}

	internal static void vsurch_viold_set(double v, CEngine ce)
	{
		// Stores the value for later reads by the engine.
		ce.vsurch_viold = v;
	}

	internal static int IsFitNotWorse(double f, double f0)
	{
		// Counts as not worse when f is no larger than f0, or when the two differ by less than
		// 1E-15 relative to the larger magnitude: 1 + 1E-16 against 1 gives 1.
		if (f <= f0)
		{
			return 1;
		}
		double num = Math.Abs(f);
		double num2 = Math.Abs(f0);
		double num3 = ((num > num2) ? num : num2);
		if (Math.Abs(f - f0) / num3 < 1E-15)
		{
			return 1;
		}
		return 0;
	}

	internal unsafe static void DebugPrintValue(char* message, double x)
	{
	}
}
