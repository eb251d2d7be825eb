/*
 * Keeps a single shared object that feeds MCMC samples for one or two parameters of a group to the
 * shared posterior plot form. InitUnivariate or InitBivariate set the caption and variable names
 * on the form and hand it this object. HandleSnapshot then replots the post-burn-in rows of the
 * sample archive, but only while the handler flag is set. PlotIt redraws only if the form's
 * calling object is still this one; otherwise this object disposes itself, and that clears the
 * shared instance.
 */
using System;
using System.Diagnostics;
using static Zenrara.NSBayes.Module1;

namespace Zenrara.NSBayes
{
    class CParameterPosterior : IDisposable
    {
        private string m_groupName;
        /// <summary>
        /// One-based column numbers into the sample array; the second one is read only by the
        /// two-variable plot types.
        /// </summary>
        private int m_Parameter1Number;
        private int m_Parameter2Number;

        // Set once the object has been disposed.
        private bool mIsDisposed = false;

        public void Dispose()
        {
            // Guard so a second call, including the one made from the finalizer, does nothing.
            if (Dispose_FDisposed)
            {
                return;
            }
            RemoveTheHandlers();
            mIsDisposed = true;
            // Clearing the static field makes the next read of Instance create a fresh object.
            myInstance = null;
            Dispose_FDisposed = true;
            GC.SuppressFinalize(this);
        }

        private bool Dispose_FDisposed = false; // To detect redundant calls

        /// <summary>
        /// A plain flag and not real event handlers: HandleSnapshot returns at once unless
        /// AddTheHandlers has set it.
        /// </summary>
        private bool mHandlersExist = false;


        private static CParameterPosterior myInstance = null;

        public static CParameterPosterior Instance
        {
            get {
                if (myInstance == null)
                {
                    myInstance = new CParameterPosterior();
                }
                return myInstance;
            }
        }

        public static bool InstanceExists()
        {
            return (myInstance != null);
        }


        public void SetGroupName(string s)
        {
            m_groupName = s;
        }


        public void SetParameter1Number(int i)
        {
            m_Parameter1Number = i;
        }

        public void SetParameter2Number(int i)
        {
            m_Parameter2Number = i;
        }

        private void CopyOneRowToPosteriorPlotter(float[,] sampleValuesToPlot, int firstRowB1, int lastRowB1)
        {
            PImputerMC.FrmPosterior f = PImputerMC.FrmPosterior.GetInstance;
            // Rows are an inclusive one-based range, so rows 101 to 150 give 50 points.
            f.m_NPoints = lastRowB1 - firstRowB1 + 1;
            // The arrays are rebuilt only when there are at least two points.
            if (f.m_NPoints > 1)
            {
                f.mX = new double[f.m_NPoints];
                for (int i_b1 = firstRowB1; i_b1 <= lastRowB1; i_b1++)
                {
                    // Both the row and the column are one-based, so each is shifted down by one to
                    // index the zero-based array.
                    f.mX[i_b1 - firstRowB1] = sampleValuesToPlot[i_b1 - 1, m_Parameter1Number - 1];
                }
            }
        }

        private void CopyTwoRowsToPosteriorPlotter(float[,] sampleValuesToPlot, int firstRowB1, int lastRowB1)
        {
            PImputerMC.FrmPosterior f = PImputerMC.FrmPosterior.GetInstance;

            f.m_NPoints = lastRowB1 - firstRowB1 + 1;
            if (f.m_NPoints > 1)
            {
                f.mX = new double[f.m_NPoints];
                f.mY = new double[f.m_NPoints];
                for (int i_b1 = firstRowB1; i_b1 <= lastRowB1; i_b1++)
                {
                    f.mX[i_b1 - firstRowB1] = sampleValuesToPlot[i_b1 - 1, m_Parameter1Number - 1];
                    f.mY[i_b1 - firstRowB1] = sampleValuesToPlot[i_b1 - 1, m_Parameter2Number - 1];
                }
            }
        }

        public void HandleSnapshot()
        {
            if (!mHandlersExist)
            {
                return;
            }
            // Guards against re-entry, so a snapshot that arrives while a plot is being drawn is
            // dropped rather than queued.
            if (HandleSnapshot_Busy) // then don't do anything.
            {
                return;
            }
            HandleSnapshot_Busy = true; // so when called while plotting, nothing happens.

            // Plots every archived row after burn-in up to the current snapshot count, so with
            // BurnIn 100 and gNSnapshot 500 it plots rows 101 to 500, which is 400 points.
            PlotIt(Module1.XArchiveTpose0, CConfig.BayesConfiguration.BurnIn + 1,
                Module1.gNSnapshot);

            HandleSnapshot_Busy = false;
        }


