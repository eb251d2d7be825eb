/*
 * Holds one sampler state: the parameter vector, its log posterior, and per-algorithm proposal
 * data (gradient, packed covariance, proposal mean). GetCandidateNextX draws a candidate into
 * another CPoint using the algorithm chosen by CMetropolisAlgorithmChooser. Random walk,
 * independence and Langevin return Undecided and leave the decision to the caller, with
 * LogRelProbProposalJumpTo and JumpToMe giving the proposal log densities. The Hamiltonian
 * variants run leapfrog steps and return Accept or Reject themselves. Every evaluation goes
 * through CalcLogPosterior, which hands the parameters to Module1.gSem, turns its fit into a log
 * likelihood and adds the log prior. Dimen must run first, and all points share Module1 globals
 * such as gNParam, the archives and the random source.
 */
using Zenrara.NSBayes;
using System;
using System.Windows.Forms;

namespace Zenrara.NSBayes
{
	
	/// <summary>
	/// Base-1 arrays have length gNParam + 1 with element 0 unused, and XBase1 is the current
	/// point. Each instance owns its arrays, and Clone copies values into the receiver's existing
	/// arrays, so both points must have been dimensioned for the same gNParam.
	/// </summary>
	internal class CPoint
	{
		// conventions:
		// base1 variables
		// x transpose form
		// normal-based
		private double[] XBase1;
		/// <summary>
		/// Holds the latest random-walk, independence or Langevin candidate, and each
		/// LogRelProbProposalJumpTo call overwrites it.
		/// </summary>
		private double[] WorkXPBase1; // workspace during OO operations

		// also in metro, sqrt sigma used in langevin
		private double[] GradZero; // zero base variable
		/// <summary>
		/// Packed lower triangle stored row by row with NN = n(n+1)/2 entries; for n = 3 the six
		/// values are ordered (0,0),(1,0),(1,1),(2,0),(2,1),(2,2).
		/// </summary>
		private double[] CovMatZero; // zero base variable

		// evaluate covariance matrices
		private int CovMatDefined; // 0/1/2

		// Operation 2: get current point
		private double[] MeanVecBase1;

		// current LogPosterior. Set when current point is obtained
		private double m_LogPosterior;
		/// <summary>
		/// Log likelihood from the last evaluation (-0.5 times the fit), or -1.79E+308 when
		/// evaluation failed; CopyToArchive stores it back on the -2·log scale.
		/// </summary>
		private double LogRelativeLikelihood;

		// Operation 3 store candidate covariance of proposal distribution
		// Needed if we need to normalize properly for
		// asymmetric proposals such as LANGEVIN

		private int RankOfCovMat;
		private double SqrDetOfCovMat;
		/// <summary>
		/// Determinant of the proposal covariance, kept as the square of the square-root factor's
		/// determinant and used in the Langevin log proposal density.
		/// </summary>
		private double DetOfCovMat;
		/// <summary>
		/// Length of CovMatZero, n(n+1)/2, set by Dimen; methods that declare a local NN hide this
		/// field.
		/// </summary>
		private int NN;

		// false for production runs
		// for convergence for individual parts of system
		// this can be set true.
		private static bool m_UseTestLikelihood = false;
		// ******************** INITIALIZATIONS **************************
		public void Clone(CPoint x)
		{
			// Copies element by element, so the two points share no arrays afterwards;
			// LogRelativeLikelihood and the test-notice flag keep the receiver's own values.
			NN = x.NN;
			for (int ipar = 0; ipar < Module1.gNParam; ipar++)
			{
				XBase1[ipar + 1] = x.XBase1[ipar + 1];
				WorkXPBase1[ipar + 1] = x.WorkXPBase1[ipar + 1];
				GradZero[ipar] = x.GradZero[ipar];
				MeanVecBase1[ipar + 1] = x.MeanVecBase1[ipar + 1];
			}
			for (int ind = 0; ind < NN; ind++)
			{
				CovMatZero[ind] = x.CovMatZero[ind];
			}
			CovMatDefined = x.CovMatDefined;
			m_LogPosterior = x.m_LogPosterior;
			RankOfCovMat = x.RankOfCovMat;
			SqrDetOfCovMat = x.SqrDetOfCovMat;
			DetOfCovMat = x.DetOfCovMat;
		}

		public void Dump()
		{
			for (int k = 1; k <= Module1.gNParam; k++)
			{
			}
		}

		public void Dimen()
		{
			// Must run after Module1.gNParam is set and before any other method; for example
			// gNParam = 4 gives NN = 10 and base-1 arrays of length 5.
			NN = ((Module1.gNParam) * (Module1.gNParam + 1)) / 2;
			XBase1 = new double[Module1.gNParam + 1];
			MeanVecBase1 = new double[Module1.gNParam + 1];
			GradZero = new double[Module1.gNParam];
			CovMatZero = new double[NN];
			WorkXPBase1 = new double[Module1.gNParam + 1];
		}

