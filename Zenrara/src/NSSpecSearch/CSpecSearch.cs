/*
 * Ties specification search to path diagram events: the constructor subscribes handlers on Pd and
 * Dispose removes them once. Clicking or dragging over a path or covariance with the optional or
 * required tool sets the custom property "jlaopt", recolors the element and invalidates results.
 * Writing a non-template file appends a block holding the search settings and every exhaustive
 * model. Reading a file reloads that block only when the build number matches. While a search is
 * open, Pd's window may not close.
 */
using ClassLibrary1;
using Microsoft.VisualBasic;
using static Microsoft.VisualBasic.FileSystem;
using System;
using System.ComponentModel;

//Legacy code migrated from Visual Basic 6
#pragma warning disable // Go things like using an arrow to refer to a class etc.
namespace Zenrara.NSSpecSearch
{
    /// <summary>
    /// Performs a spec search.
    /// </summary>

    [EditorBrowsable(EditorBrowsableState.Never)]
    public class CSpecSearch : IDisposable
    {
        /// <summary>
        /// Used by both OpenBlockForWrite and OpenBlockForRead, so the reader finds only blocks
        /// written under the same ID.
        /// </summary>
        private const int ZenraraApplicationID = 1;

        // Track whether we've discovered that the order of operations has been wrong, so we can complain when saving a file.
        private bool m_ResultsAreChangedOrInvalid;
        private void Class_Initialize_Renamed()
        {
            AddHandlers();
        }
        #region IDisposable Support
        /// <summary>
        /// Makes Dispose run once; later calls return at once.
        /// </summary>
        private bool Dispose_FDisposed = false;
        public CSpecSearch()
        {
            Class_Initialize_Renamed();
        }
        /// <summary>
        /// Removing the handlers stops Pd from calling into this object. SuppressFinalize keeps the
        /// asserting finalizer from running afterwards.
        /// </summary>
        public void Dispose()
        {
            if (Dispose_FDisposed)
            {
                return;
            }

            RemoveHandlers();

            Dispose_FDisposed = true;
            GC.SuppressFinalize(this);
        }
        #endregion
        /// <summary>
        /// Reached only when Dispose was never called. It reports that through Trace.Assert and
        /// then removes the handlers.
        /// </summary>
        ~CSpecSearch()
        {
            System.Diagnostics.Trace.Assert(false, "Finalizer has been called for " + GetType().Name + ".");

            Dispose();
        }

        private void Pd_AmwFileWritten(string filename, bool IsTemplate)
        {
            if ((!IsTemplate))
            {
                AmwFileWritten(filename);
            }
        }


        /// <summary>
        /// Maps the click position to an element and ignores clicks on empty space. Every exception
        /// is shown except an ExceptionOldVB whose Id is not "299", which is dropped silently. The
        /// type test is exact, so subclasses are shown.
        /// </summary>
        private void Pd_MouseUp(System.Windows.Forms.MouseButtons Button, int Shift, double x, double Y)
        {
            try
            {
                PDElement pde = Pd.XYObject(x, Y);
                if (pde == null)
                {
                    return;
                }

                ConditionallyToggleArrow(pde);

            }
            catch (Exception e)
            {
                if (e.GetType() != typeof(Su.ExceptionOldVB) || string.Equals(((Su.ExceptionOldVB)e).Id, "299", System.StringComparison.OrdinalIgnoreCase))
                {
                    Interaction.MsgBox(e.Message, MsgBoxStyle.SystemModal, null);
                }
            }
        }

        /// <summary>
        /// Clear grid and flat file results in closing --- for example, after a path diagram change
        /// Also perhaps make OK button enabled.
        /// </summary>
        public void InvalidateResults()
        {
            // Nothing in this class sets the flag back to false.
            FrmSpecSearch.DefInstance.ListInit();
            // Remember it in this well-hidden place, so we can test whether a path diagram file save needs to warn.
            m_ResultsAreChangedOrInvalid = true;
        }

        public bool ResultsAreChangedOrInvalid()
        {
            return m_ResultsAreChangedOrInvalid;
        }

