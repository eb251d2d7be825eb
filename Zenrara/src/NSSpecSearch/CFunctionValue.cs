/*
 * Records one fit result for a subset of optional parameters and ranks results against each other.
 * Evaluate packs the subset, turns it into constraints for each graphics model, fits the current
 * model through the shared gSem engine and stores its status, value, probability, admissibility
 * and stability. GrossBadness and BetterThan then order results, and InitAsBest and InitAsWorst
 * seed comparisons.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using ClassLibrary1;
using static Zenrara.NSSpecSearch.ModSpecSearch;
using static Zenrara.NSSpecSearch.BranchBound;
using static SyleLia.ZenraraEngine;

namespace Zenrara.NSSpecSearch
{
	internal class CFunctionValue
	{
		/// <summary>
		/// Zero means a successful fit; any other value, such as -6 for negative degrees of freedom
		/// or -999 before evaluation, marks the result undefined.
		/// </summary>
		public int y_Status;
        public double y_Value;
        public bool y_Admissible;
        public bool y_Stable;
        public double y_P;
        public string y_PackedSubset;
        public int y_NParameters;

        // Graphics model with respect to which these different fit indicators have
        // been calculated
        public int GraphicsModelNumber;

		public void InitAsBest() // foundfirst initial case for local opt algs
		{
			y_Status = 0;
            // Status 0 with a near-minimal value, so hardly any defined result beats it.
            y_Value = -1e307;
            y_Admissible = true;
            y_Stable = true;
            y_P = 1.0;
            y_PackedSubset = "";
            y_NParameters = 0;
		}

		public void InitAsWorst() // less than 1st initial case
		{
			// Status -1 makes it undefined (badness 3), so any defined result beats it.
			y_Status = -1;
            y_Value = 1e307;
            y_Admissible = false;
            y_Stable = false;
            y_P = 0.0;
            y_PackedSubset = "";
            y_NParameters = 0;
		}

		public int GrossBadness()
		{
			// 0=admiss and stab;1=admiss or stab;2=neither admiss nor stab
			// 3=undefined
			int Result;
			if (!Defined())
			{
				Result = 3;
			}
			else
			{
                Result = 0;
                // A flag whose ignore box is checked adds nothing; e.g. inadmissible but stable,
                // nothing ignored, gives 1.
                if (!(DefaultIgnoreAdmiss == CheckState.Checked))
				{
					if (!y_Admissible)
					{
                        Result = checked(Result + 1);
					}
				}
				if (!(DefaultIgnoreStable == CheckState.Checked))
				{
					if (!y_Stable)
					{
                        Result = checked(Result + 1);
					}
				}
			}
			return Result;
		}

		public bool BetterThan(CFunctionValue F)
		{
			// if the F's are equal, FoundBetter = FALSE
			int SelfGB;
            int FGB;
            bool Result;
            SelfGB = GrossBadness();
			FGB = F.GrossBadness();
			if (SelfGB < FGB)
			{
				Result = true;
			}
			else if (SelfGB > FGB)
			{
				Result = false;
			}
			else
			{
				// Two undefined results never beat each other; otherwise the lower value wins, and
				// equal values give false.
				if (SelfGB == 3)
				{
					Result = false;
				}
				else
				{
					Result = y_Value < F.y_Value;
				}
			}
			return Result;
		}

		private bool Defined()
		{
			return y_Status == 0;
		}

		private string PackedSubset(int[] SubsetList, int N)
		{
			string Result = new string('\0', N);
			for (var I = 1; I <= N; I++)
			{
				Microsoft.VisualBasic.CompilerServices.StringType.MidStmtStr(ref Result, I, 1, Strings.Chr(SubsetList[I]).ToString());
			}
			return Result;
		}

		public void EvaluateBinaryFlags(SyleLia.ZenraraEngine Sem, bool[] b)
		{
			int[] IndexList = new int[checked(NOptional + 1)];
			int K = 0;
			// Gathers indices of false flags into a 1-based list, e.g. NOptional=3 with b[2], b[3]
			// false gives IndexList[1]=2, [2]=3, K=2.
			for (var i = 1; i <= NOptional; i++)
			{
				if (!b[i])
				{
                    K = checked(K + 1);
					IndexList[K] = i;
				}
			}
			Evaluate(Sem, IndexList, K);
		}

		public void Evaluate(SyleLia.ZenraraEngine Sem, int[] SubsetList, int K)
		{
			// Select and fit graphics model
			string PooledConstraints = "";
			y_PackedSubset = PackedSubset(SubsetList, K);
            g_NEvaluated = checked(g_NEvaluated + 1);
			MakeConstraintsFromSubsetList(ref PooledConstraints, SubsetList,
				K);
			// Every graphics model gets the pooled constraints, but only gCurrentGraphicsModel is
			// fitted below.
			for (var GM = 1; GM <= gNGraphicsModels; GM++)
				gSem.ReviseModel(gGraphicsModels[GM].Name,
								 new string[] { gGraphicsModels[GM].PooledConstraints(
									 PooledConstraints) });
			{
				var With6 = this;
				With6.GraphicsModelNumber = gCurrentGraphicsModel;
                // E.g. 10 non-optional, NOptional=3, K=2 gives 11 parameters; with 21 sample
                // moments DF is 10.
                With6.y_NParameters = checked(gGraphicsModels[gCurrentGraphicsModel].NonOptionalParameters + NOptional - K);
                int DF = checked(gNSampleMoments - y_NParameters);
                if (DF < 0)
				{
					With6.y_Status = -6;
				}
				else
				{
					With6.y_Status = gSem.FitModel(gCurrentGraphicsModel);
				}
				if (y_Status == 0)
				{
					With6.y_Value = gSem.Cmin();
					// With zero degrees of freedom y_P keeps its earlier value.
					if (DF > 0)
					{
						With6.y_P = ChiSquareProbability(y_Value, DF);
					}
					With6.y_Admissible = gSem.Admissible();
					With6.y_Stable = gSem.Stable();
				}
			}
		}

		private void Class_Initialize_Renamed()
		{
			y_Admissible = true;
            y_NParameters = 0;
            y_P = 0.0;
            y_Stable = true;
            y_Status = -999;
            y_Value = 0.0;
		}
		public CFunctionValue()
		{
			Class_Initialize_Renamed();
		}
	}
}