		// called from metropolis when a posterior set
		// is reconstructed from the archive
		internal void CopyFromArchive(int isampleB1)
		{
			// isampleB1 is a 1-based row, and the archive holds floats, so the restored point
			// carries only single precision before it is re-evaluated with derived values.
			for (int ip = 1; ip <= Module1.gNParam; ip++)
			{
				XBase1[ip] = Module1.XArchiveTpose0[isampleB1 - 1, ip - 1];
			}
			ReEvaluate(true);
		}
		public void ReInit(double[] xxB1, bool NeedDerived)
		{
			for (int k = 1; k <= Module1.gNParam; k++)
			{
				XBase1[k] = xxB1[k];
			}

			// Reset so the random-walk branch of GetLogRelativeLikelihood rebuilds its covariance
			// factor for the new point; ReEvaluate skips this reset.
			CovMatDefined = 0;

			CalcLogPosterior(XBase1, NeedDerived);
		}
		public void ReEvaluate(bool NeedDerived)
		{
			CalcLogPosterior(XBase1, NeedDerived);
		}
		// **************************** END INITIALIZATIONS ********************
		public CMetropolis.EnumAcceptOrReject GetCandidateNextX(CPoint NextPoint, bool NeedDerived)
		{
			CMetropolis.EnumAcceptOrReject AcceptOrReject = CMetropolis.EnumAcceptOrReject.Undecided;
			// With no parameters nothing is drawn and NextPoint is left as it was; algorithms
			// without a case here, such as ShrinkFromMean, also end with Undecided.
			if (Module1.gNParam > 0)
			{
				switch (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm())
				{
					case  CBayesPersist.ALG.Langevin:
					case CBayesPersist.ALG.SuperLangevin:
						AcceptOrReject = GetCandidateNextX_Langevin(NextPoint, NeedDerived);
						break;
					case CBayesPersist.ALG.RandomWalk:
						AcceptOrReject = GetCandidateNextX_RandomWalk(NextPoint, NeedDerived);
						break;
					case CBayesPersist.ALG.Independence:
						AcceptOrReject = GetCandidateNextX_Independence(NextPoint, NeedDerived);
						break;
					case CBayesPersist.ALG.Hamiltonian:
						AcceptOrReject = GetCandidateNextX_Hamiltonian(NextPoint, NeedDerived);
						break;
					case CBayesPersist.ALG.HamiltonianR:
						AcceptOrReject = GetCandidateNextX_HamiltonianRescaled(NextPoint, NeedDerived);
						break;
					case CBayesPersist.ALG.RandomWalkRescaled:
						AcceptOrReject = GetCandidateNextX_RandomWalkRescaled(NextPoint, NeedDerived);
						break;
				}
			}
			return AcceptOrReject;
		}

