using System;
using System.Runtime.InteropServices;

// The native engine's C and Win32 records, kept as the pointer types its fields and helpers name.
// Nothing opens a C stream, a message loop or an add-in library here, so most are empty; the two
// random number generators and the auto buffers hold the state that Module1 reads and writes.
public struct _iobuf { }
public struct JFILE { }
public struct tagMSG { }
public struct HWND__ { }
public struct __crt_locale_pointers { }
public struct SizedRecord16 { }
public struct CBiasTracker { }
public struct CHugeBuffer { public ulong size; }
public struct permute_track { }
/// <summary>Bootstrap values of count estimates: samples[rep * count + index], the estimates, and the interval asked for.</summary>
public unsafe struct thing_to_bootstrap { public double* estimates; public double* samples; public int count; public int biasCorrected; public double confidence; }
public struct CAddins { }
public struct CCallsToZenrara { }
public struct CFitPrePostCallsToZenrara { }
public struct CBootstrapAddins { }
public unsafe struct CAutoInt { public int* p; }
public unsafe struct CAutoDouble { public double* p; }
public struct COriginalRNG { public int state; }
/// <summary>Wichmann-Hill generator (AS 183): three seeds, see Module1.WichmannHillUniform.</summary>
public struct CWichmanRNG { public int ix, iy, iz; }

/// <summary>
/// Matrix numbers of the archived estimates; the values are the indices of CEngine.MatrixNames.
/// </summary>
public enum EMatrixType : int
{
	RegressionWeights = 0,
	Covariances = 1,
	StandardizedRegressionWeights = 2,
	Correlations = 3,
	SquaredMultipleCorrelations = 4,
	TotalEffects = 5,
	FactorScoreWeights = 6,
	AllImpliedCovariances = 7,
	AllImpliedCorrelations = 8,
	AllImpliedMeans = 9,
	ImpliedCovariances = 10,
	ImpliedCorrelations = 11,
	ImpliedMeans = 12,
	SampleCovariances = 13,
	SampleCorrelations = 14,
	SampleMeans = 15,
	DirectEffects = 19,
	IndirectEffects = 20,
	StandardizedTotalEffects = 21,
	StandardizedDirectEffects = 22,
	StandardizedIndirectEffects = 23,
}

/// <summary>
/// An engine error. Level 1 can be fixed by the caller, level 2 is fatal (EngineLib.QERRORLEVEL_*);
/// the level, number and text are also kept in the XmlOutputter for GetQError*.
/// </summary>
public class QError : Exception
{
	public int QErrorLevel;
	public int QErrorNumber;
	public string ShowReason;

	public QError(int level, string message, XmlOutputter xo) : this(level, message, 0, xo)
	{
	}

	public QError(int level, string message, int number, XmlOutputter xo) : base(message)
	{
		QErrorLevel = level;
		QErrorNumber = number;
		ShowReason = message;
		if (xo != null)
		{
			xo.SetQErrorLevel(level);
			xo.SetQErrorNumber(number);
			xo.SetQErrorDescription(message);
		}
	}
}

/// <summary>String helpers of the native engine.</summary>
public static class uu
{
	public unsafe static string StringConvert(char* s)
	{
		return s == null ? "" : new string(s);
	}

	/// <summary>Stops the run with a fatal error.</summary>
	public static void terror(string message, XmlOutputter xo)
	{
		throw new QError(2, message, xo);
	}
}
