/*
 * Adjusts the persisted decimal-place setting and reformats the windows this form owns and the
 * main grid. It also runs two long jobs, a fit summary and derived estimands, behind a status
 * window that is asked about cancellation during and after the work. The fit summary walks the
 * stored iterations. For each one it loads that iteration's parameters into the engine, replaces
 * each group's sample moments with randomly drawn ones, re-evaluates, and counts how often the new
 * value beats a stored value. The original sample moments are saved before that loop and written
 * back in a finally block, so they return even on cancel or error.
 */
using System;
using System.CodeDom;
using System.Windows.Forms;

using SyleLia;
using C1.Win.C1FlexGrid;

using ClassLibrary1;

namespace Zenrara.NSBayes
{
	/// <summary>
	/// The main form of ZenraraBayes.
	/// </summary>
	public partial class frmMain : System.Windows.Forms.Form
	{
		/// <summary>
		/// Each refresh call has its own empty catch, so one failing window does not stop the
		/// others from refreshing. The outer catch also covers the grid format step, so a failure
		/// there is silent too.
		/// </summary>
		internal void AdjustDecimalPlaces (int increment)
		{
			// Runs before any refresh, so refreshes that read the persisted setting see the new
			// value. An out-of-range result leaves the setting unchanged, but every window is
			// still refreshed.
			ChangePersistedDecimalPlaces (increment);
			try
			{
				FormsCollection theForms = this.GetOwnedForms ();
				foreach (Form xForm in theForms)
				{
					if (xForm is frmDerived)
					{
						try
						{
							((frmDerived) xForm).c7befb24af9b72a66d64da1a16330162a.c546f59269d378febcf6ca434f518dd01 ();
						}
						catch
						{
						}
					}
					else if (xForm is A.c6fd3e320ea06c6a3446adea1e37e577b)
					{
						try
						{
							((A.c6fd3e320ea06c6a3446adea1e37e577b) xForm).c7befb24af9b72a66d64da1a16330162a.c546f59269d378febcf6ca434f518dd01 ();
						}
						catch
						{
						}
					}
					else
					{
						// A form of this type holds two members that are refreshed separately,
						// each in its own try, so a failure in the first still lets the second
						// refresh.
						bool hasTwoViews = xForm is A.c30959b8cfd632ea970a4b19971d8facc;
						if (hasTwoViews)
						{
							try
							{
								((A.c30959b8cfd632ea970a4b19971d8facc) xForm).c271ebd82c566b74aecd2de2ade04a794.c546f59269d378febcf6ca434f518dd01 ();
							}
							catch
							{
							}
							try
							{
								((A.c30959b8cfd632ea970a4b19971d8facc) xForm).cd545a6d24bcbdbc30f49353db2eacdf5.c546f59269d378febcf6ca434f518dd01 ();
							}
							catch
							{
							}
						}
					}
				}
				
				// The main grid's Normal style takes the new format, and AutoSizeCols then resizes
				// the columns to fit the longer or shorter text.
				CellStyle defaultStyle = Grid1.Styles.Normal;
				string neededFormat = A.c9a3d036d229932f4bf721c5347770970.cba69ba93910382816de573cfa9cada7f();
				defaultStyle.Format = neededFormat;

				Grid1.AutoSizeCols();
			}
			catch
			{
			}
		}

		/// <summary>
		/// The result must stay within 0 to 12 inclusive. For example, 3 with +1 stores 4, 12 with
		/// +1 gives 13 and is ignored, and 0 with -1 is ignored. The checked addition throws
		/// OverflowException rather than wrapping around.
		/// </summary>
		private void ChangePersistedDecimalPlaces (int increment)
		{
			int oldDecimalPlaces = PImputerMC.CImputerMC.Persist.DecimalPlaces;
			int newDecimalPlaces = System.Convert.ToInt32 (checked (oldDecimalPlaces + increment));
			bool inRange = newDecimalPlaces >= 0 && newDecimalPlaces <= 12;
			if (inRange)
			{
				PImputerMC.CImputerMC.Persist.DecimalPlaces = newDecimalPlaces;
			}
		}