		private CMetropolis.EnumAcceptOrReject GetCandidateNextX_Langevin(CPoint NextPoint, bool NeedDerived)
		{
			double d2 = 0;

			// The random-vector routine works on zero-based arrays, so both arrays are shifted
			// down for the call and shifted back after it. The candidate is drawn around
			// MeanVecBase1 using CovMatZero as prepared by this point's last Langevin evaluation.
			Module1.ShiftDownInPlace(WorkXPBase1);
			Module1.ShiftDownInPlace(MeanVecBase1);
			Module1.ARand.InstantRandomVectorEx(Module1.gNParam, WorkXPBase1, MeanVecBase1, CovMatZero, ref d2);
			Module1.ShiftUpInPlace(WorkXPBase1);
			Module1.ShiftUpInPlace(MeanVecBase1);
			// Evaluating the candidate also sets up NextPoint's own mean and covariance when that
			// evaluation succeeds, which the reverse proposal density needs.
			NextPoint.ReInit(WorkXPBase1, NeedDerived);

			// note: candidate next x is work X's
			return CMetropolis.EnumAcceptOrReject.Undecided;
		}
		private CMetropolis.EnumAcceptOrReject GetCandidateNextX_Hamiltonian(CPoint NextPoint, bool NeedDerived)
		{
			double[] p = new double[Module1.gNParam];

			double dist = 0; // sum of squares terms
			double TotalEnergyCurrent;
			double TotalEnergyProposed;
			double HamiltonianEpsilon, NN;
			double MHRatio;
			// Momentum is drawn fresh for each proposal; the total energy is kinetic 0.5·|p|² plus
			// potential -LogPosterior, so p = (1, 2) and LogPosterior = -3 give 2.5 + 3 = 5.5.
			for (int j = 0; j < Module1.gNParam; j++)
			{
				p[j] = Module1.ARand.NextNormal();
				dist = dist + (Math.Pow(p[j], 2));
			}

			TotalEnergyCurrent = dist * 0.5 + LogPosterior() * -1;
			// NextPoint starts as a copy of the current state, including GradZero, so the first
			// half step uses the current point's gradient.
			NextPoint.Clone(this); // this just means current at this point
			HamiltonianEpsilon = CConfig.BayesConfiguration.HamiltonianEpsilon;
			// Here NN is the local leapfrog step count and hides the field of the same name.
			NN = CConfig.BayesConfiguration.HamiltonianSteps;
			// *************************************************************************
			for (int i = 0; i < NN; i++)
			{
				// element wise update of momentum vector
				for (int j = 0; j < Module1.gNParam; j++)
				{
					// Each leapfrog step is a half momentum step, a full position step, a
					// re-evaluation for a fresh gradient, then a second half momentum step; the
					// double minus makes each half step p + 0.5·ε·GradZero.
					p[j] = p[j] - HamiltonianEpsilon * NextPoint.GradZero[j] * 0.5 * -1;

				}
				for (int j = 0; j < Module1.gNParam; j++)
				{
					NextPoint.XBase1[j + 1] = NextPoint.XBase1[j + 1] + HamiltonianEpsilon * p[j];

				}
				// Passing true selects the EvaluateEx1 branch, where the admissibility and
				// stability checks also run when they are enabled.
				NextPoint.ReEvaluate(true); // need grad = .true.
				// element wise update of momentum vector
				for (int j = 0; j < Module1.gNParam; j++)
				{
					p[j] = p[j] - HamiltonianEpsilon * NextPoint.GradZero[j] * 0.5 * -1;

				}
			}

			//  proposed State
			dist = 0;
			for (int j = 0; j < Module1.gNParam; j++)
			{
				dist = dist + (Math.Pow(p[j], 2));
			}
			TotalEnergyProposed = dist * 0.5 + NextPoint.LogPosterior() * -1;

			// A lower proposed energy is always accepted; otherwise acceptance has probability
			// exp(-MHRatio), so energies of 10 then 10.5 give MHRatio 0.5 and a chance of about
			// 0.61.
			MHRatio = TotalEnergyProposed - TotalEnergyCurrent;

			// accept or reject
			if (MHRatio < 0 || Module1.ARand.NextUniform() < Math.Exp(MHRatio * -1))
			{
				// The decision is returned here, unlike the Undecided proposals, and NextPoint
				// holds the proposal in either case.
				return CMetropolis.EnumAcceptOrReject.Accept;
			}
			else
			{
				return CMetropolis.EnumAcceptOrReject.Reject;
			}
		}
		private CMetropolis.EnumAcceptOrReject GetCandidateNextX_HamiltonianRescaled(CPoint NextPoint, bool NeedDerived)
		{
			double[] p = new double[Module1.gNParam];

			// we are rescaling the xs so that sigma of the normal distribution is identity.
			// we need to scale the gradient appropriately as well
			// we must convert from the unit scale to the raw scale after each leap,
			// evaluate the new raw scale posterior,
			// convert back to the unit scale and resume leaps.
			double dist = 0; // sum of squares terms
			double TotalEnergyCurrent;
			double TotalEnergyProposed;
			double HamiltonianEpsilon;
			int NN;
			double MHRatio;
			double[] q, gradq, startq;
			double distqstart;
			double dmax;
			for (int j = 0; j < Module1.gNParam; j++)
			{
				p[j] = Module1.ARand.NextNormal();
				dist = dist + (Math.Pow(p[j], 2));
			}

			TotalEnergyCurrent = dist * 0.5 + LogPosterior() * -1;
			NextPoint.Clone(this); // this just means current at this point
			q = new double[Module1.gNParam];
			gradq = new double[Module1.gNParam];
			// Moves the start into rescaled coordinates q, where Unscale maps back by x = L·q with
			// the packed factor gBaselineSqrtSigmaZero. The gradient is turned by Lᵀ, as the chain
			// rule requires for that map.
			Scale(NextPoint.XBase1, NextPoint.GradZero, q, gradq);
			startq = new double[Module1.gNParam];
			// startq keeps the starting position so that each leap's distance from it can be
			// tracked.
			for (int i = 0; i < Module1.gNParam; i++)
			{
				startq[i] = q[i];
			}
			HamiltonianEpsilon = CConfig.BayesConfiguration.HamiltonianEpsilon;
			NN = CConfig.BayesConfiguration.HamiltonianSteps;
			distqstart = 0;
			dmax = 0;
			// *************************************************************************
			for (int i = 0; i < NN; i++)
			{
				// element wise update of momentum vector
				for (int j = 0; j < Module1.gNParam; j++)
				{
					p[j] = p[j] - HamiltonianEpsilon * gradq[j] * 0.5 * -1;

				}
				for (int j = 0; j < Module1.gNParam; j++)
				{
					q[j] = q[j] + HamiltonianEpsilon * p[j];
				}
				// max diffusion distance, to catch very wierd bug in code
				distqstart = DistanceBetween(Module1.gNParam, startq, q);
				dmax = Math.Max(dmax, distqstart);
				// Each leap returns to raw coordinates to evaluate the posterior. Scale then
				// recomputes q and gradq from the evaluated point before the second half step.
				Unscale(NextPoint.XBase1, q);
				// Evaluated with NeedDerived false, so unless admissibility or stability checks
				// are enabled the Evaluate1 branch supplies the gradient.
				NextPoint.ReEvaluate(false);
				// Exact comparison works because failed evaluations store this literal; the
				// proposal is rejected at once and neither reach counter is updated.
				if (NextPoint.LogPosterior() == -1.79E+308)
				{
					// invalid proposal
					return CMetropolis.EnumAcceptOrReject.Reject;
				}
				else
				{
					Scale(NextPoint.XBase1, NextPoint.GradZero, q, gradq);
					// element wise update of momentum vector
					for (int j = 0; j < Module1.gNParam; j++)
					{
						p[j] = p[j] - HamiltonianEpsilon * gradq[j] * 0.5 * -1;

					}
				}


			}

			// For example, leap distances 0.3, 0.6, 0.5 leave dmax at 0.6 against a final 0.5, so
			// the overshoot counter goes up; a trajectory still moving outward counts as reaching
			// its maximum.
			if (dmax == distqstart)
			{
				Module1.gNHamiltonianReachedMax = Module1.gNHamiltonianReachedMax + 1;
			}
			else
			{
				Module1.gNHamiltonianOvershot = Module1.gNHamiltonianOvershot + 1;
			}

			//  proposed State
			dist = 0;
			for (int j = 0; j < Module1.gNParam; j++)
			{
				dist = dist + (Math.Pow(p[j], 2));
			}
			TotalEnergyProposed = dist * 0.5 + NextPoint.LogPosterior() * -1;

			MHRatio = TotalEnergyProposed - TotalEnergyCurrent;

			// accept or reject
			if (MHRatio < 0 || Module1.ARand.NextUniform() < Math.Exp(MHRatio * -1))
			{
				return CMetropolis.EnumAcceptOrReject.Accept;
			}
			else
			{
				return CMetropolis.EnumAcceptOrReject.Reject;
			}
		}
		/// <summary>
		/// Euclidean distance over the first n entries; for example (0,0) to (3,4) gives 5.
		/// </summary>
		private double DistanceBetween(int n, double[] x, double[] y)
		{
			double dist = 0;
			for (int i = 0; i < n; i++)
			{
				dist = dist + Math.Pow(x[i] - y[i], 2);
			}
			return Math.Sqrt(dist);
		}