        private bool HandleSnapshot_Busy = false;

        public void PlotIt(float[,] sampleValuesToPlot, int firstRowB1, int lastRowB1)
        {
            // Called whenever there is data to show.
            PImputerMC.FrmPosterior f;
            f = PImputerMC.FrmPosterior.GetInstance;

            // The form serves one caller at a time. If another object has taken it over, this one
            // releases itself and draws nothing.
            if (!ReferenceEquals(this, f.mCallingObject))
            {
                Dispose();
                return;
            }


            // Contour takes the same one-column path as Density. Surface, histogram2 and trace2
            // copy two columns and share one plot routine. Any other plot type copies nothing.
            switch (f.mPlotType)
            {
                case PImputerMC.FrmPosterior.EnumPlotType.autoCorr:
                    {
                        CopyOneRowToPosteriorPlotter(sampleValuesToPlot, firstRowB1, lastRowB1);
                        f.PlotitAutoCorr();
                        break;
                    }

                case PImputerMC.FrmPosterior.EnumPlotType.Contour:
                case PImputerMC.FrmPosterior.EnumPlotType.Density:
                    {
                        CopyOneRowToPosteriorPlotter(sampleValuesToPlot, firstRowB1, lastRowB1);
                        f.PlotItDensity();
                        break;
                    }

                case PImputerMC.FrmPosterior.EnumPlotType.trace:
                    {
                        CopyOneRowToPosteriorPlotter(sampleValuesToPlot, firstRowB1, lastRowB1);
                        f.PlotitTrace();
                        break;
                    }

                case PImputerMC.FrmPosterior.EnumPlotType.scatter:
                    {
                        CopyTwoRowsToPosteriorPlotter(sampleValuesToPlot, firstRowB1, lastRowB1);
                        f.PlotitScatter();
                        break;
                    }

                case PImputerMC.FrmPosterior.EnumPlotType.surface:
                case PImputerMC.FrmPosterior.EnumPlotType.histogram2:
                case PImputerMC.FrmPosterior.EnumPlotType.trace2:
                    // Plot histogram or surface.
                    {
                        CopyTwoRowsToPosteriorPlotter(sampleValuesToPlot, firstRowB1, lastRowB1);
                        f.PlotitSurfaceOrHistogram2();
                        break;
                    }
            }
        }

        public PImputerMC.FrmPosterior GetPlotForm()
        {
            return PImputerMC.FrmPosterior.GetInstance;
        }

        /// <param name="columnName"></param>
        /// <param name="addHandlers"></param>
        public void InitUnivariate(string columnName, bool addHandlers)
        {
            PImputerMC.FrmPosterior f = PImputerMC.FrmPosterior.GetInstance;

            // Passing false turns snapshot updates off for a plot that is drawn once.
            if (addHandlers)
            {
                AddTheHandlers();
            } else
            {
                RemoveTheHandlers();
            }

            f.SetFirstLineOfCaption(m_groupName);
            f.SetVariable1Name(columnName);
            f.InitUnivariateData(this);
        }

        public void InitBivariate(string column1Name, string column2Name, bool addHandlers)
        {
            PImputerMC.FrmPosterior f = PImputerMC.FrmPosterior.GetInstance;

            if (addHandlers)
            {
                AddTheHandlers();
            } else
            {
                RemoveTheHandlers();
            }

            f.SetFirstLineOfCaption(m_groupName);
            f.SetVariable1Name(column1Name);
            f.SetVariable2Name(column2Name);
            f.InitBivariateData(this);
        }

        public bool IsDisposed()
        {
            return mIsDisposed;
        }

        private void AddTheHandlers()
        {
            mHandlersExist = true;
        }

        private void RemoveTheHandlers()
        {
            mHandlersExist = false;
        }

        ~CParameterPosterior()
        {
            // The finalizer shouldn't be called; the object should have been disposed first.
            // The handlers are still removed here, just in case.
            Trace.Assert(false, "Finalizer has been called for " + GetType().Name + ".");
            // Also clears the shared instance, as Dispose does.
            Dispose();
        }
    }
}