        /// <summary>
        /// The optional tool marks the element and the required tool unmarks it. With any other
        /// tool nothing happens. The form switches to its input display before the change.
        /// </summary>
        public void ConditionallyToggleArrow(PDElement pde)
        {
            if (ModSpecSearch.StateButton("toolDrawOptional").Checked == true)
            {
                FrmSpecSearch.DefInstance.DisplayInputDisableOutput();
                OnArrow(pde);
            }
            else if (ModSpecSearch.StateButton("toolDrawRequired").Checked == true)
            {
                FrmSpecSearch.DefInstance.DisplayInputDisableOutput();
                OffArrow(pde);
            }
        }

        /// <summary>
        /// Marks only paths or covariances whose Value1 is empty or whitespace and which are not
        /// already optional. Results are invalidated only when something changes, and any exception
        /// is swallowed.
        /// </summary>
        public void OnArrow(PDElement pde)
        {
            try
            {
                if (pde.IsPath() | pde.IsCovariance())
                {
                    if (string.IsNullOrWhiteSpace(pde.Value1))
                    {
                        if (!IsOptionalTrueOrFalse(pde))
                        {
                            InvalidateResults();
                            SetOptional(pde, true);
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Unlike OnArrow, Value1 is not checked, so any optional path or covariance can be
        /// unmarked.
        /// </summary>
        public void OffArrow(PDElement pde)
        {
            try
            {
                if (pde.IsPath() | pde.IsCovariance())
                {
                    if (IsOptionalTrueOrFalse(pde))
                    {
                        InvalidateResults();
                        SetOptional(pde, false);
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Write order: build number, the Bcc, Bic and Caic factors, GrandN, GrandNMinusR, sample
        /// moments, the two flags, model count, then for each model its status, value, admissible,
        /// stable, P, subset length and characters, parameters and graphics number, then the path
        /// diagram standard. ReadOldSpecSearch reads the same order. AicFactor is not stored.
        /// </summary>
        private void AmwFileWritten(string filename)
        {
            CFileTrailer t = new CFileTrailer();
            int Handle = t.OpenBlockForWrite(filename, ZenraraApplicationID);

            // A zero handle means no block was opened, so nothing is written and no trailer is
            // added.
            if (Handle == 0)
            {
                return;
            }

            int BuildNumber = ModBuildNumber.GetBuildNumberInSource(); //Based on release
            FilePut(Handle, BuildNumber, -1);
            FilePut(Handle, ModSpecSearch.BccFactor, -1);
            FilePut(Handle, ModSpecSearch.BicFactor, -1);
            FilePut(Handle, ModSpecSearch.CaicFactor, -1);
            FilePut(Handle, ModSpecSearch.GrandN, -1);
            FilePut(Handle, ModSpecSearch.GrandNMinusR, -1);
            FilePut(Handle, ModSpecSearch.gNSampleMoments, -1);
            FilePut(Handle, ModSpecSearch.gAnyMissingValues, -1);
            FilePut(Handle, ModSpecSearch.gPValueAvailable, -1);

            FilePut(Handle, BranchBound.gNModels, -1);
            for (int i = 1; i <= BranchBound.gNModels; i++)
            {
                CFunctionValue F = BranchBound.Exhaustive[i];
                FilePut(Handle, F.y_Status, -1);
                FilePut(Handle, F.y_Value, -1);
                FilePut(Handle, F.y_Admissible, -1);
                FilePut(Handle, F.y_Stable, -1);
                FilePut(Handle, F.y_P, -1);
                // The length is stored ahead of the characters, and the reader uses it to size its
                // buffer.
                int LongLength = F.y_PackedSubset.Length;
                FilePut(Handle, LongLength, -1);
                FilePut(Handle, F.y_PackedSubset, -1, false);

                FilePut(Handle, F.y_NParameters, -1);
                FilePut(Handle, F.GraphicsModelNumber, -1); // needed for sort operation
            }

            ModPDStandard.WritePDStandard(Handle);

            t.WriteTrailerAndClose(Handle);
        }


        /// <summary>
        /// Resets the path diagram and graphics models before loading, then refreshes the list, the
        /// timer and the plot.
        /// </summary>
        public void AmwFileRead(string filename)
        {
            ModSpecSearch.NewPathDiagram();
            BranchBound.GetGraphicsModels();
            ReadOldSpecSearch(filename);
            FrmSpecSearch.DefInstance.ShortOrLongList(0); //gives full display   
            FrmOptions.DefInstance.StartTimer();
            FrmPlot.DefInstance.UpdatePlot();
            
        }

        /// <summary>
        /// A zero handle returns without calling AnalysisCompleted. On a build mismatch the stored
        /// data is skipped, but the file is still closed and AnalysisCompleted and SetPDStandard
        /// still run.
        /// </summary>
        public void ReadOldSpecSearch(string filename)
        {
            CFileTrailer t = new CFileTrailer();
            int BuildNumberInSource = 0;
            int Handle = t.OpenBlockForRead(filename, ZenraraApplicationID);
            if (Handle == 0)
            {
                return;
            }

            int Status = 0;
            double Value = 0.0;
            bool TF = false;
            string Spacer = null;

            FileGet(Handle, ref BuildNumberInSource);

            //only load a file from the same build
            if (BuildNumberInSource == ModBuildNumber.GetBuildNumberInSource())
            {
                ModSpecSearch.AicFactor = 2.0;
                FileGet(Handle, ref ModSpecSearch.BccFactor);
                FileGet(Handle, ref ModSpecSearch.BicFactor);
                FileGet(Handle, ref ModSpecSearch.CaicFactor);
                FileGet(Handle, ref ModSpecSearch.GrandN);
                FileGet(Handle, ref ModSpecSearch.GrandNMinusR);
                FileGet(Handle, ref ModSpecSearch.gNSampleMoments);
                FileGet(Handle, ref ModSpecSearch.gAnyMissingValues);
                FileGet(Handle, ref ModSpecSearch.gPValueAvailable);

                FileGet(Handle, ref BranchBound.gNModels);
                // Index 0 and the last five slots stay empty. For example, 10 models give a length
                // of 16 with entries 1 to 10 filled.
                BranchBound.Exhaustive = new CFunctionValue[BranchBound.gNModels + 5 + 1];
                for (int i = 1; i <= BranchBound.gNModels; i++)
                {
                    CFunctionValue F = new CFunctionValue();
                    FileGet(Handle, ref Status);
                    F.y_Status = Status;

                    FileGet(Handle, ref Value);
                    F.y_Value = Value;

                    FileGet(Handle, ref TF);
                    F.y_Admissible = TF;

                    FileGet(Handle, ref TF);
                    F.y_Stable = TF;

                    FileGet(Handle, ref Value);
                    F.y_P = Value;

                    // Status is reused for the stored string length. A buffer of that many
                    // characters makes FileGet read exactly that many.
                    FileGet(Handle, ref Status);
                    Spacer = new string('\0', Status);
                    FileGet(Handle, ref Spacer, -1, false);
                    if (string.IsNullOrEmpty(Spacer))
                    {
                        Spacer = "";
                    }

                    F.y_PackedSubset = Spacer;
                    FileGet(Handle, ref Status);
                    F.y_NParameters = Status;
                    FileGet(Handle, ref Status);
                    F.GraphicsModelNumber = Status;

                    BranchBound.Exhaustive[i] = F;

                }

                // Leaves one row in the grid before DisplayOnGrid refills it.
                FrmSpecSearch.DefInstance.Grid1.Rows.Count = 1; //Clear;
                BranchBound.DisplayOnGrid(1);
            }

            FileClose(Handle);

            ModSpecSearch.AnalysisCompleted();

            ModPDStandard.SetPDStandard();
        }

        /// <summary>
        /// Entering an element with the left button held applies the same toggle, so dragging
        /// across several arrows changes them all.
        /// </summary>
        private void Pd_ObjectEntered(System.Windows.Forms.MouseButtons Button, int Shift, int ObjectNumber)
        
        {
            if (Button == System.Windows.Forms.MouseButtons.Left)
            {
                ConditionallyToggleArrow(Pd.PDElements[ObjectNumber]);
            }
        }

        /// <summary>
        /// Vetoes closing Pd's window for as long as ModSpecSearch.SpecSearch is set.
        /// </summary>
        private void Pd_QueryUnload(ref bool Cancel)
        {
            if (ModSpecSearch.SpecSearch != null)
            {
                ModSpecSearch.MsgBoxOnTop(Rr.Xr("11551_Please close the specification search window before closing the Zenrara Graphics window."), MsgBoxStyle.Information | MsgBoxStyle.SystemModal);
                Cancel = true;
            }
        }

        #region "Path diagram stuff"
        /// <summary>
        /// Maps "t" to 1 and "f" to 2. Any other value, including an absent property read as "",
        /// maps to 0. The match is case-sensitive.
        /// </summary>
        public short IsOptional(PDElement pde)
        {
            short Result;
            switch (pde.PropertyGet("jlaopt", ""))
            {
                case "t":
                    Result = 1;
                    break;
                case "f":
                    Result = 2;
                    break;
                default:
                    Result = 0;
                    break;
            }

            return Result;
        }
        /// <summary>
        /// Only "t" counts; "f" and unset are both false.
        /// </summary>
        public bool IsOptionalTrueOrFalse(PDElement pde)
        {
            return IsOptional(pde) == 1;
        }
        /// <summary>
        /// Sets the property, gives border, second border and parameter the same color, sets the
        /// caption to "dotted" or empty, and raises customPropertiesHaveChanged.
        /// </summary>
        public void SetOptional(PDElement pde, bool TF)
        {
            if (TF)
            {
                pde.PropertySave("jlaopt", "t");
                pde.BorderColor = WindowsMediaColorStringFromDrawingColorHexString(ModSpecSearch.MagicDrawingColorHexString);
                pde.BorderColor2 = pde.BorderColor;
                pde.ParameterColor = pde.BorderColor;
                pde.NameOrCaption = "dotted";
                ModSpecSearch.customPropertiesHaveChanged = true;//tell Zenrara that we are changing something possibly saveable
            }
            else
            {
                pde.PropertySave("jlaopt", "f");
                pde.BorderColor = WindowsMediaColorStringFromDrawingColorHexString(ModSpecSearch.DefaultDrawingColorHexString);
                pde.BorderColor2 = pde.BorderColor;
                pde.ParameterColor = pde.BorderColor;
                pde.NameOrCaption = "";
                ModSpecSearch.customPropertiesHaveChanged = true;//tell Zenrara that we are changing something possibly saveable
            }
        }

        /// <summary>
        /// Converts a drawing color hex string to the color string used by the path diagram.
        /// </summary>
        /// <param name="DrawingColorHexString"></param>
        /// <returns></returns>
        private string WindowsMediaColorStringFromDrawingColorHexString(string DrawingColorHexString)
        {
            // The conversion runs twice, once for the null test and once for the result; a null
            // result is passed through.
            return Pd.NewMethod(ModSpecSearch.DrawingColorFromHex(DrawingColorHexString)) == null
                ? null
                : Convert.ToString(Pd.NewMethod(ModSpecSearch.DrawingColorFromHex(DrawingColorHexString)));
        }

        /// <summary>
        /// Re set colors of drawing after user switches -- but this will not take effect until redraw, so redraw may be best thing for us
        /// to do.
        /// </summary>
        public void RedrawOptional()
        {
            // Recolors every path and covariance from its stored property without changing the
            // property or the caption.
            foreach (PDElement pde in Pd.PDElements)
            {
                if (pde.IsPath() | pde.IsCovariance())
                {
                    if (IsOptional(pde) == 1)
                    {
                        pde.BorderColor = WindowsMediaColorStringFromDrawingColorHexString(ModSpecSearch.MagicDrawingColorHexString);
                        pde.BorderColor2 = pde.BorderColor;
                        pde.ParameterColor = pde.BorderColor;
                    }
                    else
                    {
                        pde.BorderColor = 
                            WindowsMediaColorStringFromDrawingColorHexString(ModSpecSearch.DefaultDrawingColorHexString);
                        pde.BorderColor2 = pde.BorderColor;
                        pde.ParameterColor = pde.BorderColor;
                    }
                }
            }
        }
        #endregion
        private void AddHandlers()
        {
            Pd.AmwFileRead += AmwFileRead;
            Pd.AmwFileWritten += Pd_AmwFileWritten;
            Pd.MouseUp += Pd_MouseUp;
            Pd.ObjectEntered += Pd_ObjectEntered;
            Pd.QueryUnload += Pd_QueryUnload;
            
        }

        /// <summary>
        /// Must remove exactly the delegates AddHandlers attached, or Pd keeps calling this object
        /// after Dispose.
        /// </summary>
        private void RemoveHandlers()
        {
            Pd.AmwFileRead -= AmwFileRead;
            Pd.AmwFileWritten -= Pd_AmwFileWritten;
            Pd.MouseUp -= Pd_MouseUp;
            Pd.ObjectEntered -= Pd_ObjectEntered;
            Pd.QueryUnload -= Pd_QueryUnload;
            
        }
    }
}