		private void Scale(double[] unscaledXBase1, double[] unscaledG, double[] scaledX, double[] scaledG)
		{

			int zero = 0;
			for (int i = 0; i < Module1.gNParam; i++)
			{
				// Copies the base-1 x into zero-based scaledX, which InstantSolve then transforms
				// with the packed factor.
				scaledX[i] = unscaledXBase1[i + 1];
			}
			Module1.ARand.InstantSolve(Module1.gNParam, Module1.gBaselineSqrtSigmaZero,
				scaledX, ref zero);
			// Now we want the gradient of the unscaled X. This
			// means multiplying by L'.
			MatrixMultiplyLPx(Module1.gNParam, Module1.gBaselineSqrtSigmaZero, unscaledG, ref scaledG);

		}
		private void Unscale(double[] unscaledXBase1, double[] scaledX)
		{
			// tempX holds the zero-based product before it is copied into the base-1 destination.
			double[] tempX = new double[Module1.gNParam];
			MatrixMultiplyLx(Module1.gNParam, Module1.gBaselineSqrtSigmaZero, scaledX, ref tempX);
			for (int i = 0; i < Module1.gNParam; i++)
			{
				unscaledXBase1[i + 1] = tempX[i];
			}
		}

		/// <summary>
		/// Computes y = L·x for a lower triangle packed row by row, with k walking the packed array
		/// in step. For n = 2 and a = [a00, a10, a11], y0 = a00·x0 and y1 = a10·x0 + a11·x1. y must
		/// not be the same array as x, since y[i] is cleared before x[i] is read.
		/// </summary>
		private void MatrixMultiplyLx(int n, double[] a, double[] x, ref double[] y)
		{
			int k = 0;
			for (int i = 0; i < n; i++)
			{
				y[i] = 0;
				for (int j = 0; j <= i; j++) // lower triangle
				{
					y[i] = y[i] + a[k] * x[j];
					k = k + 1;
				}
			}
		}
		/// <summary>
		/// Computes y = Lᵀ·x with the same packed walk by scattering each a[k]·x[i] into y[j]; for
		/// n = 2, y0 = a00·x0 + a10·x1 and y1 = a11·x1. y is zeroed first because its entries
		/// accumulate across rows.
		/// </summary>
		private void MatrixMultiplyLPx(int n, double[] a, double[] x, ref double[] y)
		{
			int k;
			for (int i = 0; i < n; i++)
			{
				y[i] = 0;
			}
			k = 0;
			for (int i = 0; i < n; i++)
			{
				for (int j = 0; j <= i; j++) // lower triangle
				{
					y[j] = y[j] + a[k] * x[i];
					k = k + 1;
				}
			}
		}