		/// <summary>
		/// Does nothing unless the flag is set. When clustering is on, the helper is called with
		/// false on a control before the plots open, owned by this form.
		/// </summary>
		private void ShowImputerPlots ()
		{
			bool flagSet = A.c9a3d036d229932f4bf721c5347770970.c66bfcbefb03f51099d9be9be814a011a;
			if (flagSet)
			{
				bool isClustering = PImputerMC.CGibbsGroup.FlagClustering;
				if (isClustering)
				{
					A.c9a3d036d229932f4bf721c5347770970.cf787556f8ec3360f6d2d8763c5fb5dc9 (A.c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb.c55b37cd3b3d7917ae0c8b2ae69e6f3d0, false);
				}
				PImputerMC.CImputerMC imputer = A.c9a3d036d229932f4bf721c5347770970.c92dfc59e6ce66a78c05be7a66eda0ce0;
				imputer.ShowPlots (this);
			}
		}

		/// <summary>
		/// Without an MDI parent, this form becomes the owner, so the window is found by
		/// GetOwnedForms and refreshed by AdjustDecimalPlaces.
		/// </summary>
		private void ShowDerivedForm ()
		{
			if (frmDerived.DefInstance.MdiParent != null)
				frmDerived.DefInstance.Show ();
			else
				frmDerived.DefInstance.Show (this);
		}

		/// <summary>
		/// Opens an editor only when the field is null, so repeated calls reuse the first editor.
		/// If the instance check throws, its message is shown and nothing is created.
		/// </summary>
		private void ShowEstimandsEditor ()
		{
			if (c415396e78e87c040499b7097efbfacae == null)
			{
				try
				{
					CyveTia.frmScript.CheckIfInstanceAlreadyExists ();
				}
				catch (Exception ex)
				{

                    Su.WinformsErrorMessageBox(ex.Message);
					return;
				}
				c415396e78e87c040499b7097efbfacae = new CyveTia.EditorForBayesEstimands (A.c9a3d036d229932f4bf721c5347770970.c1b9c8b617c1f0587ce0ff67141582cef);
				// The owner is set before Show, so the editor also appears in GetOwnedForms.
				c415396e78e87c040499b7097efbfacae.theForm.Owner = this;
				c415396e78e87c040499b7097efbfacae.theForm.Show ();
			}
		}

		/// <summary>
		/// Saves the control's check state, forces it to true for the run, and puts it back in the
		/// finally block, even if the computation throws.
		/// </summary>
		internal void RunDerivedEstimands ()
		{
			bool oldCheckState = c55b37cd3b3d7917ae0c8b2ae69e6f3d0.Checked;
			bool setAnalyzeState = true;

			A.c9a3d036d229932f4bf721c5347770970.cf787556f8ec3360f6d2d8763c5fb5dc9 (c55b37cd3b3d7917ae0c8b2ae69e6f3d0, setAnalyzeState);
			// The new window must be in the field before ComputeDerivedEstimands runs, because
			// that method asks it whether the user cancelled.
			cdf9ed34850a53913b4c140f7775292e9 = new A.c2f59ed1ccb2ba9fe90da320a9b17466c ();
			cdf9ed34850a53913b4c140f7775292e9.Text = Rr.Xr(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(155881)); 
			// Called with false before the work and with true in the finally block, so the two
			// calls always come as a pair.
			A.c9a3d036d229932f4bf721c5347770970.c48bf45caa5cc12568dc520f6c6b00a3b (this, false);
			
			try
			{
				cdf9ed34850a53913b4c140f7775292e9.Owner = this;
				cdf9ed34850a53913b4c140f7775292e9.Show ();

				ComputeDerivedEstimands ();
			}
			finally
			{
				cdf9ed34850a53913b4c140f7775292e9.Close ();

				A.c9a3d036d229932f4bf721c5347770970.c48bf45caa5cc12568dc520f6c6b00a3b (this, true);
				A.c9a3d036d229932f4bf721c5347770970.cf787556f8ec3360f6d2d8763c5fb5dc9 (c55b37cd3b3d7917ae0c8b2ae69e6f3d0, oldCheckState);
			}
		}

