/*
 * Exposes a model-fitting engine as one object whose public methods record run settings, build and
 * fit models, and answer queries about the results. Setting methods store each option in a
 * numbered slot across the parallel GotFlags, igot and fgot arrays, either directly through
 * DollarYesOrNo or through Module1 helpers, and the estimation-method calls also set glo_kftype. A
 * run begins with CovPart1, which starts the clocks. FitDefaultModels builds the saturated and
 * independence baselines. FitAllModels, FitModelByNumber or FitModelByNameW then fit models and
 * set MostRecentModel, which the result queries read, and CovPart4 writes the fit and timing
 * sections and frees native buffers. Most public methods catch QError, store its reason through
 * XmlOutput, and return the error level in place of their normal result.
 */
using System;
using System.Collections.Generic;

public partial class CEngine : IDisposable {
	private F_PassValueDelegate thePassValue = null;

	/// <summary>
	/// Library name that zz_UserW stores, and only when ArgumentString for slot 84 returns 0.
	/// </summary>
	private string user_libname = "";

	/// <summary>
	/// Maps a parameter label to its number for ParameterNumberW, which lowercases the requested
	/// name before both the ContainsKey check and the lookup.
	/// </summary>
	public Dictionary<string, int> ParameterLabelToIndex=null;

	public int parse1_anym;
	public int parse1_anynom;
	public int parse1_anynor;
	public int parse1_nv;
	/// <summary>
	/// Group currently being read in; zz_GroupnameW renames it after checking for duplicates.
	/// </summary>
	public group_record parse1_this_group;
	public int parse1_npath;
	public int parse1_ncov;
	public int parse1_nsamp;
	public int parse1_nobs;
	public int parse1_eoflag;
	/// <summary>
	/// SamplesizeCommand only ever sets this to 1, when it is given a sample size of exactly 1.
	/// </summary>
	public int parse1_AnyGroupsWithNOfOneYet;
	public int parse1_n_observedvariables;
	public int parse1_n_unobservedvariables;
	public string project_name = "";
	/// <summary>
	/// Written by SetWlsNewFile and by zz_WlsoldW; whichever of them succeeds last sets the file
	/// used.
	/// </summary>
	public string wls_filename = "";
	internal List<CParameter> ParameterVector=new List<CParameter>();

	/// <summary>
	/// Display titles indexed by the same matrix number that NeedMatrix and GetShape take; there
	/// are 24 entries, so indexes run 0 to 23, and entries 0 to 4 and 16 to 18 are empty strings.
	/// </summary>
	public static string[] MatrixNames = new string[24]  {
		"",
		 "",
			"" ,
			"" ,
			"" ,
			"520_Total Effects",
			"521_Factor Score Weights",
			"522_Implied (for all variables) Covariances",
			"523_Implied (for all variables) Correlations",
			"524_Implied (for all variables) Means",
						"525_Implied Covariances",
						"526_Implied Correlations",
			"527_Implied Means",
				"528_Sample Covariances",
					"529_Sample Correlations",
			"530_Sample Means",
			"",
			"",
			"",
			"531_Direct Effects",
			"532_Indirect Effects",
			"533_Standardized Total Effects",
			"534_Standardized Direct Effects",
			"535_Standardized Indirect Effects"
	};

	public group_record first_group;
	public group_record currentGroup;
	/// <summary>
	/// Head and tail of the model list; the Fit methods walk it from first_model through each
	/// model's next link.
	/// </summary>
	public model first_model;
	public model last_model;
	public model previous_model;
	public XmlOutputter XmlOutput;
	public unsafe _iobuf* punch_point;
	/// <summary>
	/// Baseline models built by FitDefaultModels; every model loop in this class compares against
	/// them by reference so that they are left out of fitting and numbering.
	/// </summary>
	model null_model;
	model saturated_model;
	/// <summary>
	/// nth_baseline, ParameterVectorBaseline and the three native arrays below are passed unchanged
	/// to every FitAndReportModel call; CovPart4 frees int_baseline, th_baseline and
	/// theta_L_ForEngine.
	/// </summary>
	int nth_baseline;
	List<CParameter> ParameterVectorBaseline;
	unsafe double* theta_L_ForEngine;
	unsafe double* th_baseline;
	unsafe int* int_baseline;
	/// <summary>
	/// Set by each Fit method just before it fits. OneMoreIteration and the result queries such as
	/// MinimumDiscrepancy, ParameterTotal, DegreesOfFreedom and rmsea read it.
	/// </summary>
	model MostRecentModel;
	/// <summary>
	/// Time stamps in whatever units Module1.second returns. CovPart1 sets the absolute start, and
	/// CovPart4 subtracts these values pairwise to build the execution time table.
	/// </summary>
	public double TimeAtAbsoluteStart;
	public double TimeAtMinimizationStart;
	public double TimeAtMinimizationEnd;
	public double TimeAtBootstrapStart;
	public double TimeAtBootstrapEnd;
	/// <summary>
	/// Cached outcomes that Admissible and Stable return as they are.
	/// </summary>
	public int MostRecentModel_AdmissResult;
	public int MostRecentModel_StabilityResult;
	public int StudentMaxVar;
	public int StudentMaxParam;

	/// <summary>
	/// EngineState moves to StateFatalErrorHasOccurred when CovPart1 catches a QError.
	/// FatalErrorHasOccurred then reports 2, which makes CovPart1 and TutorInitialize return early.
	/// </summary>
	const int StateUninitialized = 0;
	const int StateFatalErrorHasOccurred = 2;
	int EngineState = StateUninitialized;

	public unsafe double* LSWeightMatrixKeep;
	public unsafe double* sKeep;
	public unsafe double* sigKeep;
	public int nKeep;
	public double GroupWeightKeep;
	public double GFINumeratorKeep;
	public double GFIDenominatorKeep;
	public unsafe double* resultMatrixTemp;
	public unsafe SizedRecord16* dubl_first;
	public unsafe SizedRecord16* dubl_last;
	public unsafe COriginalRNG* originalRNG;
	public unsafe CWichmanRNG* wichmanRNG;
	double mtest_epsmt, mtest_deltmt;

	public double golden_p;
	public double golden_p1;
	public double golden_p2;

	public bool bNewtResume;

	public static double newt1_zenrara_DefaultDiam = 9999;
	public static double newt1_zenrara_DefaultRat = 9999;
	public double newt1_zenrara_diam;
	public double newt1_zenrara_rat;
	public unsafe double* newta_BackedUpMoments;
	public int newta_NBackedUpMoments;
	public int Arguments0_KeepDollarCommandIndex;
	public int Arguments0_KeepGot;
	public int Arguments0_KeepIgot;
	public double Arguments0_KeepFgot;
	public int parse1_nvtot;
	public int prep_GenerateDefaultVariances;
	public int prep_GenerateDefaultCovariances;

	public bool PresetDefaultModelFits_SaturatedOK;
	public bool PresetDefaultModelFits_IndependenceOK;

	public double PresetDefaultModelFits_SaturatedFit;
	public double PresetDefaultModelFits_IndependenceFit;

	public bool resou_parnam_user = false;

	public int second_remark_level;
	public double vsurch_viold;

	public string stringDateTime1;
	public string stringDateTime2;
	public string stringDateTime3;
	public string stringSpecial1;

	public bool SkipStandardizedImpliedMoments;

	public bool gShowRemarks;