		private CMetropolis.EnumAcceptOrReject GetCandidateNextX_RandomWalkRescaled(CPoint NextPoint, bool NeedDerived)
		{
			MessageBox.Show("Not implemented");
			NextPoint.ReInit(WorkXPBase1, NeedDerived);

			return CMetropolis.EnumAcceptOrReject.Undecided;
		}
		private CMetropolis.EnumAcceptOrReject GetCandidateNextX_RandomWalk(CPoint NextPoint, bool NeedDerived)
		{
			double[] @unsafe = new double[Module1.gNParam];

			double diroffset; // amount to extend all the MH vectors +1 i.e. outward, -1 i.e. inward
			Module1.ARand.RandomVector(@unsafe, Module1.gNParam);
			diroffset = 1;
			// The candidate is the current point plus the scaled offset; for example X = 2, offset
			// 0.5 and ProposalScale 0.7 give 2.35.
			for (int i = 1; i <= Module1.gNParam; i++)
			{
				WorkXPBase1[i] = XBase1[i] + @unsafe[i - 1] * CConfig.BayesConfiguration.ProposalScale * diroffset;
			}
			// Evaluates the candidate and leaves acceptance to the caller.
			NextPoint.ReInit(WorkXPBase1, NeedDerived);
			// don't decide yet.
			return CMetropolis.EnumAcceptOrReject.Undecided;
		}

		private CMetropolis.EnumAcceptOrReject GetCandidateNextX_Independence(CPoint NextPoint, bool NeedDerived)
		{
			double[] @unsafe = new double[Module1.gNParam];
			Module1.ARand.RandomVector(@unsafe, Module1.gNParam);

			for (int i = 1; i <= Module1.gNParam; i++)
			{
				// Centered on the fixed baseline mean rather than the current point, so the
				// candidate does not depend on where the chain is.
				WorkXPBase1[i] = Module1.gBaselineMeanVecZero[i - 1] +
					@unsafe[i - 1] * CConfig.BayesConfiguration.ProposalScale;
			}


			NextPoint.ReInit(WorkXPBase1, NeedDerived);

			return CMetropolis.EnumAcceptOrReject.Undecided;
		}

		// trivially there is no MH correction for truly symmetric proposal functions
		// we can use this to choose different MH ratios, corrections

		public double LogRelProbProposalJumpToMe(CPoint OtherPoint)
		{
			// Asks the other point for the proposal log density of moving from it to this point,
			// which is the reverse of a move from here.
			return OtherPoint.LogRelProbProposalJumpTo(this.XBase1);
		}

		public double LogRelProbProposalJumpTo(double[] Y)
		{
			double d2 = 0;
			int ierr = 0;
			// Y is copied into the workspace because the shift calls below rearrange their arrays
			// in place; this overwrites any candidate held there.
			for (int i = 1; i <= Module1.gNParam; i++)
			{
				WorkXPBase1[i] = Y[i];
			}
			switch (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm())
			{
				case CBayesPersist.ALG.Langevin:
				case CBayesPersist.ALG.SuperLangevin:
					Module1.ShiftDownInPlace(MeanVecBase1);
					Module1.ShiftDownInPlace(WorkXPBase1);
					Module1.ARand.MahalanobisD2(Module1.gNParam, CovMatZero,
						MeanVecBase1, WorkXPBase1, ref d2, ref ierr);
					Module1.ShiftUpInPlace(MeanVecBase1);
					Module1.ShiftUpInPlace(WorkXPBase1);
					// Gaussian log density without the -n/2·log 2π constant, centered on this
					// point's Langevin mean.
					return (-0.5 * (Math.Log(DetOfCovMat) + d2));
				case CBayesPersist.ALG.Independence:
					// transpose form
					Module1.ShiftDownInPlace(WorkXPBase1);
					Module1.ARand.MahalanobisD2(Module1.gNParam, Module1.gBaselineSqrtSigmaZero,
						Module1.gBaselineMeanVecZero, WorkXPBase1, ref d2, ref ierr);
					Module1.ShiftUpInPlace(WorkXPBase1);
					// The proposal covariance is ProposalScale² times the baseline, so its log
					// determinant is 2n·log s + log det Σ and the Mahalanobis term is divided by
					// s²; n = 2 and s = 0.7 give 4·ln 0.7 ≈ -1.43.
					return (-0.5 * ((2 * Module1.gNParam) * Math.Log(CConfig.BayesConfiguration.ProposalScale)
								+ Math.Log(Module1.gBaselineDetOfSigma) +
								d2 / (CConfig.BayesConfiguration.ProposalScale * CConfig.BayesConfiguration.ProposalScale)));

				case CBayesPersist.ALG.RandomWalk:
					Module1.ShiftDownInPlace(XBase1);
					Module1.ShiftDownInPlace(WorkXPBase1);
					// Distance between X and Y under one fixed matrix is the same in both
					// directions, so the forward and reverse values of this expression are equal.
					Module1.ARand.MahalanobisD2(Module1.gNParam, Module1.gBaselineSqrtSigmaZero,
						XBase1, WorkXPBase1, ref d2, ref ierr);
					Module1.ShiftUpInPlace(XBase1);
					Module1.ShiftUpInPlace(WorkXPBase1);
					return (-0.5 * ((2 * Module1.gNParam) * Math.Log(CConfig.BayesConfiguration.ProposalScale)
								+ Math.Log(Module1.gBaselineDetOfSigma) +
								d2 / (CConfig.BayesConfiguration.ProposalScale * CConfig.BayesConfiguration.ProposalScale)));
				// The Hamiltonian variants decide acceptance inside their own proposal; these
				// cases and RandomWalkRescaled return 0.
				case CBayesPersist.ALG.Hamiltonian:
					break;
				case CBayesPersist.ALG.HamiltonianR:
					break;
				case CBayesPersist.ALG.RandomWalkRescaled:
					break;
			}
			return 0;
		}
		public double LogPosterior()
		{
			return m_LogPosterior;
		}