		/// <summary>
		/// Uses the same save, force and restore pattern as RunDerivedEstimands, but around
		/// ComputeFitSummary.
		/// </summary>
		internal void RunFitSummary ()
		{
			bool oldCheckState = c55b37cd3b3d7917ae0c8b2ae69e6f3d0.Checked;
			bool setAnalyzeState = true;

			A.c9a3d036d229932f4bf721c5347770970.cf787556f8ec3360f6d2d8763c5fb5dc9 (c55b37cd3b3d7917ae0c8b2ae69e6f3d0, setAnalyzeState);
			cdf9ed34850a53913b4c140f7775292e9 = new A.c2f59ed1ccb2ba9fe90da320a9b17466c ();
			cdf9ed34850a53913b4c140f7775292e9.Text = Rr.Xr(
				A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(159455)
				);

			A.c9a3d036d229932f4bf721c5347770970.c48bf45caa5cc12568dc520f6c6b00a3b (this, false);
			
			try
			{
				cdf9ed34850a53913b4c140f7775292e9.Owner = this;
				cdf9ed34850a53913b4c140f7775292e9.Show ();

				ComputeFitSummary ();
			}
			finally
			{
				cdf9ed34850a53913b4c140f7775292e9.Close ();

				A.c9a3d036d229932f4bf721c5347770970.c48bf45caa5cc12568dc520f6c6b00a3b (this, true);
				A.c9a3d036d229932f4bf721c5347770970.cf787556f8ec3360f6d2d8763c5fb5dc9 (c55b37cd3b3d7917ae0c8b2ae69e6f3d0, oldCheckState);
			}
		}

		/// <summary>
		/// The outputs start at 0. EvaluateFitStatistics resets them to NaN or computed values
		/// unless it returns early on cancel. That case is caught by the cancel check below, so
		/// zeros are never displayed.
		/// </summary>
		private void ComputeFitSummary()
		{
			bool doPooled = cba5d79c06a0bc3627375f8ee27736879();

            double p = 0;
            double pLog = 0;
            double errorLog = 0;
			try
			{
				EvaluateFitStatistics(ref p, ref pLog, ref errorLog);
			}
			finally
			{
				// Runs in finally, so this reset happens even if evaluation throws.
				A.c9a3d036d229932f4bf721c5347770970.c8e01e03e18938fc8dc88bd3782dc7691.c17938b57cab364dab5d56b41ca3167ea (null);
			}

			// On cancel nothing is shown. The evaluation loop has already closed an open summary
			// window.
			bool isCanceled = cdf9ed34850a53913b4c140f7775292e9.c846e057576ed01cd0ce1b9b513c492f9();
			if (!isCanceled)
			{
				// If a form matching the key is already open, the existing window in the field is
				// reused. Otherwise a new window is created, owned by this form.
				Form aF = this.cea82d89564e08254450b25b9dfa98f3f (A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07 (157359));
				if (aF == null)
				{      
					theFrmFitSummary = new frmFitSummary ();
					theFrmFitSummary.Owner = this;
				}
				theFrmFitSummary.Show ();

				// Called first with true and then with false on the same control.
				Su.Really_bring_to_top (A.c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb, true);
				Su.Really_bring_to_top (A.c9a3d036d229932f4bf721c5347770970.ccaee33a365485b14a84d8a513df032eb, false);

				// NaN means no replicate was usable, so the box is left empty instead of showing
				// "NaN".
				if (double.IsNaN(p))
					theFrmFitSummary.c79adfe253540c67999eab5b9b3dceb0d.Text = "";
				else									
					theFrmFitSummary.c79adfe253540c67999eab5b9b3dceb0d.Text = p.ToString(
						A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(159490)
						);

				// NaN here means no parameter averaging took place or the final evaluation failed.
				// A message panel is brought forward, and its text depends on the same flag that
				// enables averaging.
				if (double.IsNaN(errorLog)) 
				{
					theFrmFitSummary.c704d2057def5254004d3c55826f68b98.BringToFront();

                    var txt = (A.c9a3d036d229932f4bf721c5347770970.c66bfcbefb03f51099d9be9be814a011a)
                        ? Rr.Xr(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(159499))
                        : Rr.Xr(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(159618));

                    theFrmFitSummary.c704d2057def5254004d3c55826f68b98.Text = txt;
                }
				else
				{
					// The other panel comes forward and shows both log figures in the same format
					// as p.
					theFrmFitSummary.cbc6792aa18795336901d33575bc4cf91.BringToFront();
					theFrmFitSummary.ca94883ec63cc7bd74d8d9c6f0e197ff8.Text = pLog.ToString(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(159490));
					theFrmFitSummary.c4ade278bc0297dd84c3346d672f372b4.Text = errorLog.ToString(A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07(159490));
				}
			}
		}