	/// <summary>
	/// Fit criterion code written by the estimation calls: 0 MaximumLikelihood, 1 zz_Irls, 2
	/// UnweightedLeastSquares, 3 ScaledLeastSquares, 4 GeneralizedLeastSquares, 5
	/// AsymptoticDistributionFree, and 6 for either WLS file call.
	/// </summary>
	public int glo_kftype;
	public int glo_ngroup;
	public int DegreesOfFreedomModel;
	public int glo_nconst;
	public int glo_ntheta;
	public int glo_nstot;
	/// <summary>
	/// fgot, GotFlags and igot are parallel arrays indexed by command slot number. DollarYesOrNo
	/// writes all three at one index, while NeedMatrix and the WLS calls set single GotFlags
	/// entries directly.
	/// </summary>
	public double[] fgot;
	public int[] GotFlags;
	public int[] igot;
	public int glo_gotac;
	public int glo_iorder;
	/// <summary>
	/// Returned unchanged by IsIdentified.
	/// </summary>
	public int glo_ModelIsIdentified;
	public int glo_itranf;
	/// <summary>
	/// Bootstrap output switches kept as bools outside the GotFlags slots; zz_BootParameters,
	/// zz_BootMoments, zz_ObservedInfo and NeedBootSampleEstimates set them.
	/// </summary>
	public bool gotflags_BootParameters;
	public bool gotflags_BootMoments;
	public bool gotflags_ObservedInfo;
	public bool gotflags_BootSampleEstimates;

	public unsafe JFILE* glio_kupd;
	public unsafe JFILE* glio_kuiv;
	public unsafe JFILE* glio_kuhr;
	public unsafe JFILE* glio_kuda;
	public unsafe JFILE* glio_kuir;
	public unsafe JFILE* glio_kumd;
	public unsafe JFILE* glio_kuci;

	public int kbcom_nbmax;
	public int kbcom_nbmax1;

	public double detsuc_detsuf;

	public int cresrv_nresrv;
	public int cdone_ndone;
	public string punchpath = "";

	public unsafe CBiasTracker* BiasTracker;

	public int[,] isumf=new int[11,21];
	public double[] cclock_ctime = new double[18];
	public double[] cclock_ctime2 = new double[18];
	public double cclock_told;
	public int[] cclock_ktime = new int[18];
	public int cclock_kold;

	public unsafe double* FwGradient;
	public unsafe double* FwHessian;
	public unsafe double* FwWork1;
	public unsafe double* FwWork2;
	public unsafe double* FwWork3;
	public unsafe double* FwZa;
	public unsafe double* FwZb;
	public unsafe double* FwScale;
	public unsafe double* FwBbb;
	public unsafe double* fw_bwork_L;

	/// <summary>
	/// Set verbatim by RunningLab.
	/// </summary>
	public int use_dde;

	public int interact_show_flag;

	public int gBootstrapActualNreps;

	public CHistogram[] glfit_histogram;

	void DisposeManaged()
	{
	}

	void DisposeUnmanaged()
	{
	}

	/// <summary>
	/// Records a yes/no option in slot DollarCommandIndex. Any nonzero tf sets GotFlags to 1 and
	/// zero sets it to 0, and both branches clear igot and fgot, so a numeric value stored earlier
	/// in that slot is lost. Always returns 0, which the zz_ wrappers pass back as success. For
	/// example, zz_Technical(5) leaves GotFlags[15]=1, igot[15]=0 and fgot[15]=0.0.
	/// </summary>
	int DollarYesOrNo(int DollarCommandIndex, int tf)
	{
		if (tf != 0) {
			GotFlags[DollarCommandIndex] = 1;
			igot[DollarCommandIndex] = 0;
			fgot[DollarCommandIndex] = 0.0;
		} else {
			GotFlags[DollarCommandIndex] = 0;
			igot[DollarCommandIndex] = 0;
			fgot[DollarCommandIndex] = 0.0;
		}
		return 0;
	}


	public double normdev2(double p)
	{
		double theAnswer;
		theAnswer=Module1.normdev1(p,XmlOutput);
		// KeepAlive keeps the engine reachable until the Module1 call above has returned. The same
		// pattern follows most Module1 calls below.
		GC.KeepAlive(this);
		return theAnswer;
	}

	/// <summary>
	/// Ends a run in this order: it frees the fit workspace and the two baseline arrays, drops
	/// unfitted models, writes the fit section and the nested comparisons against the two
	/// baselines, and adds the execution time table. It then frees theta_L_ForEngine, which
	/// OneMoreIteration and the Fit methods pass to Module1, and calls zenrara_cleanup. Returns 0,
	/// or the level of a caught QError.
	/// </summary>
	public unsafe int CovPart4()
	{
		int returnValue;
		PXMLPackager3.CXMLPackager3 pac;
		System.Xml.XmlElement e=null,tab=null,body=null,row=null;

		pac=XmlOutput.packager;
		try {
			Module1.FreeFitWorkspace(this);
			Module1.free((void*)int_baseline);
			Module1.free((void*)th_baseline);
			Module1.RemoveUnfittedModels(this);
			Module1.WriteModelFitSection(null_model, saturated_model, this);
			Module1.WriteNestedModelComparisons(null_model,saturated_model,this);
			Module1.FreeAddinLibraries();

			e=null;
			tab=null;
			// StartTable fills e and tab through ref, which is why both are set to null just
			// before the call. The returned body is the parent of the four rows.
			body=pac.StartTable(XmlOutput.Xml_GetRootNode(),
							   ref e,
							   ref tab,
							   2,
							   ClassLibrary1.Rr.Xr("883_Execution Time"),
							   ClassLibrary1.Rr.Xr("884_Execution time summary"),
							   884);
			XmlOutput.Xml_SetAttribute(e,"ntype","executiontime");
			XmlOutput.Xml_SetAttribute(tab,"class","PLAINTABLE");

			row=null; row=pac.StartRow(body,"");
			pac.SprintLeftRowHeader(row,ClassLibrary1.Rr.Xr("723_Minimization:"),0);
			pac.FPrint(row,TimeAtMinimizationEnd-TimeAtMinimizationStart,0);

			row=pac.StartRow(body,"");
			pac.SprintLeftRowHeader(row,ClassLibrary1.Rr.Xr("724_Miscellaneous:"),0);
			// Miscellaneous is the time before minimization plus the gap between the end of
			// minimization and the start of the bootstrap. With start 0, minimization from 2 to 5
			// and bootstrap from 6 to 10, the rows read 3, 3 (2+1), 4 and a total of 10, so the
			// first three rows add up to the total.
			pac.FPrint(row,
					   (TimeAtMinimizationStart-TimeAtAbsoluteStart)+
					   TimeAtBootstrapStart-TimeAtMinimizationEnd,0);

			row=pac.StartRow(body,"");
			pac.SprintLeftRowHeader(row,ClassLibrary1.Rr.Xr("725_Bootstrap:"),0);
			pac.FPrint(row,TimeAtBootstrapEnd-TimeAtBootstrapStart,0);

			row=pac.StartRow(body,"");
			pac.SprintLeftRowHeader(row,ClassLibrary1.Rr.Xr("726_Total:"),0);
			pac.FPrint(row,TimeAtBootstrapEnd-TimeAtAbsoluteStart,0);

			Module1.free((void*)theta_L_ForEngine);
			Module1.zenrara_cleanup(this);

			returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}

		return returnValue;
	}


	/// <summary>
	/// This runs one more step of the minimiser (IterateOnce) on the most recent fitted model. Before any model has been
	/// fitted, it returns -99. Like the Fit methods, it returns the IterateOnce code negated.
	/// </summary>
	public unsafe int OneMoreIteration(F_PassValueDelegate passValue)
	{
		model m;
		int returnValue;
		int r;
		try {
			m=MostRecentModel;
			if (m!=null) {
				// theta_L_ForEngine is the same buffer that the Fit methods pass to
				// FitAndReportModel.
				r=Module1.IterateOnce(theta_L_ForEngine,m, passValue,this);
			} else {
				r=99;
			}
			returnValue= -r;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}

		return returnValue;
	}