		// ******************************** GENERIC CONTAINER ARCHIVING ROUTINES **************
		public void CopyToArchive(int isample)
		{
			// isample is a 1-based row, and the parameters fill the first gNParam columns as
			// floats. checked guards only the integer index arithmetic: a double too large for a
			// float becomes infinity instead of throwing.
			for (int ip = 1; ip <= Module1.gNParam; ip++)
			{
				checked { Module1.XArchiveTpose0[isample - 1, ip - 1] = (float)(XBase1[ip]); }
			}

			// Columns after the parameters hold the group membership probabilities, one per group,
			// starting at column gNParam.
			if (Module1.gNParamPlus > Module1.gNParam)
			{
				// do group probs here
				for (int g = 0; g < Module1.gNumberOfGroups; g++)
				{
					checked { Module1.XArchiveTpose0[isample - 1, Module1.gNParam + g] =
							Convert.ToSingle(Module1.gProbabilitiesOfGroupMembership[g]); }
				}
			}
			// aux
			checked { Module1.AuxiliaryArchive[isample - 1, 0] = (float)(-2 * LogRelativeLikelihood); }
			// Both auxiliary columns store -2 times the log value, the same scale as the fit, so a
			// log posterior of -5 is stored as 10.
			checked { Module1.AuxiliaryArchive[isample - 1, 1] = (float)(-2 * LogPosterior()); }
		}

		// ******************************** MODEL EVALUATION ROUTINES **************
		private void CalcLogPosterior(double[] XB1, bool NeedDerived)
		{
			// The likelihood is computed first because that call also refreshes this point's
			// gradient and proposal data.
			LogRelativeLikelihood = GetLogRelativeLikelihood(Transform(XB1), Module1.gNParam, NeedDerived);
			double newPrior = Module1.Prior(XB1, Module1.gNParam);
			double newPosterior;
			// A zero prior or a failed likelihood gives the -1.79E+308 sentinel instead of a log
			// of zero; otherwise prior 0.5 and log likelihood -5 give ln 0.5 - 5 ≈ -5.69.
			if (newPrior == 0 || LogRelativeLikelihood == -1.79E+308)
			{
				newPosterior = -1.79E+308;
			}
			else
			{
				newPosterior = Math.Log(newPrior) + LogRelativeLikelihood;
			}

			m_LogPosterior = newPosterior;
		}



		private double[] Transform(double[] xB1)
		{
			// Returns the values unchanged in a new base-1 array.
			double[] tTransformB1 = new double[Module1.gNParam + 1];
			// Start at one
			for (int ip = 1; ip <= Module1.gNParam; ip++)
			{
				tTransformB1[ip] = xB1[ip];
			}
			return tTransformB1;
		}

		private bool transform_beenHere = false;


		private bool TestLogRelativeLikelihood_beenHere = false;
		private double TestLogRelativeLikelihood(double[] X, int N, bool NeedDerived)
		{
			// The notice is shown once per CPoint instance, because the flag is an instance field.
			if (!TestLogRelativeLikelihood_beenHere)
			{
				MessageBox.Show("Using test version of log likelihood");
				TestLogRelativeLikelihood_beenHere = true;
			}

			return 0.4;
		}

		/// <summary>
		/// Static, so switching it affects every CPoint at once.
		/// </summary>
		public static void SetTestLogLikelihood(bool tf)
		{
			m_UseTestLikelihood = tf;
		}