		/// <summary>
		/// Iterations run from the stored start value plus one to the end value, inclusive.
		/// Iteration s reads row s-1. For example, a start of 100 and an end of 1000 visit s = 101
		/// to 1000, which is 900 replicates, using rows 100 to 999.
		/// </summary>
		private void EvaluateFitStatistics(ref double pValue, ref double pLogValue, ref double errorLogValue)
		{
			int startIterations = A.c9a3d036d229932f4bf721c5347770970.c5b2de4506b4758151f0a5f87fa6540b5.c80bb5126597316185c30b217441f5f31 + 1;
			int endIterations = A.c9a3d036d229932f4bf721c5347770970.c03e99db4d9d49429c48b18c9641ced94;

			int i;
			int s;
			float x;
			int j;
			int evalError = 0;
			int numSuccess = 0;
			int numUnadjusted = 0;
			int numAdjusted = 0;
			double aggregateLogP = 0;
			double[] aggregateParam;

			// The parameter sums start at zero and grow only on replicates that are usable while
			// averaging is enabled.
			aggregateParam = new double[A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4];
			for (i = 0; i < A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4; i = checked(i + 1))
				aggregateParam[i] = new double();

			// The moments must be saved before any replicate overwrites them. The finally block
			// below writes them back.
			SaveOrRestoreSampleMoments (true);
			try
			{

				int lastIteration = endIterations;
				for (s = startIterations; s <= lastIteration; s = checked(s + 1))
				{
					// Pending messages are pumped only when the helper reports some, which lets a
					// click on the status window take effect mid-loop.
					var pendingEvents = A.c9a3d036d229932f4bf721c5347770970.c1c6655d4c8a96d7aef6894e0e2ecc28a();
					if (pendingEvents != 0)
						System.Windows.Forms.Application.DoEvents();
					// Passes the number of replicates done and the total, so the first call sends
					// (0, 900) in the example above. On cancel the outputs are left untouched, but
					// the finally block still restores the moments.
					var cancelRequested = cdf9ed34850a53913b4c140f7775292e9.c09c90068aa04bb1f563a0c6285b755cc(checked (s - startIterations), checked (lastIteration - startIterations + 1));
					if (cancelRequested)
					{
						Form aF = this.cea82d89564e08254450b25b9dfa98f3f (A.c80f14bd64520be7fb411aebed9f37025.c5344a8267b66b1390bebb4c5b6d4ca07 (157359));
						if (aF != null)
						{
							theFrmFitSummary.Close ();
						}
						return;
					}

					// Column 0 of the row is the value the replicate is compared against, and
					// column 1 is the log value that is averaged.
					x = A.c9a3d036d229932f4bf721c5347770970.ca5068041b3ba7a11d6a5ddba4cc380cd[ s - 1, 0];
                    float pSValue = x;
					x = A.c9a3d036d229932f4bf721c5347770970.ca5068041b3ba7a11d6a5ddba4cc380cd[ s - 1, 1];
                    float pS_LOGValue = x;
                    
                    for (j = 1; j <= A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4; j = checked (j + 1))
					{
						// Parameters are numbered from 1 in the engine and from column 0 in the
						// stored array.
						A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.PutParameterValue (j, checked((double)A.c9a3d036d229932f4bf721c5347770970.c61898f2444b9bc61d91e2d412db27558[ s - 1, j - 1]));
					}

					double logP = 0;
					int posNeg = 0;

					EvaluateReplicate (ref evalError, ref posNeg, ref logP);

					// A replicate counts only if the first evaluation and the evaluation on
					// simulated moments both return code 0.
					if (evalError == 0 && posNeg == 0)
					{
						// The comparison is strict, so a tie does not count as a success.
						if (logP > pSValue)
							numSuccess = checked(numSuccess + 1);
						numUnadjusted = checked(numUnadjusted + 1);
						// Without this flag numAdjusted stays 0. Both log outputs then stay NaN,
						// and ComputeFitSummary shows its message panel.
						if (A.c9a3d036d229932f4bf721c5347770970.c66bfcbefb03f51099d9be9be814a011a)
						{
							aggregateLogP = aggregateLogP + pS_LOGValue;
							int i2;
							var numParameters = A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4;
							for (i2 = 1; i2 <= numParameters; i2 = checked(i2 + 1))
								aggregateParam[checked(i2 - 1)] = checked(aggregateParam[checked(i2 - 1)] + A.c9a3d036d229932f4bf721c5347770970.c61898f2444b9bc61d91e2d412db27558[ s - 1, i2 - 1]);

							numAdjusted = checked(numAdjusted + 1);
						}
					}
				} // s
			}
            finally
			{
				// The restore happens before the averaged parameters are evaluated, so that
				// evaluation sees the original sample moments rather than the last simulated ones.
				SaveOrRestoreSampleMoments (false);
			}


			// For example, 45 successes out of 900 usable replicates gives 0.05. With no usable
			// replicate, p stays NaN.
			pValue = double.NaN;
			if (numUnadjusted > 0)
				pValue = (double) numSuccess / (double) numUnadjusted;

			pLogValue = double.NaN;

			errorLogValue = double.NaN;
			if (numAdjusted > 0)
			{
				// Averages the log value and each parameter over the adjusted replicates. The
				// averages are then loaded into the engine and left there after return.
				aggregateLogP = aggregateLogP / numAdjusted;

				for (j = 0; j < A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4; j = checked(j + 1))
					aggregateParam[j] = aggregateParam[j] / numAdjusted;

				for (j = 1; j <= A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4; j = checked(j + 1))
				{
					A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.PutParameterValue (j, aggregateParam[checked(j - 1)]);
				}

				int errorCode = 0;
				double aggregatePLog = 0;
				A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.EvaluateEx0 (ref errorCode, ref aggregatePLog);
				// The constant is -2 times the log of a value built from the averaged parameters;
				// with a value of 1 it is 0, and both log figures then reduce to the average and
				// twice the average, less the fit at the averaged parameters.
				double logConstant = -2.0 * System.Math.Log (A.c9a3d036d229932f4bf721c5347770970.ca211a24624813c800599a059ed9ef2af ( A.c9a3d036d229932f4bf721c5347770970.c9659bce48750079aad71e60ecf624377( aggregateParam), A.c9a3d036d229932f4bf721c5347770970.c49e3ae6f9a6ba73962c8643caec019f4));
				// For example, an average of 120, a fit of 100 and a constant of 4 give pLog 16
				// and errorLog 136. A nonzero error code leaves both as NaN.
				bool succeeded = errorCode == 0;
				if (succeeded)
				{
					pLogValue = aggregateLogP - aggregatePLog - logConstant;
					errorLogValue = 2.0 * aggregateLogP - aggregatePLog - logConstant;
				}
			}
		}