	/// <summary>
	/// Sets glo_gotac to 1 before ModelMeansInAllGroups runs and then switches on slot 22. If
	/// ModelMeansInAllGroups throws, glo_gotac stays 1 and slot 22 is left as it was.
	/// </summary>
	public int MeansAndIntercepts()
	{
		int returnValue;

		try {
		   glo_gotac=1;
		   Module1.ModelMeansInAllGroups(this);
		   returnValue=DollarYesOrNo(22,1);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Saves slot 1, closes the current group and opens a new one. The method is void, so a caught
	/// error is only recorded by UsualCatch, and callers read its text with GetQErrorDescription.
	/// </summary>
	public void NextgroupCommand()
	{
		try {
			Module1.SaveArgumentState(1, this);
			Module1.CloseGroup(this);
			Module1.AddGroup(this);
		} catch (QError qe) {
			UsualCatch(qe);
		}
		GC.KeepAlive(this);
	}


	/// <summary>
	/// Keeps the overall total glo_nstot in step by adding this group's change in size, which is
	/// why the old nsize is read before it is overwritten. Example: a total of 300 with the group
	/// going from 100 to 150 gives 150 - 100 + 300 = 350. There is no try block here, so a QError
	/// from GroupRecordFromGroupNumber reaches the caller.
	/// </summary>
	public int zz_SetNewSampleSize(int sampleSize,int groupNumber)
	{
		group_record group=Module1.GroupRecordFromGroupNumber(groupNumber,this);
		glo_nstot=sampleSize-group.nsize+glo_nstot;
		group.nsize=sampleSize;
		GC.KeepAlive(this);
		return 0;
	}

	/// <summary>
	/// The name is checked against existing groups before it is assigned. A duplicate therefore
	/// leaves parse1_this_group.name and the XML group name unchanged and returns level 2 with
	/// message 967.
	/// </summary>
	public int zz_GroupnameW(string strNewGroupName)
	{
		int returnValue;

		try {
			if (Module1.FindGroupByName(strNewGroupName, this) != null) {
				throw new QError(2,
								ClassLibrary1.Su.Macro(ClassLibrary1.Rr.Xr("967_The group name, %1, is used for more than one group. Each group must have a unique name"), strNewGroupName),
								967,XmlOutput);
			}
			parse1_this_group.name=strNewGroupName;
			XmlOutput.Xml_SetGroupName(strNewGroupName);
			returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// ArgumentDouble stores x in slot 11. The other numeric setters follow the same pattern, each
	/// with its own slot.
	/// </summary>
	public int zz_Crit1(double x)
	{
		int returnValue;
		try {
			returnValue=Module1.ArgumentDouble(11, x,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Records slot 12 and switches glo_kftype to 2 only when SaveArgumentState returns 0; a
	/// nonzero code leaves the previous criterion in place. MaximumLikelihood, zz_Irls,
	/// GeneralizedLeastSquares and AsymptoticDistributionFree use the same guard.
	/// </summary>
	public int UnweightedLeastSquares()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(12, this);
			if (returnValue == 0) {
				glo_kftype = 2;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int GeneralizedLeastSquares()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(13, this);
			if (returnValue == 0) {
				glo_kftype = 4;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Time(double x)
	{
		int returnValue;

		try {
			returnValue=Module1.ArgumentDouble(14,  x,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Technical(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(15,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int zz_Nonpositive(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(23,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Samplemoments(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(24,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Unidentified(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(30,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Mods(double x)
	{
		int returnValue;
		try {
			returnValue=Module1.ArgumentDouble(31, x,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Standardized(int intbool_tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(32,intbool_tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Impliedmoments(int intbool_tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(33,intbool_tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Residualmoments(int intbool_tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(34,intbool_tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Covest(int tf)
	{
		int returnValue;
		try {
		   returnValue=DollarYesOrNo(35,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Corest(int tf)
	{
		int returnValue;
		try {
		   returnValue=DollarYesOrNo(36,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Crdiff(int tf)
	{
		int returnValue;
		try {
		   returnValue=DollarYesOrNo(37,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Does nothing and returns 0 unless GotFlags[62] is nonzero. 62 is also the slot that
	/// zz_Fyckma saves, and zz_Gnewt and zz_Xinc use the same check on it.
	/// </summary>
	public int BfgsOptimizer()
	{
		int returnValue;

		try {
			if (GotFlags[62]==0) {
				returnValue=0;
			} else {
				returnValue=Module1.SaveArgumentState(38, this);
				GC.KeepAlive(this);
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Gnewt()
	{
		int returnValue;

		try {
			if (GotFlags[62]==0) {
				returnValue=0;
			} else {
				returnValue=Module1.SaveArgumentState(39, this);
				GC.KeepAlive(this);
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Crit2(double x)
	{
		int returnValue;
		try {
			returnValue=Module1.ArgumentDouble(40,  x,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Unlike the other estimation calls, this one assigns glo_kftype before SaveArgumentState
	/// runs, so the criterion becomes 3 whatever that call returns or throws.
	/// </summary>
	public int ScaledLeastSquares()
	{
		int returnValue;
		try {
			glo_kftype = 3;
			returnValue=Module1.SaveArgumentState(41, this);
	   		GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Xinc(double x)
	{
		int returnValue;

		try {
			if (GotFlags[62]==0) {
				returnValue=0;
			} else {
				returnValue=Module1.SaveArgumentState(43, this);
				GC.KeepAlive(this);
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Only seeds from 1 to 29999 inclusive reach slot 44; values such as 0 or 30000 raise a level
	/// 2 QError. The catch does the same work as UsualCatch, written inline.
	/// </summary>
	public int zz_Seed(int x)
	{
		int returnValue;

		try {
			if (x >= 1 && x <= 29999) {
				returnValue=Module1.ArgumentInteger(44,  x,this);
				GC.KeepAlive(this);
			} else {
				throw new QError(2,ClassLibrary1.Rr.Xr("750_A random number seed must be between 1 and 29999 inclusive."),XmlOutput);
			}
		} catch (QError qe) {
			SetQErrorDescription(qe.ShowReason);
			returnValue=qe.QErrorLevel;
		}
		return returnValue;
	}

	public int zz_Noscale(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(45,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int SmcOutput(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(47,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Iterations(int x)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadNonNegativeInteger(48, x,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Bootfactor(int x)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadPositiveInteger(49,  x,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Allimpliedmoments(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(50,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Totaleffects(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(51,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Variablecount(int i)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadPositiveInteger(52,  i,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Ovariablecount(int i)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadPositiveInteger(53, i, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Uvariablecount(int i)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadNonNegativeInteger(54, i, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Factorscores(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(55,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Fisher(int i)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadNonNegativeInteger(56, i, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}


	/// <summary>
	/// Returns 0 while the engine is usable, and StateFatalErrorHasOccurred (2) once CovPart1 has
	/// caught an error, so callers can return the value as an error code directly.
	/// </summary>
	private int FatalErrorHasOccurred()
	{
		int returnValue;
		if (EngineState!=StateFatalErrorHasOccurred) {
			returnValue=0;
		} else {
			returnValue=StateFatalErrorHasOccurred;
		}
		return returnValue;
	}

	public int zz_Bootverify(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(59,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int zz_Montecarlo(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(71,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Chicorrect(int i)
	{
		int returnValue;
		try {
			returnValue=Module1.ReadNonNegativeInteger(61, i, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Fyckma()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(62, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Specran(int intbool_tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(63,intbool_tf);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Stores a bool rather than a GotFlags slot; any nonzero tf means true, and the method returns
	/// 0. zz_BootMoments and zz_ObservedInfo work the same way.
	/// </summary>
	public int zz_BootParameters(int tf)
	{
		int returnValue;

		try {
			gotflags_BootParameters=tf!=0 ? true : false;
			returnValue=0;
		}catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int zz_BootMoments(int tf)
	{
		int returnValue;

		try {
			gotflags_BootMoments=tf!=0 ? true : false;
			returnValue=0;
		}catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int zz_ObservedInfo(int tf)
	{
		int returnValue;

		try {
			gotflags_ObservedInfo=tf!=0 ? true : false;
			returnValue=0;
		}catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int MaximumLikelihood()
	{
		int returnValue;

		try {
			returnValue=Module1.SaveArgumentState(66, this);
			if (returnValue == 0) {
				glo_kftype = 0;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Irls()
	{
		int returnValue;

		try {
			returnValue=Module1.SaveArgumentState(68, this);
			if (returnValue == 0) {
				glo_kftype = 1;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int AsymptoticDistributionFree()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(69, this);
			if (returnValue == 0) {
				glo_kftype = 5;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Normalitycheck(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(70,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Bootadf(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(72,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Bootml(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(73,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Bootgls(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(74,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Bootsls(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(75,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Bootuls(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(76,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// A negative count turns slot 80 off through DollarYesOrNo. A count of 0 or more goes to
	/// ReadNonNegativeInteger, so 0 is stored as a value rather than treated as off.
	/// </summary>
	public int zz_Permute(int i)
	{
		int returnValue;

		try {
			if (i < 0) {
				returnValue=DollarYesOrNo(80, 0);
			} else {
				returnValue=Module1.ReadNonNegativeInteger(80, i, this);
				GC.KeepAlive(this);
			}
			return returnValue;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}

		return returnValue;
	}

	public int zz_Bootbs(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(81,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Values below 0.001, including 0 and negatives, switch slot 82 off, and any other value such
	/// as 90 is stored as the level. NeedMatrix stores 90 here when percentile bounds are requested
	/// and the slot is still unset. zz_Confidencebc does the same with slot 83.
	/// </summary>
	public int zz_Confidencepc(double x)
	{
		int returnValue;

		try {
			if (x < 0.001) {
				returnValue=DollarYesOrNo(82,0);
			} else {
				returnValue=Module1.ArgumentDouble(82, x,this);
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Confidencebc(double x)
	{
		int returnValue;
		try {
			if (x < 0.001) {
				returnValue=DollarYesOrNo(83,0);
			} else {
				returnValue=Module1.ArgumentDouble(83, x,this);
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// aString is stored in user_libname only after ArgumentString for slot 84 returns 0.
	/// </summary>
	public int zz_UserW(string aString)
	{
		int returnValue;

		try {
			returnValue=Module1.ArgumentString(84,this);
			if (returnValue==0) {
		   		user_libname = aString;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}

		return returnValue;
	}

	public int zz_Parmlist()
	{
		int returnValue;

		try {
			returnValue=Module1.SaveArgumentState(86,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Slots 87 and 88 exclude each other. A successful call here clears GotFlags[88] and
	/// zz_WlsoldW clears GotFlags[87], while both set glo_kftype to 6 and overwrite wls_filename.
	/// </summary>
	public int SetWlsNewFile(string aString)
	{
		int returnValue;
		try {
			returnValue=Module1.ArgumentString(87,this);
			if (returnValue==0) {
				glo_kftype = 6;
				wls_filename=aString;
				GotFlags[88] = 0;
			}
		} catch(QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_WlsoldW(string aString)
	{
		int returnValue;

		try {
			returnValue=Module1.ArgumentString(88,this);
			if (returnValue==0) {
				glo_kftype = 6;
				wls_filename=aString;
				GotFlags[87] = 0;
			}
		} catch(QError qe) {
			returnValue=UsualCatch(qe);
		}

		return returnValue;
	}

	public int zz_Wlsbootstrap( int i )
	{
		int returnValue;
		try {
			returnValue=Module1.ReadPositiveInteger(89, i, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Permutedetail(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(138,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Spreadsheet(int tf)
	{
		int returnValue;
		try {
			returnValue=DollarYesOrNo(141,tf);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int zz_Missing()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(60, this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
		}
		return returnValue;
	}

	/// <summary>
	/// Builds both baselines and, in one case, fills in their fit numbers from preset values. The
	/// saturated and independence models are both created between the make_all_unbiassed and
	/// make_all_biassed calls. Slot 23, the one zz_Nonpositive sets, chooses plain model_create
	/// models over saturate and null_models.
	/// </summary>
	public int FitDefaultModels()
	{
		model m;
		int returnValue;
		try {
			//figure out the saturated model and the
			//independence model
			if (GotFlags[23]!=0) {
				saturated_model=Module1.model_create(ClassLibrary1.Rr.Xr("710_Saturated model"),this);
			} else {
				saturated_model=Module1.saturate(ClassLibrary1.Rr.Xr("710_Saturated model"), this);
			}
			Module1.make_all_unbiassed(this);
			if (GotFlags[23]!=0) {
				null_model=Module1.model_create(ClassLibrary1.Rr.Xr("727_Independence model"),this);
			} else {
				null_model=Module1.null_models(this);
			}
			Module1.make_all_biassed(this);
			// Fit numbers are set here only when slot 60 (the slot zz_Missing saves) is on and
			// SaturatedOK agrees. The saturated model then gets df 0 and fit 0, and the
			// independence model's df and fit are differences taken against it.
			if (GotFlags[60]!=0 && Module1.SaturatedOK(this)) {
				saturated_model.nparams=Module1.SaturatedNparams(this);
				saturated_model.ndf=0;
				saturated_model.FitValue=0.0;
				if (Module1.IndependenceOK(this)) {
					null_model.nparams=Module1.IndependenceNparams(this);
					{
						// Example: 20 saturated parameters and 8 independence parameters give df
						// 12, and fits of 150 and 30 give FitValue 120, so the probability is
						// ChiSquareCdf(120, 12). With df 0 or below, the probability is set to
						// -1.0.
						int ll=Module1.SaturatedNparams(this)-Module1.IndependenceNparams(this);
						null_model.ndf=ll;
					}
					null_model.FitValue=Module1.IndependenceFit(this)-Module1.SaturatedFit(this);
					m=null_model;
					{
						int df;
						df=m.ndf;
						if (df>0) {
							null_model.probability=Module1.ChiSquareCdf(m.FitValue,df);
						} else {
							m.probability= -1.0;
						}
					}
				}
			}

			returnValue=0;

		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int IsIdentified()
	{
		return glo_ModelIsIdentified;
	}

	/// <summary>
	/// When needmo is nonzero, one entry of the group's variable list is left out of the reported
	/// count, so nv 6 gives 5. NObservedVariablesInModel makes the same adjustment to nobsvm.
	/// </summary>
	public int NumberOfVariables(int GroupNumber)
	{
		group_record theGroup;
		int returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup==null) {
				throw new QError(2,ClassLibrary1.Rr.Xr("664_There is no group with this group number."),XmlOutput);
			}
			if (theGroup.needmo!=0) {
				returnValue=theGroup.nv - 1;
			} else {
				returnValue=theGroup.nv;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Throws error 664 for an unknown group number, and sGroupName is written only on success.
	/// </summary>
	public int GetGroupNameW(int GroupNumber,ref string sGroupName)
	{
		group_record theGroup;
		int returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup==null) {
				throw new QError(2,ClassLibrary1.Rr.Xr("664_There is no group with this group number."),XmlOutput);
			}
		   	sGroupName=theGroup.name;
		   	returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
   	}

	/// <summary>
	/// VariableNumber is 1-based. When needmo is nonzero it is shifted up by one, so number 1 reads
	/// VariableVector[1] and entry 0 is never returned; when needmo is zero, number 1 reads
	/// VariableVector[0].
	/// </summary>
	public unsafe int VariableNameW(int VariableNumber,int GroupNumber,ref string sVname)
	{
		group_record theGroup;
		int returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup==null) {
				throw new QError(2,ClassLibrary1.Rr.Xr("664_There is no group with this group number."),XmlOutput);
			}
			if (theGroup.needmo!= 0) {
				VariableNumber=VariableNumber+ 1;
			}
			sVname=new string(theGroup.VariableVector[VariableNumber-1].cname());
			returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Any nonzero position returned by chrls1Variables counts as found and yields 1, and 0 yields
	/// 0.
	/// </summary>
	public int IsModelVariableW(string sVariableName,int GroupNumber)
	{
		int returnValue;
		group_record theGroup;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup==null) {
				throw new QError(2,ClassLibrary1.Rr.Xr("664_There is no group with this group number."),XmlOutput);
			}

			if (Module1.chrls1Variables(sVariableName,theGroup.VariableVector) == 0)
			{
			   returnValue=0;
			}
			else {
		   		returnValue=1;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int VariableNumberW(string sVariableName,int GroupNumber)
	{
		int theAnswer;
		group_record theGroup;
		int returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup==null) {
				throw new QError(2,ClassLibrary1.Rr.Xr("664_There is no group with this group number."),XmlOutput);
			}

			// The position from chrls1Variables is shifted down by one when needmo is set, which
			// undoes VariableNameW's shift: a name at position 3 is reported as 2. A lookup result
			// of 0 with needmo set comes back as -1.
			theAnswer=Module1.chrls1Variables(sVariableName,theGroup.VariableVector);
			if (theGroup.needmo!=0) {
				theAnswer=theAnswer - 1;
			}
			returnValue=theAnswer;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// df is checked for a positive value first. On failure, the QError level is returned in place
	/// of the probability.
	/// </summary>
	public double ChiSquareProbability(double ChiSquare,double df)
	{
		double returnValue;

		try {
			Module1.CheckPositiveValue(df,ClassLibrary1.Rr.Xr("673_Degrees of freedom"),this);
			returnValue=Module1.ChiSquareCdf(ChiSquare,df);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public static double DareaExposed(double x)
	{
		return Module1.darea(x);
	}

	public unsafe double Ranf()
	{
		// The value comes from the Wichmann-Hill generator whose state wichmanRNG points to.
		double theAnswer=Module1.WichmannHillUniform(wichmanRNG);
		GC.KeepAlive(this);
		return theAnswer;
	}

	public int ntheta()
	{
		return glo_ntheta;
	}

	public int nconst()
	{
		return glo_nconst;
	}

	public int npath(int GroupNumber)
	{
		int returnValue;
		try {
			returnValue=Module1.GroupRecordFromGroupNumber(GroupNumber,this).npath;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int CovarianceCount(int GroupNumber)
	{
		int returnValue;
		try {
			returnValue=Module1.GroupRecordFromGroupNumber(GroupNumber,this).ncov;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int needmo(int GroupNumber)
	{
		int returnValue;
		try {
			returnValue=Module1.GroupRecordFromGroupNumber(GroupNumber,this).needmo;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Returns 2 once CovPart1 has recorded a fatal error, and 0 otherwise, whether use_dde is set
	/// or not.
	/// </summary>
	public int TutorInitialize()
	{
		int returnValue;
		int hasFatalErrorOccurred;
		try {
		   	hasFatalErrorOccurred=FatalErrorHasOccurred();
		   	if (hasFatalErrorOccurred!=0) {
				returnValue=hasFatalErrorOccurred;
				return returnValue;
			}
			if (use_dde==0) {
				returnValue=0;
				return returnValue;
			}
			returnValue=0;
		} catch (QError qe) {
		   returnValue=UsualCatch(qe);
		   return returnValue;
		}
		return returnValue;
	}

	public void TutorAbort()
	{
		// TutorAbort, TutorAbortModel and Stop pass the codes 22, 21 and 1 to
		// set_windows_kbd_stop.
		Module1.set_windows_kbd_stop(22);
		GC.KeepAlive(this);
	}


	public void TutorAbortModel(int xNextModelIndex)
	{
		Module1.set_windows_kbd_stop(21);
		GC.KeepAlive(this);
	}

	public int Admissible()
	{
		int returnValue;

		try {
			returnValue=MostRecentModel_AdmissResult;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}


	public int Stable()
	{
		int returnValue;

		try {
			returnValue=MostRecentModel_StabilityResult;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}


	/// <summary>
	/// Read and clear: returns the group's flag and resets it to 0, so a second call returns 0
	/// until the flag is set again. The two methods below behave the same way for their own flags.
	/// </summary>
	public int CouldntComputeImpliedCorrelation(int GroupNumber)
	{
		group_record theGroup;
		int returnValue;

		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			int a=theGroup.CouldntComputeImpliedCorrelation;
			theGroup.CouldntComputeImpliedCorrelation=0;
			returnValue=a;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int CouldntComputeAllImpliedCorrelation(int GroupNumber)
	{
		group_record theGroup;
		int returnValue;

		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			int a=theGroup.CouldntComputeAllImpliedCorrelation;
			theGroup.CouldntComputeAllImpliedCorrelation=0;
			returnValue=a;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int CouldntComputeStandardizedEffect(int GroupNumber)
	{
		group_record theGroup;
		int returnValue;

		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			int a=theGroup.CouldntComputeStandardizedEffect;
			theGroup.CouldntComputeStandardizedEffect=0;
			returnValue=a;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public double MinimumDiscrepancy()
	{
		double returnValue;
		try {
			returnValue=MostRecentModel.FitValue;
		}catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// FitDefaultModels sets this value, and it is 0.0 when its preset branch ran.
	/// </summary>
	public double CMinSaturated()
	{
		double returnValue;
		try {
			returnValue=saturated_model.FitValue;
		}catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public double CMinNull()
	{
		double returnValue;
		try {
			returnValue=null_model.FitValue;
		}catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public double detsuf()
	{
		double returnValue;
		try {
			returnValue=detsuc_detsuf;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int ParameterTotal()
	{
		int returnValue;
		try {
			returnValue=MostRecentModel.nparams;
		} catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int DegreesOfFreedom()
	{
		return MostRecentModel.ndf;
	}

	public double Probability()
	{
		return MostRecentModel.probability;
	}

	public double Noncentrality()
	{
		return MostRecentModel.noncentrality;
	}

	public double ncplo()
	{
		return MostRecentModel.noncentrality_lo;
	}

	public double NoncentralityHigh()
	{
		return MostRecentModel.noncentrality_hi;
	}


	/// <summary>
	/// When ShouldReportNoncentrality says no, or the model has 0 degrees of freedom (which would
	/// divide by zero), this raises a level 1 QError and returns 1.0. Otherwise noncentrality is
	/// recomputed and the result is sqrt(ncp / CountFreeDataPoints / df): ncp 12, 200 free data
	/// points and df 10 give sqrt(0.006), about 0.0775.
	/// </summary>
	public double rmsea()
	{
		model MostRecent;
		double returnValue;

		try {
			if (Module1.ShouldReportNoncentrality(this)!=0) {
				MostRecent=MostRecentModel;
				if (MostRecent.ndf!=0) {
					Module1.ComputeNoncentrality(MostRecent);
					//The population error is the noncentrality of the
					//fitted model, converted to population units.
					returnValue=Math.Sqrt(MostRecentModel.noncentrality/Module1.CountFreeDataPoints(this)/MostRecentModel.ndf);
					GC.KeepAlive(this);
					return returnValue;
				}
			}
			throw new QError(1,ClassLibrary1.Rr.Xr("714_RMSEA is not defined."),XmlOutput);

		}catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
	}

	/// <summary>
	/// Same as rmsea, with noncentrality_lo in the numerator.
	/// </summary>
	public double rmsealo()
	{
		model MostRecent;
		double returnValue;

		try {
			if (Module1.ShouldReportNoncentrality(this)!=0) {
				MostRecent=MostRecentModel;
				if (MostRecent.ndf!=0) {
					Module1.ComputeNoncentrality(MostRecent);
					//The population error is the noncentrality of the
					//fitted model, converted to population units.
					returnValue=Math.Sqrt(MostRecentModel.noncentrality_lo/Module1.CountFreeDataPoints(this)/MostRecentModel.ndf);
					GC.KeepAlive(this);
					return returnValue;
				}
			}
			throw new QError(1,ClassLibrary1.Rr.Xr("714_RMSEA is not defined."),XmlOutput);
		}catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
	}

	/// <summary>
	/// Same as rmsea, with noncentrality_hi in the numerator.
	/// </summary>
	public double rmseahi()
	{
		model MostRecent;
		double returnValue;

		try {
			if (Module1.ShouldReportNoncentrality(this)!=0) {
				MostRecent=MostRecentModel;
				if (MostRecent.ndf!=0) {
					Module1.ComputeNoncentrality(MostRecent);
					//The population error is the noncentrality of the
					//fitted model, converted to population units.
					returnValue=Math.Sqrt(MostRecentModel.noncentrality_hi/Module1.CountFreeDataPoints(this)/MostRecentModel.ndf);
					GC.KeepAlive(this);
					return returnValue;
				}
			}
			throw new QError(1,ClassLibrary1.Rr.Xr("714_RMSEA is not defined."),XmlOutput);

		}catch(QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
	}

	/// <summary>
	/// Passes the model's fit value and df, plus a third argument computed as CountFreeDataPoints
	/// times 0.0025 times df, for example 200 * 0.0025 * 10 = 5. Unlike the RMSEA methods, it does
	/// not call ComputeNoncentrality first. A df of 0 raises error 715 at level 1.
	/// </summary>
	public double pclose()
	{
		model MostRecent;
		int df;
		double returnValue;

		try {
			if (Module1.ShouldReportNoncentrality(this)!=0) {
				df=MostRecentModel.ndf;
				if (df!=0) {
					MostRecent=MostRecentModel;
					returnValue=Module1.practicalChinRightTail(MostRecent.FitValue,
															   MostRecent.ndf,
															   Module1.CountFreeDataPoints(this)*0.0025*df);
					GC.KeepAlive(this);
					return returnValue;
				}
			}
			throw new QError(1,ClassLibrary1.Rr.Xr("715_pclose is not defined."),XmlOutput);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
	}

	public int ParameterNumberW(string sParameterName)
	{
		int returnValue;
		try {
			if (!ParameterLabelToIndex.ContainsKey(sParameterName.ToLower())) {
				 throw new QError(1, ClassLibrary1.Su.Macro(
					ClassLibrary1.Rr.Xr("716_There is no parameter called '%1'."), sParameterName),XmlOutput);
			}
			returnValue=ParameterLabelToIndex[sParameterName.ToLower()];
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int NumberOfParameters()
	{
		return glo_ntheta;
	}

	/// <summary>
	/// Valid numbers run from 1 to glo_ntheta inclusive. 0 or glo_ntheta+1 raise a level 1 QError
	/// and leave sVname unchanged.
	/// </summary>
	public int ParameterNameW(int ParameterNumber, ref string sVname)
	{
		int returnValue;
		try {
			if (ParameterNumber < 1 || ParameterNumber > glo_ntheta) {
				throw new QError(1, ClassLibrary1.Su.Macro(
					ClassLibrary1.Rr.Xr("717_%1 is not a valid parameter number."), ParameterNumber),XmlOutput);
			} else {
		   		sVname= Module1.parnam(ParameterNumber,this);
		   		returnValue=0;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// A matrix with zero rows and zero columns counts as not yet produced and raises error 719.
	/// The ref outputs are written only after both checks pass, so on failure they keep the
	/// caller's values.
	/// </summary>
	public int GetShape(int GroupNumber,int MatrixNumber, ref int shape,ref int nrows,ref int ncolumns)
	{
		CArchivedMatrix ma;
		int returnValue;
		group_record theGroup;

		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup==null) {
				throw new QError(1,ClassLibrary1.Rr.Xr("718_There is no such group."),XmlOutput);
			}
			ma=theGroup.marcher.GetMatrix(MatrixNumber);
			if (ma.m_nrows==0 && ma.m_ncolumns==0) {
				throw new QError(1,ClassLibrary1.Rr.Xr("719_This matrix is not available. Be sure to use the NeedEstimates method."),XmlOutput);
			}

			shape=ma.m_shape;
			nrows=ma.m_nrows;
			ncolumns=ma.m_ncolumns;

			returnValue=0;
		} catch (QError qe) {
			returnValue = UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Works in two independent steps. First, the kind of contents may set bootstrap-related slots,
	/// but only where they are still unset. Then the matrix number switches on the output slots
	/// that produce that matrix. Numbers follow MatrixNames: 14, sample correlations, turns on
	/// slots 24 and 32, while unlisted numbers such as 16 to 18 leave GotFlags alone.
	/// </summary>
	public int NeedMatrix(int MatrixNumber,CMatrixArchiver.xxtype MatrixContents)
	{
		int returnValue;
		try {
			CMatrixArchiver theMarcher=first_group?.marcher;
			switch(MatrixContents) {
				case CMatrixArchiver.xxtype.MC_STANDARDERRORS:
					//used to trigger bootstrap
					Module1.SetCommandValueIfUnset(42,1000,this);
					break;
				// Percentile bounds need slot 42 and a default level of 90 in slot 82, the slot
				// zz_Confidencepc writes. Bias-corrected bounds use slot 83, the slot
				// zz_Confidencebc writes.
				case CMatrixArchiver.xxtype.MC_PCLOWERBOUNDS:
				case CMatrixArchiver.xxtype.MC_PCUPPERBOUNDS:
					Module1.SetCommandValueIfUnset(42,1000,this);
					Module1.SetCommandValueIfUnset(82,90,this);
					break;
				case CMatrixArchiver.xxtype.MC_BCLOWERBOUNDS:
				case CMatrixArchiver.xxtype.MC_BCUPPERBOUNDS:
					Module1.SetCommandValueIfUnset(42,1000,this);
					Module1.SetCommandValueIfUnset(83,90,this);
					break;
				default:
					break;
   			}
			switch (MatrixNumber) {
			// Each case reuses the slot of the matching yes/no setter: 32 zz_Standardized, 47
			// SmcOutput, 51 zz_Totaleffects, 55 zz_Factorscores, 50 zz_Allimpliedmoments, 33
			// zz_Impliedmoments and 24 zz_Samplemoments. Correlation and standardized-effect
			// matrices also turn on 32.
			case 2:
				GotFlags[32]=1;
				break;
			case 3:
				GotFlags[32]=1;
				break;
			case 4:
				GotFlags[47]=1;
				break;
			case 5:
				GotFlags[51]=1;
				break;
			case 6:
				GotFlags[55]=1;
				break;
			case 7:
				GotFlags[50]=1;
				break;
			case 8:
				GotFlags[50]=1;
				GotFlags[32]=1;
				break;
			case 9:
				GotFlags[50]=1;
				break;
			case 10:
				GotFlags[33]=1;
				break;
			case 11:
				GotFlags[33]=1;
				GotFlags[32]=1;
				break;
			case 12:
				GotFlags[33]=1;
				break;
			case 13:
				GotFlags[24]=1;
				break;
			case 14:
				GotFlags[24]=1;
				GotFlags[32]=1;
				break;
			case 15:
				GotFlags[24]=1;
				break;
			case 19:
			case 20:
				GotFlags[51]=1;
				break;
			case 21:
			case 22:
			case 23:
				GotFlags[32]=1;
				GotFlags[51]=1;
				break;
			}
			returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// MC_ESTIMATES falls into NeedMatrix's default branch, which is why slot 42 is defaulted to
	/// 1000 here instead. NeedMatrix handles its own QErrors internally.
	/// </summary>
	public void NeedBootSampleEstimates(int MatrixNumber)
	{
		try {
			NeedMatrix(MatrixNumber,CMatrixArchiver.xxtype.MC_ESTIMATES);
			Module1.SetCommandValueIfUnset(42,1000,this);
			gotflags_BootSampleEstimates=true;
		} catch (QError qe) {
			UsualCatch(qe);
		}
		GC.KeepAlive(this);
	}

	public unsafe double GetSampleCovariance(int GroupNumber,int i,int j)
	{
		group_record theGroup;
		double returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			returnValue=Module1.CovFromMom(theGroup.needmo,theGroup.scov,i,j);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public unsafe double GetSampleMean(int GroupNumber,int i)
	{
		group_record theGroup;
		double returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			returnValue=Module1.MeanFromMom(theGroup.needmo,theGroup.scov,i);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
		}
		return returnValue;
	}

	public int NObservedVariablesInModel(int GroupNumber)
	{
		group_record theGroup;
		int returnValue;

		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			if (theGroup.needmo!=0) {
				returnValue=theGroup.nobsvm - 1;
			} else {
				returnValue=theGroup.nobsvm;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Covariances and Means are caller-owned buffers that CovariancesAndMeansFromMoments fills for
	/// this group.
	/// </summary>
	public unsafe int GetSampleMoments(int GroupNumber,double *Covariances,double *Means)
	{
		group_record theGroup;

		int returnValue;
		try {
			theGroup=Module1.GroupRecordFromGroupNumber(GroupNumber,this);
			returnValue=Module1.CovariancesAndMeansFromMoments(theGroup.needmo,theGroup.nv,theGroup.scov,Covariances,Means,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// This fits models in list order, starting at first_model. The loop stops at the first
	/// saturated or independence model, so models linked after either one are never reached here.
	/// Each fitted model becomes MostRecentModel before FitAndReportModel runs, which is what the result queries
	/// read afterwards.
	/// </summary>
	public unsafe int FitAllModels(FBootUserCallBack_InitializeDelegate BootUserCallBack_Initialize,
								   FBootUserCallBack_CalculateEstimandDelegate BootUserCallBack_CalculateEstimand,
								   FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel,
								   F_PassValueDelegate passValue)
	{
		model CMMod;
		int returnValue;

		try {
			returnValue=0;
			CMMod=null;
			CMMod=first_model;
			while (CMMod!=null && CMMod!=saturated_model && CMMod!=null_model ) {
				MostRecentModel=CMMod;

				returnValue=Module1.FitAndReportModel(CMMod,nth_baseline,ParameterVectorBaseline,theta_L_ForEngine,th_baseline,int_baseline,BootUserCallBack_Initialize,BootUserCallBack_CalculateEstimand,BootUserCallBack_EstimandLabel,passValue,this);

				//If the bootstrap decides to halt (perhaps because the input data file
				//was not found) return immediately to the user
				if (returnValue==7 || returnValue==5) {
					break;
		   		} else {
					// A keyboard stop check that returns 2, or a fit code of 22, also ends the
					// loop.
					if (Module1.ZenraraKbdCheck()==2 || returnValue==22){
						break;
					}
					CMMod=CMMod.next;
				}
			}
			// The last fit code is negated, so a normal finish of 0 stays 0 and code 7 comes back
			// as -7.
			returnValue= -returnValue;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public void ClosePunchPoint()
	{
		Module1.NonpublicClosePunchPoint(this);
		GC.KeepAlive(this);
	}


	public void AddGlobalNote(string aString,int HelpID)
	{
		XmlOutput.GlobalNote(aString,HelpID);
	}

	public void groupnote(string aString)
	{
		XmlOutput.GroupNote(aString,0);
	}

	public void SetStudentMaxima(int newMaxVar,int newMaxParam)
	{
		StudentMaxVar=newMaxVar;
		StudentMaxParam=newMaxParam;
	}

	/// <summary>
	/// ModelNumber is 1-based and counts only non-baseline models in list order: for the list A,
	/// saturated, B, number 2 fits B. Running off the end of the list raises error 713 at level 1,
	/// which is also where 0 or a negative number ends up.
	/// </summary>
	public unsafe int FitModelByNumber(int ModelNumber,FBootUserCallBack_InitializeDelegate BootUserCallBack_Initialize,FBootUserCallBack_CalculateEstimandDelegate BootUserCallBack_CalculateEstimand,FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel,F_PassValueDelegate passValue)
	{
		model CMMod;
		int modelCounter;
		int returnValue;
		try {
			CMMod=null;
			modelCounter=0;
			CMMod=first_model;
			while(true) {
				if (CMMod==null) {
					throw new QError(1,ClassLibrary1.Rr.Xr("713_There is no model with this number."),XmlOutput);
				}
				if (CMMod!=saturated_model && CMMod!=null_model) {
					modelCounter=modelCounter+1;
					if (modelCounter == ModelNumber) {
						MostRecentModel=CMMod;
						returnValue= -Module1.FitAndReportModel(CMMod,nth_baseline,ParameterVectorBaseline,theta_L_ForEngine,th_baseline,int_baseline,BootUserCallBack_Initialize,BootUserCallBack_CalculateEstimand,BootUserCallBack_EstimandLabel,passValue,this);
						break;
					}
				}

				CMMod=CMMod.next;
			}
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// The name match ignores case (ordinal comparison) and skips the two baseline models. The
	/// first match wins. Unlike the other Fit methods, this one has no catch, so QErrors from FitAndReportModel
	/// and the no-match error 712 propagate to the caller.
	/// </summary>
	public unsafe int FitModelByNameW(string sModelName,FBootUserCallBack_InitializeDelegate BootUserCallBack_Initialize,FBootUserCallBack_CalculateEstimandDelegate BootUserCallBack_CalculateEstimand,FBootUserCallBack_EstimandLabelDelegate BootUserCallBack_EstimandLabel,F_PassValueDelegate passValue)
	{
		model CMMod;
		int returnValue;

		CMMod=first_model;
		while (CMMod!=null) {
			if (CMMod!=saturated_model && CMMod!=null_model && String.Equals(CMMod.name, sModelName, StringComparison.OrdinalIgnoreCase)) {
				MostRecentModel=CMMod;
				returnValue= -Module1.FitAndReportModel(CMMod,nth_baseline,ParameterVectorBaseline,theta_L_ForEngine,th_baseline,int_baseline,BootUserCallBack_Initialize,BootUserCallBack_CalculateEstimand,BootUserCallBack_EstimandLabel,passValue,this);
				return returnValue;
			}
			CMMod=CMMod.next;
		}
		throw new QError(1,ClassLibrary1.Rr.Xr("712_There is no model with this name."),XmlOutput);
	}

	/// <summary>
	/// Starts a run, or skips it entirely and returns 2 once a fatal error has been recorded. A
	/// QError here moves EngineState to fatal, so later CovPart1 and TutorInitialize calls return 2
	/// without doing anything.
	/// </summary>
	public unsafe int CovPart1()
	{
		int returnValue=FatalErrorHasOccurred();
		try {
			if (returnValue==0) {
				punch_point=null;
				TimeAtAbsoluteStart=Module1.second();
				Module1.clkini(this);
				Module1.start_clock(2,this);
			}
		} catch (QError qe) {
			EngineState=StateFatalErrorHasOccurred;
			SetQErrorDescription(qe.ShowReason);
			returnValue=qe.QErrorLevel;
		}
		return returnValue;
	}

	/// <summary>
	/// ReadPositiveInteger records slot 2 first. If it throws, neither parse1_nsamp nor the
	/// N-of-one flag changes, and the error is only recorded because the method is void.
	/// </summary>
	public void SamplesizeCommand(int i)
	{
		try {
			Module1.ReadPositiveInteger(2,i,this);
			if (i==1) {
				parse1_AnyGroupsWithNOfOneYet=1;
			}
			parse1_nsamp=i;
		} catch (QError qe) {
			UsualCatch(qe);
		}
		GC.KeepAlive(this);
	}

	public int Covariances()
	{
		int returnValue;

		try {
			returnValue=Module1.SaveArgumentState(3,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int Correlations()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(4,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int Means()
	{
		int returnValue;
		try {
			returnValue=Module1.SaveArgumentState(5,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int StandarddeviationsCommand()
	{
		int returnValue;

		try {
			returnValue=Module1.SaveArgumentState(6,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int RawdataCommand()
	{
		int returnValue;

		try {
			returnValue=Module1.SaveArgumentState(7,this);
			GC.KeepAlive(this);
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Adds a Title section under the global summary node, holding one tab-indexed line with
	/// aString.
	/// </summary>
	public void ShowTitleW(string aString)
	{
		System.Xml.XmlElement e = XmlOutput.packager.StartSection(XmlOutput.Xml_GlobalSummaryNode(),
														   "",
														   ClassLibrary1.Rr.Xr("348_Title"),
														   "same",
														   348);
		XmlOutput.packager.AddTabIndex(XmlOutput.packager.AddLine(e,aString,0));
	}

	/// <summary>
	/// These forwarders read and write the error state kept in XmlOutput, which is where UsualCatch
	/// stores the reason text.
	/// </summary>
	public string GetQErrorDescription()
	{
		return XmlOutput.GetQErrorDescription();
	}

	public int GetQErrorNumber()
	{
		return XmlOutput.GetQErrorNumber();
	}

	public int GetQErrorLevel()
	{
		return XmlOutput.GetQErrorLevel();
	}

	public void InitializeQErrorLevel()
	{
		XmlOutput.InitializeQErrorLevel();
	}

	public void SetQErrorLevel(int i)
	{
		XmlOutput.SetQErrorLevel(i);
	}

	public void SetQErrorNumber(int i)
	{
		XmlOutput.SetQErrorNumber(i);
	}

	public void SetQErrorDescription(string Message)
	{
		XmlOutput.SetQErrorDescription(Message);
	}

	/// <summary>
	/// Stores the QError's reason text through XmlOutput and returns its level. Callers return that
	/// level as their own result, converted to double in the double-valued methods.
	/// </summary>
	public int UsualCatch(QError qe)
	{
		SetQErrorDescription(qe.ShowReason);
		return qe.QErrorLevel;
	}

	public void RunningLab(int tf)
	{
		use_dde=tf;
	}

	public void Stop()
	{
		try {
			Module1.set_windows_kbd_stop(1);
		} catch (QError qe) {
			UsualCatch(qe);
		}
		GC.KeepAlive(this);
	}

	public void SuppressOutput()
	{
		XmlOutput.Xml_SuppressOutput();
	}


	public void SkipStandardizedImpliedMomentsMethod(int tf)
	{
		if (tf==0) {
			SkipStandardizedImpliedMoments=false;
		} else {
			SkipStandardizedImpliedMoments=true;
		}
	}

	public void testit(string message)
	{
		System.Windows.Forms.MessageBox.Show("From mmane.cpp");
	}

	public int BootGetNobsvm()
	{
		//Also see NObservedVariablesInModel
		int theAnswer=Module1.GetExportCurrentGroup(this).nobsvm;
		GC.KeepAlive(this);
		return theAnswer;
	}

	/// <summary>
	/// Any nonzero argument becomes true; GenerateDefaultCovariances and GenerateDefaultVariances
	/// likewise turn any nonzero tf into 1.
	/// </summary>
	public void NewtResume(int intbool_x)
	{
		int i=(intbool_x==0 ? 0 : 1);
		bNewtResume= (i!=0);
	}

	public int GenerateDefaultCovariances(int tf)
	{
		int returnValue;

		try {
			int i=(tf==0 ? 0 : 1);
			prep_GenerateDefaultCovariances=i;
			returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	public int GenerateDefaultVariances(int tf)
	{
		int returnValue;
		try {
			int i=(tf==0 ? 0 : 1);
			prep_GenerateDefaultVariances=i;
			returnValue=0;
		} catch (QError qe) {
			returnValue=UsualCatch(qe);
			return returnValue;
		}
		return returnValue;
	}

	/// <summary>
	/// Stores a preset saturated fit and whether it may be used, where any nonzero intbool_OK means
	/// true. SetIndependenceFit does the same for the independence model.
	/// </summary>
	public void SetSaturatedFit(int intbool_OK,double Fit)
	{
		try {
			int i=(intbool_OK==0 ? 0 : 1);
 			PresetDefaultModelFits_SaturatedOK= (i!=0);
			PresetDefaultModelFits_SaturatedFit=Fit;
		} catch (QError qe) {
			UsualCatch(qe);
		}
	}

	public void SetIndependenceFit(int intbool_OK,double Fit)
	{
		try {
			int i=(intbool_OK==0 ? 0 : 1);
			PresetDefaultModelFits_IndependenceOK= (i!=0);
			PresetDefaultModelFits_IndependenceFit=Fit;
		} catch (QError qe) {
			UsualCatch(qe);
		}
	}


	public void setMtestEpsmt(double x)
	{
		mtest_epsmt=x;
	}

	public void setMtestDeltmt(double x)
	{
		mtest_deltmt=x;
	}


	/// <summary>
	/// Runs only one of the two helpers: DisposeManaged when disposing is true, and
	/// DisposeUnmanaged otherwise. MarshalAs U1 marshals the bool as a single byte.
	/// </summary>
	protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
										  bool disposing)
	{
		if (disposing!=false) {
			DisposeManaged();
		} else {
			DisposeUnmanaged();
		}
	}

	/// <summary>
	/// OneMoreIteration and the Fit methods pass this callback unchanged to Module1.
	/// </summary>
	public delegate int F_PassValueDelegate(int ICode,
											int IGroup,
											int Row,
											int Column,
											double Value);

	/// <summary>
	/// The three bootstrap callbacks are not called in this class; the Fit methods only forward
	/// them to FitAndReportModel.
	/// </summary>
	public delegate int FBootUserCallBack_InitializeDelegate(ref int nRows,
															 ref int nColumns);

	public delegate int FBootUserCallBack_CalculateEstimandDelegate(int groupNumber,
																	int bootstrapSampleNumber,
																	int countEstimands);

	public delegate int FBootUserCallBack_EstimandLabelDelegate(int selectMatrixElementRowColumn,
																int estimandIndex1,
																int charIndex0,
																int groupNumber1);

	/// <summary>
	/// Calls Dispose(true) and then GC.SuppressFinalize, so only DisposeManaged runs on this path.
	/// </summary>
	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}
}