		private double GetLogRelativeLikelihood(double[] X, int N, bool NeedDerived)
		{
			// With the test switch on, no model evaluation runs, and the gradient, covariance and
			// mean keep their previous values.
			if (m_UseTestLikelihood)
			{
				return TestLogRelativeLikelihood(X, N, NeedDerived);
            }
            // note: LISREL convention as in this case is -2*log!
            int jack = 0; // fits and checks this sample
			double fit = 0;
			double val;
			// X Base one<=>Base zero wierdness
			Module1.gSem.PutParameterVector(Module1.ShiftDown(X));
			// The failure value is returned unless evaluation succeeds, and callers test for it by
			// exact equality.
			val = -1.79E+308;
			bool okok = true;

			// we need to parameterize the MH dev dev function depending on the
			// particular type of hasting we are using

			switch (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm())
			{
				// The random walk needs no gradient; its covariance factor and determinant are
				// rebuilt only when CovMatDefined is not 1, which ReInit forces by resetting it to
				// 0.
				case CBayesPersist.ALG.RandomWalk:
					if (CovMatDefined != 1)
					{
						for (int k = 0; k < Module1.gNParam; k++)
						{
							GradZero[k] = 0;
						}
						if (Module1.gNParam == 0)
						{
							DetOfCovMat = 1;
						}
						else
						{
							Module1.ARand.Sqrt(CovMatZero, Module1.gNParam);
							DetOfCovMat = Module1.ARand.SqrDeterminant();
						}
						// Squares the square-root factor's determinant to get the covariance
						// determinant; with no parameters it stays 1.
						DetOfCovMat = DetOfCovMat * DetOfCovMat;
						CovMatDefined = 1;
					}
					break;
				case CBayesPersist.ALG.Independence:
					break;
				case CBayesPersist.ALG.Langevin:
				case CBayesPersist.ALG.SuperLangevin:
					// The Langevin and Hamiltonian variants start at 0 and are raised to 2 below
					// only when their evaluation succeeds.
					CovMatDefined = 0;
					break;
				case CBayesPersist.ALG.Hamiltonian:
					CovMatDefined = 0;
					break;
				case CBayesPersist.ALG.HamiltonianR:
					CovMatDefined = 0;
					break;
				case CBayesPersist.ALG.RandomWalkRescaled:
					MessageBox.Show("Not implemented");
					break;
			}
			double sqrdetofcovmat = 0;
			int irank = 0;
			// Equivalent to NeedDerived || CheckAdmissibility || CheckStability. Any of these
			// selects the Ex evaluation calls, and only this branch runs the admissibility and
			// stability checks.
			if (!(!NeedDerived && !CConfig.BayesConfiguration.CheckAdmissibility) || CConfig.BayesConfiguration.CheckStability)
			{
				switch (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm())
				{
					case CBayesPersist.ALG.RandomWalk:
					case CBayesPersist.ALG.Independence:
						Module1.gSem.EvaluateEx0(ref jack, ref fit);
						break;
					case CBayesPersist.ALG.Langevin:
					case CBayesPersist.ALG.SuperLangevin:
						if (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm() == CBayesPersist.ALG.SuperLangevin)
						{
							Module1.gSem.EvaluateEx2a(ref jack, ref fit, ref GradZero, ref CovMatZero);
						}
						else
						{
							Module1.gSem.EvaluateEx1(ref jack, ref fit, ref GradZero);
							// Plain Langevin takes its covariance from the NN baseline entries
							// instead of from the evaluation.
							for (int l = 0; l < NN; l++)
							{
								CovMatZero[l] = Module1.gBaselineSigmaZero[l];
							}
						}
						// A nonzero jack marks a failed evaluation; CovMatDefined then stays 0 and
						// okok is cleared below.
						if (jack == 0)
						{
							for (int iwanttoseethesee = 0; iwanttoseethesee < Module1.gNParam; iwanttoseethesee++)
							{
								// Langevin gradients are scaled by +0.5 and Hamiltonian ones by
								// -0.5; the Hamiltonian factor is the same one that turns fit into
								// val below.
								GradZero[iwanttoseethesee] = GradZero[iwanttoseethesee] * 0.5;
							}
							if (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm() == CBayesPersist.ALG.Langevin)
							{
								CovMatDefined = 2;
							}
							else
							{
								// SuperLangevin counts as defined only when the model reports that
								// its matrix was inverted; otherwise CovMatDefined stays 0 and the
								// final block centers the proposal on X.
								if (Module1.gSem.WasInverted())
								{
									CovMatDefined = 2;
								}
							}
						}
						break;
					case CBayesPersist.ALG.Hamiltonian:
						Module1.gSem.EvaluateEx1(ref jack, ref fit, ref GradZero);
						if (jack == 0)
						{
							for (int iwanttoseethesee = 0; iwanttoseethesee < Module1.gNParam; iwanttoseethesee++)
							{
								GradZero[iwanttoseethesee] = -GradZero[iwanttoseethesee] * 0.5;
							}
						}
						break;
					case CBayesPersist.ALG.HamiltonianR:
						Module1.gSem.EvaluateEx1(ref jack, ref fit, ref GradZero);
						if (jack == 0)
						{
							for (int iwanttoseethesee = 0; iwanttoseethesee < Module1.gNParam; iwanttoseethesee++)
							{
								GradZero[iwanttoseethesee] = -GradZero[iwanttoseethesee] * 0.5;
							}
						}
						break;
					case CBayesPersist.ALG.RandomWalkRescaled:
						MessageBox.Show("Not implemented");
						break;
				}
				if (jack != 0)
				{
					okok = false;
				}

				// Admissibility is checked only after a successful evaluation, and stability only
				// after admissibility has passed.
				if (okok)
				{
					if (CConfig.BayesConfiguration.CheckAdmissibility)
					{
						if (!Module1.gSem.Admissible())
						{
							okok = false;
						}
					}
				}
					if (okok)
				{
					if (CConfig.BayesConfiguration.CheckStability)
					{
						if (!Module1.gSem.Stable())
						{
							okok = false;
						}
					}
				}
			}
			else
			{
				switch (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm())
				{
					case CBayesPersist.ALG.RandomWalk:
					case CBayesPersist.ALG.Independence:
						Module1.gSem.Evaluate0(ref jack, ref fit);
						break;
					case CBayesPersist.ALG.Langevin:
					case CBayesPersist.ALG.SuperLangevin:
						if (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm() == CBayesPersist.ALG.SuperLangevin)
						{
							Module1.gSem.Evaluate2a(ref jack, ref fit, ref GradZero, ref CovMatZero);
						}
						else
						{
							Module1.gSem.Evaluate1(ref jack, ref fit, ref GradZero);
						}

						if (jack == 0)
						{
							for (int iwanttoseethesee = 0; iwanttoseethesee < Module1.gNParam; iwanttoseethesee++)
							{
								GradZero[iwanttoseethesee] = GradZero[iwanttoseethesee] * 0.5;
							}
							// first try to invert with CBH
							if (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm() == CBayesPersist.ALG.SuperLangevin)
							{

								for (int iwanttoseethesee = 0; iwanttoseethesee < NN; iwanttoseethesee++)
								{
									// Halves the returned matrix before ChversInPlace; only a zero
									// irank marks it as defined, otherwise the final block falls
									// back to a proposal centered on X.
									CovMatZero[iwanttoseethesee] = CovMatZero[iwanttoseethesee] * 0.5;
								}
								Module1.ShiftDownInPlace(WorkXPBase1);
								Module1.ARand.ChversInPlace(Module1.gNParam, CovMatZero, WorkXPBase1,
									ref sqrdetofcovmat, 1E-15, ref irank);
								Module1.ShiftUpInPlace(WorkXPBase1);
								if (irank == 0)
								{
									CovMatDefined = 2;
								}
							}
							else
							{

								// otherwise assume that CovMat already properly inverted
								// and the sigma zero is properly and determinately
								// updated
								for (int iwanttoseethesee = 0; iwanttoseethesee < NN; iwanttoseethesee++)
								{
									CovMatZero[iwanttoseethesee] = Module1.gBaselineSigmaZero[iwanttoseethesee];
								}
								CovMatDefined = 2;
							}
						}
						break;
					case CBayesPersist.ALG.Hamiltonian:
						Module1.gSem.Evaluate1(ref jack, ref fit, ref GradZero);
						if (jack == 0)
						{
							for (int iwanttoseethesee = 0; iwanttoseethesee < Module1.gNParam; iwanttoseethesee++)
							{
								GradZero[iwanttoseethesee] = -GradZero[iwanttoseethesee] * 0.5;
							}
						}
						break;
					case CBayesPersist.ALG.HamiltonianR:
						Module1.gSem.Evaluate1(ref jack, ref fit, ref GradZero);
						if (jack == 0)
						{
							for (int iwanttoseethesee = 0; iwanttoseethesee < Module1.gNParam; iwanttoseethesee++)
							{
								GradZero[iwanttoseethesee] = -GradZero[iwanttoseethesee] * 0.5;
							}
						}
						break;
					case CBayesPersist.ALG.RandomWalkRescaled:
						MessageBox.Show("Not implemented");
						break;
				}
				if (jack != 0)
				{
					okok = false;
				}
			}
			if (okok)
			{
				val = -0.5 * fit;
				// assign the covariance matrices of the CMetropolis all at once
				switch (CMetropolisAlgorithmChooser.FinalChoiceForAlgorithm())
				{
					case CBayesPersist.ALG.RandomWalk:
					case CBayesPersist.ALG.Independence:
						break;
					case CBayesPersist.ALG.Hamiltonian:
						break;
					case CBayesPersist.ALG.HamiltonianR:
						break;
					case CBayesPersist.ALG.RandomWalkRescaled:
						MessageBox.Show("Not implemented");
						break;
					case CBayesPersist.ALG.Langevin:
					case CBayesPersist.ALG.SuperLangevin:
						if (CovMatDefined != 0)
						{
							// CBH case:
							Module1.ShiftDownInPlace(MeanVecBase1);
							// The Langevin mean is X - CovMatZero·GradZero, computed into the
							// zero-based MeanVec first and then subtracted component by component.
							// InstantSqrt then supplies the rank and the square-root determinant
							// that DetOfCovMat is built from.
							Module1.ARand.SVMult(Module1.gNParam, CovMatZero, GradZero, MeanVecBase1);
							Module1.ShiftUpInPlace(MeanVecBase1);
							for (int k = 1; k <= Module1.gNParam; k++)
							{
								MeanVecBase1[k] = X[k] - MeanVecBase1[k];
							}
							Module1.ARand.InstantSqrt(Module1.gNParam, CovMatZero, ref RankOfCovMat, ref SqrDetOfCovMat);
							DetOfCovMat = SqrDetOfCovMat * SqrDetOfCovMat;
						}
						else
						{
							// this should happen once, at beginning of metro method,
							// default has unit var, but slow convergence
							for (int k = 1; k <= Module1.gNParam; k++)
							{
								// Fallback when no covariance was defined: the proposal is
								// centered on X itself, and CovMatDefined becomes 1.
								MeanVecBase1[k] = X[k];
							}
							Module1.ARand.Sqrt(CovMatZero, Module1.gNParam);
							DetOfCovMat = Module1.ARand.SqrDeterminant();
							DetOfCovMat = DetOfCovMat * DetOfCovMat;
							CovMatDefined = 1;
						}
						break;
				}
			}
			// Returns -0.5·fit on success, so a fit of 10 gives -5, and the sentinel otherwise.
			return val;
		}
	}
}