		/// <summary>
		/// Covariances are packed as the lower triangle, row by row, into k(k+1)/2 entries. For k =
		/// 3 that is 6 entries, in the order (1,1), (2,1), (2,2), (3,1), (3,2), (3,3).
		/// </summary>
		private void GetSampleMoments(ref double[] means, ref double[] covariances, int group)
		{
			int numVariables = GetNumberOfVariables (group);

            int kVariables = numVariables;
			means = new double[kVariables];
			covariances = new double[checked(kVariables * (kVariables + 1)) / 2];

			int i1;
			int variable1;
			var lastVariable = kVariables;
			for (variable1 = 1; variable1 <= lastVariable; variable1 = checked(variable1 + 1))
			{
				means[checked(variable1 - 1)] = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.GetSampleMean (variable1, group);
			} // variable1

			i1 = 0;
			for (variable1 = 1; variable1 <= kVariables; variable1 = checked(variable1 + 1))
			{
				int variable2;
				var lastColumn = variable1;
				for (variable2 = 1; variable2 <= lastColumn; variable2 = checked(variable2 + 1))
				{
					covariances[i1] = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.GetSampleCovariance (variable1, variable2, group);
					i1 = checked(i1 + 1);
				} // variable2
			} // variable1
		}

		/// <summary>
		/// Groups are numbered from 1, while the two saved arrays are indexed from 0. A restore
		/// must follow a save taken with the same group count.
		/// </summary>
		private void SaveOrRestoreSampleMoments(bool save)
		{
			int kGroups = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.NumberOfGroups();
			int cfg;
			if (save)
			{
				c558ed830af62966c882469cc2231e266 = new double[kGroups][];
				cb47407e7f4acd004d6497f5fecc6ef6e = new double[kGroups][];
				for (cfg = 1; cfg <= kGroups; cfg = checked(cfg + 1))
				{
					// Means go into one field and covariances into the other. The restore below
					// passes them back with covariance first, in the order PutSampleMomentsPacked
					// takes them.
					GetSampleMoments(ref cb47407e7f4acd004d6497f5fecc6ef6e[ cfg - 1], ref c558ed830af62966c882469cc2231e266[ cfg - 1], cfg);
				}
			}
			else
			{
				OnSampleMomentsChanged();
				for (cfg = 1; cfg <= kGroups; cfg = checked(cfg + 1))
				{
					A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.PutSampleMomentsPacked(c558ed830af62966c882469cc2231e266[ cfg - 1], cb47407e7f4acd004d6497f5fecc6ef6e[ cfg - 1], cfg);
                }

				OnSampleMomentsChanged();
			}
		}

		private void OnSampleMomentsChanged()
		{
		}

		/// <summary>
		/// The simulated error code is preset to 1, so an early return after a failed first
		/// evaluation marks the replicate as unusable. The flag chooses the source that overwrites
		/// the moments before the second evaluation.
		/// </summary>
		private void EvaluateReplicate(ref int evalError, ref int simulatedError, ref double simulatedValue)
		{
			double dummy = 0;
			simulatedError = 1;
			A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.EvaluateEx0 (ref evalError, ref dummy);
			if (evalError != 0)
				return;
			if (A.c9a3d036d229932f4bf721c5347770970.c66bfcbefb03f51099d9be9be814a011a)
				SimulateMomentsFromGibbsGroups ();
			else
				SimulateMomentsFromEstimates ();
			A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.EvaluateEx0 (ref simulatedError, ref simulatedValue);
		}

		/// <summary>
		/// For each group, the population arrays come from the group object and the size and sample
		/// count from the Gibbs group. The drawn moments are handed back to the group object
		/// instead of the engine.
		/// </summary>
		private void SimulateMomentsFromGibbsGroups ()
		{
			int m;

			double[] mean=null;
			double[] covariance=null;
			double[] devstdpop=null;
			double[] covariancepop=null;

			int cfg;
			var numGroups = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.NumberOfGroups();
			for (cfg = 1; cfg <= numGroups; cfg = checked(cfg + 1))
			{
				A.c9a3d036d229932f4bf721c5347770970.c5ec805aaec913c797353a93e8f699376[ cfg].c4318ac4c422e5a1f707a67f8e659aae1(ref devstdpop);
				A.c9a3d036d229932f4bf721c5347770970.c5ec805aaec913c797353a93e8f699376[ cfg].cf84380cb07af0366d92a292026382752(ref covariancepop);
				int kVariables = PImputerMC.CGibbsGroup.GetGibbsGroupB1(cfg).GetNVariables();
				m = kVariables;
				int sampleSize = PImputerMC.CGibbsGroup.GetGibbsGroupB1(cfg).GetSampleSize();
				mean = new double[m];
				// Packed lower-triangle size, for example 4 variables give 10 entries.
				covariance = new double[checked(m * (m + 1)) / 2];
				A.c9a3d036d229932f4bf721c5347770970.c057de5f18390e10cd236ad95d8f4c71c.SpecifyPopulation (devstdpop, covariancepop);
				int randomMoments = A.c9a3d036d229932f4bf721c5347770970.c057de5f18390e10cd236ad95d8f4c71c.RandomMoments(covariance, mean, m, sampleSize);
				A.c9a3d036d229932f4bf721c5347770970.c5ec805aaec913c797353a93e8f699376[ cfg].cef0c81abb99e2563d36d1665501ff6ba(covariance, mean);
			} // cfg
		}

		private int GetNumberOfVariables(int group)
		{
			int numVariables = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.NumberOfColumns((SyleLia.ZenraraEngine.TMatrixID) 10, group);
			return numVariables;
		}

		/// <summary>
		/// For each group, the two estimate reads are bracketed by packing on and off. Moments are
		/// drawn with the data file's case count as the sample size and written straight into the
		/// engine, and the saved moments later replace them.
		/// </summary>
		private void SimulateMomentsFromEstimates()
		{
			double[] mean=null;
			double[] covariance=null;

			double[] devstdpop=null;
			double[] covariancepop=null;
			for (var cfg = 1; cfg <= A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.NumberOfGroups(); cfg = checked(cfg + 1))
			{
				A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.PackSymmetricEstimates (true);
				A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.GetEstimates ((SyleLia.ZenraraEngine.TMatrixID) 10, ref covariancepop, cfg);

				A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.GetEstimates ((SyleLia.ZenraraEngine.TMatrixID) 12, ref devstdpop, cfg);
				A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.PackSymmetricEstimates (false);
				int numVariables = GetNumberOfVariables (cfg);
				int kVariables = numVariables;
				int dataFileNCases = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.DataFileNCases (cfg);
                int sampleSize = dataFileNCases;
				mean = new double[kVariables];
				covariance = new double[checked(kVariables * (kVariables + 1)) / 2];
				A.c9a3d036d229932f4bf721c5347770970.c057de5f18390e10cd236ad95d8f4c71c.SpecifyPopulation (devstdpop, covariancepop);
				int randomMoments = A.c9a3d036d229932f4bf721c5347770970.c057de5f18390e10cd236ad95d8f4c71c.RandomMoments(covariance, mean, kVariables, sampleSize);
				A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.PutSampleMomentsPacked(covariance, mean, cfg);
				OnSampleMomentsChanged();
			} // cfg
		}

		/// <summary>
		/// Every group is imputed before any group's moments are read back, so the second pass sees
		/// the results of the whole first pass.
		/// </summary>
		private void ImputeAndStoreMoments ()
		{
			int kVariables;

			double[] mean=null;
			double[] covariance=null;
			double[] devstdpop=null;
			double[] covariancepop=null;
			int cfg;
			var numGroups = A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.NumberOfGroups();
			for (cfg = 1; cfg <= numGroups; cfg = checked(cfg + 1))
			{
				A.c9a3d036d229932f4bf721c5347770970.c5ec805aaec913c797353a93e8f699376[ cfg].c4318ac4c422e5a1f707a67f8e659aae1(ref devstdpop);
				A.c9a3d036d229932f4bf721c5347770970.c5ec805aaec913c797353a93e8f699376[ cfg].cf84380cb07af0366d92a292026382752(ref covariancepop);
				PImputerMC.CGibbsGroup.GetGibbsGroupB1(cfg).Impute_B0 (cfg, covariancepop, devstdpop, A.c9a3d036d229932f4bf721c5347770970.c057de5f18390e10cd236ad95d8f4c71c);
			} // cfg
			
			for (cfg = 1; cfg <= A.c9a3d036d229932f4bf721c5347770970.c6dbe98c6702b452f61de0b1d0382e439.NumberOfGroups(); cfg = checked(cfg + 1))
			{
				kVariables = PImputerMC.CGibbsGroup.GetGibbsGroupB1(cfg).GetNVariables();
				int num = kVariables;
				mean = new double[num];
				covariance = new double[checked(num * (num + 1)) / 2];
				PImputerMC.CGibbsGroup.GetGibbsGroupB1(cfg).GetSampleMoments_B0 (mean, covariance, 0);
				A.c9a3d036d229932f4bf721c5347770970.c5ec805aaec913c797353a93e8f699376[cfg].cef0c81abb99e2563d36d1665501ff6ba(covariance, mean);
			}
		}

		/// <summary>
		/// Collects depth first, with each form added before the forms it owns.
		/// </summary>
		internal FormsCollection GetOwnedForms ()
		{
			FormsCollection returnValue = new FormsCollection();
			CollectOwnedForms (this, returnValue);
			return returnValue;
		}

		private void CollectOwnedForms (Form owner, FormsCollection forms)
		{
			Form[] parry = owner.OwnedForms;
        	                                                                    
			for (int iform = 0; iform < parry.Length; iform++)
			{
				Form pform = parry[iform];
				// A form whose Name is empty or whitespace is skipped, along with every form it
				// owns.
				if (!string.IsNullOrWhiteSpace(pform.Name))
				{
					forms.Add(pform);
					CollectOwnedForms (pform, forms);
				}
			}
		}

		/// <summary>
		/// Gets a row count by reference and passes it on. The derived window is shown and
		/// refreshed only if the status window reports no cancel.
		/// </summary>
		internal void ComputeDerivedEstimands()
		{
			bool doPooled = cba5d79c06a0bc3627375f8ee27736879();

			int maxRows = 0;
			c10229fe09d8f85a6356aec3ad64e5757(ref maxRows);

			c6def74ea307eab11bb6a5a9167d876ac(maxRows);
			if (!(cdf9ed34850a53913b4c140f7775292e9.c846e057576ed01cd0ce1b9b513c492f9()))
			{
				frmDerived.DefInstance.Show ();
				frmDerived.DefInstance.c6d326df42cf8046793a002ee7dfccf78 ();
			}
		}
	}
}
