/*
 * Reads the amp results file for the current amw file and loads its estimates into
 * EstimatesWithStandardErrors, indexed by model, group and statistic kind, with per-model flags in
 * ADRAW.amp. Scan_graphics_output first takes the staleness status from the dirty flags and skips
 * parsing when the results are out of date. It then checks the parsed group and model names
 * against the main form's list boxes, marks each model "OK: " or "XX: ", and enables the output
 * button only when the status allows it and at least one model looks good. Show_model_group later
 * builds name-to-object dictionaries from the diagram and writes one model and group's estimates
 * into the diagram objects through Insert_value, so a scan must come before it. gg_models,
 * gg_groups, gg_status, EstimatesWithStandardErrors and ADRAW.amp are the state shared between
 * these steps.
 */
using System;
using System.Collections.Generic;
using ClassLibrary1;
using Microsoft.VisualBasic;
using System.Windows;
using System.Windows.Controls.Primitives;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Linq.Expressions;
using System.Diagnostics;
using System.Reflection;

namespace Zenrara
{
    internal static class GRAPHOUT
    {
        /// <summary>
        /// Third index into EstimatesWithStandardErrors, one per $-section kind of the amp file.
        /// Index 0 is unused, which is why that dimension is allocated with length 9.
        /// </summary>
        internal const int GG1_REGRESSION_WEIGHTS = 1;
        internal const int GG1_STANDARDIZED_REGRESSION_WEIGHTS = 2;
        internal const int GG1_COVARIANCES = 3;
        internal const int GG1_CORRELATIONS = 4;
        internal const int GG1_VARIANCES = 5;
        internal const int GG1_SQUARED_MULTIPLE_CORRELATIONS = 6;
        internal const int GG1_MEANS = 7;
        internal const int GG1_INTERCEPTS = 8;

        /// <summary>
        /// 1-based list of counted model names from "$model=" lines, with element 0 unused. The
        /// four reference models matched in Scan_graphics_output are not added.
        /// </summary>
        private static string[] gg_models; // For active file
        /// <summary>
        /// 1-based list of group names, collected only from the "$group=" lines under the first
        /// counted model.
        /// </summary>
        private static string[] gg_groups; // For active file
        /// <summary>
        /// Holds one of the GG_ codes after a scan, or -1 after GraphicsOutputInit, which is below
        /// every code.
        /// </summary>
        private static int gg_status;

        /// <summary>
        /// Scan_graphics_output relies on this ordering: values up to GG_APPEARANCE allow the amp
        /// file to be parsed and the button to be enabled, and larger values stop the scan.
        /// </summary>
        public const int GG_UPTODATE = 0;
        public const int GG_APPEARANCE = 1;
        public const int GG_CONSTRAINTS = 2;
        public const int GG_STRUCTURE = 3;
        public const int GG_UNEXPECTED = 4; // Unexpected error status
        public const int GG_OBSOLETEFORMAT = 5; // Amp file with old-style printf non-matrix output, no longer supported
        public const int GG_DOESNTEXIST = 6; // Amp file is missing
        public const int GG_ERROR = 7; // Fatal error during analysis

        public static string GetAmpFilename()
        {
            return Lib_ForcedExtension.SubstituteExtension(LD.CDbfile.TheAmwFileName, "amp");
        }


        public static string GetAmoFilename()
        {
            return Lib_ForcedExtension.SubstituteExtension(LD.CDbfile.TheAmwFileName, "ZenraraOutput");
        }

        public static void GraphicsOutputInit()
        {
            InvalidateAllOutputControls();
            gg_status = -1;
        }

        /// <summary>
        /// Resets the model list box to the single default entry and ADRAW.ModelCollection to one
        /// freshly initialized CModel, then invalidates the output controls.
        /// </summary>
        public static void ClearModelList()
        {
            ADRAW.cmf.MFmodelList.ItemsClear();
            ADRAW.cmf.MFmodelList.ItemsAdd(Rr.Xr("183_Default model"));
            ADRAW.cmf.MFmodelList.SelectedIndex = 0; // Select top item in ListBox
            ADRAW.cmf.MFmodelList.SetSelected(0, true);
            // Count is read once before the loop because each Remove(1) shrinks the collection.
            // Removing position 1 that many times empties it.
            int LastModelUpper = ADRAW.ModelCollection.Count;
            for (int ModelIndex = 1; ModelIndex <= LastModelUpper; ModelIndex++)
                ADRAW.ModelCollection.Remove(1);
            var model = new CModel();
            model.Initialize();
            ADRAW.ModelCollection.Add(model);
            InvalidateAllOutputControls();
        }

        /// <summary>
        /// Only a false argument has an effect, and it invalidates the button and list. A true
        /// argument does nothing.
        /// </summary>
        public static void MakeDirtyModelListAndOutputButton(bool Valid)
        {
            if (!Valid)
                ValidateModelListAndOutputButtonIfNeeded(Valid);
        }

        /// <summary>
        /// Disables the output button and View Output command, and marks every model entry "XX: ".
        /// If the analysis properties form is active, it moves focus through each toolbar and then
        /// back to that form, and ignores exceptions from that last Focus call. It finishes by
        /// raising Pd's output-invalid event.
        /// </summary>
        public static void InvalidateAllOutputControls()
        {
            Form focusedControl = Form.ActiveForm;
            ValidateModelListAndOutputButtonIfNeeded(false);
            MODULE2.Enable_button(ADRAW.Cmd.ViewOutput, false);
            if ((focusedControl != null) & ReferenceEquals(focusedControl, ADRAW.AnalysisPropertiesForm))
            {
                foreach (var toolBar in ADRAW.mf_wpf.ToolBarTray1.ToolBars)
                    toolBar.Focus();
                try
                {
                    focusedControl.Focus();
                }
                catch(Exception e)
                {
                }
            }
            Pd.RaiseOutputIsInvalid();
        }

        /// <summary>
        /// Passes OnlyIfNeeded as false, so the update below always runs in full.
        /// </summary>
        public static void ValidateModelListAndOutputButtonIfNeeded(bool Valid)
        {
            ValidateModelListAndOutputButton(Valid, false);
        }
        public static void ValidateModelListAndOutputButton(bool Valid, bool OnlyIfNeeded)
        {
            // In the conditional mode, the update is skipped when the button's enabled state
            // already equals Valid.
            if (OnlyIfNeeded)
            {
                if (Valid == ADRAW.mf_wpf.ButtonOutput.IsEnabled)
                    return;
            }
            ValidateModelListAndOutputButtonUnconditional(Valid);
        }

        public static bool ShowingOutputPD()
        {
            // IsChecked is a nullable bool. Convert.ToBoolean turns a null (indeterminate) state
            // into false.
            return Convert.ToBoolean(ADRAW.mf_wpf.ButtonOutput.IsChecked);
        }

        /// <summary>
        /// Selects the input view, then sets the output button's enabled state and dims its image
        /// to 0.2 opacity when invalid. Only the invalid case relabels the model list; valid labels
        /// are set per model by Scan_graphics_output.
        /// </summary>
        public static void ValidateModelListAndOutputButtonUnconditional(bool Valid)
        {
            ADRAW.mf_wpf.PushInputButton(true);
            string newCaption = Valid ? "OK: " : "XX: ";
            ADRAW.mf_wpf.ButtonOutput.IsEnabled = Valid;
            if (Valid)
                ADRAW.mf_wpf.ButtonOutputImage.Opacity = 1;
            else
                ADRAW.mf_wpf.ButtonOutputImage.Opacity = 0.2;

            if (!Valid)
            {
                // Every entry is rebuilt as "XX: " plus its name after StripOKPrefix, so repeated
                // calls do not stack prefixes.
                for (int ModelIndex = 0; ModelIndex < ADRAW.cmf.MFmodelList.ItemsCount(); ModelIndex++)
                    ADRAW.cmf.MFmodelList.SetItem(ModelIndex, newCaption + CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(ModelIndex)));
            }
        }


        /// <summary>
        /// Writes one statistic kind of model m and group G into diagram objects. CCC maps a
        /// normalized key to an index in ADRAW.qq, and the key form depends on the kind. A null
        /// list (section absent in the amp file) returns false at once. Every return path yields
        /// false, so the callers in Show_model_group run through all kinds.
        /// </summary>
        public static bool Insert_value(int m, int G, int gg_ptype, IntegerDictionary CCC)
        {
            bool return_loaded = false;
            var statistics = EstimatesWithStandardErrors[m, G, gg_ptype];
            if (statistics == null)
                return false;

            foreach (var statistic in statistics)
            {
                string var1 = statistic.variableName1;
                string var2 = statistic.variableName2;
                string estimate = statistic.estimate;
                // An empty estimate becomes 0. Other text is parsed with double.Parse under the
                // current culture, and a parse failure propagates to the caller.
                double the_value = string.IsNullOrEmpty(estimate) ? 0 : double.Parse(estimate);

                if (gg_ptype == GG1_REGRESSION_WEIGHTS) // Paths
                {
                    // Amp records list the path's target second, so the key is variableName2 + "("
                    // + variableName1, matching the Obj1 "(" Obj2 keys built by
                    // MakePathAndCovCollections.
                    PDElement path_obj = ADRAW.qq[CCC[(var2 + "(") + var1]];
                    path_obj.Estimate1 = the_value;
                    // Jformat receives the element's current Value1 as well as the number, so the
                    // text written here depends on what earlier calls left there.
                    path_obj.Value1 = Module1d.Jformat(the_value, path_obj.Value1, "x");
                }
                else if (gg_ptype == GG1_STANDARDIZED_REGRESSION_WEIGHTS)
                {
                    PDElement path_z = ADRAW.qq[CCC[(var2 + "(") + var1]];
                    path_z.Value1 = Module1d.Jformat(the_value, path_z.Value1, "z");
                }
                else if (gg_ptype == GG1_COVARIANCES)
                {
                    // Covariance keys put the ordinally larger name first, ignoring case, as
                    // MakePathAndCovCollections does. For example, names "a" and "B" give
                    // Compare("a","B") < 0 and the key "B(a)", whichever order the amp file lists
                    // them in.
                    PDElement cov_obj = (string.Compare(var1, var2, StringComparison.OrdinalIgnoreCase) > 0) ? ADRAW.qq[CCC[(var1 + "(") + var2]] : ADRAW.qq[CCC[(var2 + "(") + var1]];
                    cov_obj.Estimate1 = the_value;
                    cov_obj.Value1 = Module1d.Jformat(the_value, cov_obj.Value1, "x");
                }
                else if (gg_ptype == GG1_CORRELATIONS)
                {
                    PDElement cov_r = (string.Compare(var1, var2, StringComparison.OrdinalIgnoreCase) > 0) ? ADRAW.qq[CCC[(var1 + "(") + var2]] : ADRAW.qq[CCC[(var2 + "(") + var1]];
                    // Standardized kinds (correlations, standardized weights, squared multiple
                    // correlations) only reformat Value1 and leave Estimate1 unchanged.
                    cov_r.Value1 = Module1d.Jformat(the_value, cov_r.Value1, "z");
                }
                else if (gg_ptype == GG1_VARIANCES)
                {
                    PDElement var_obj = ADRAW.qq[CCC[var1]];
                    var_obj.Estimate1 = the_value;
                    var_obj.Value1 = Module1d.Jformat(the_value, var_obj.Value1, "x");
                }
                else if (gg_ptype == GG1_SQUARED_MULTIPLE_CORRELATIONS)
                {
                    PDElement var_obj = ADRAW.qq[CCC[var1]];
                    var_obj.Value1 = Module1d.Jformat(the_value, var_obj.Value1, "z");
                }
                else if (gg_ptype == GG1_MEANS)
                {
                    PDElement var_obj = ADRAW.qq[CCC[var1]];
                    // Means and intercepts both go into Estimate2, while variances and
                    // unstandardized weights and covariances use Estimate1.
                    var_obj.Estimate2 = the_value;
                    var_obj.Value1 = Module1d.Jformat(the_value, var_obj.Value1, "y");
                }
                else if (gg_ptype == GG1_INTERCEPTS)
                {
                    PDElement var_obj = ADRAW.qq[CCC[var1]];
                    var_obj.Estimate2 = the_value;
                    var_obj.Value1 = Module1d.Jformat(the_value, var_obj.Value1, "y");
                }
            }

            return return_loaded;
        }


		/// <summary>
		/// Returns an open reader on the amp file, or null. errorCode is set to 1 on success, -1
		/// when no amw file name is set, and -2 when Confirmfile does not return 1, LockAmw returns
		/// nonzero, or the reader constructor throws.
		/// </summary>
		public static CZenraraStreamReader Open_graphics_output(ref int errorCode)
		{
			errorCode = 1;
            if (String.IsNullOrWhiteSpace(LD.CDbfile.TheAmwFileName))
            {
				errorCode = -1;
				return null;
            }
            string path = GetAmpFilename();
            if (Module1b.Confirmfile(path, 2, true) == 1)
			{
				if (LD.CDbfile.LockAmw(path) != 0)
				{
					errorCode = -2;
                    return null;
				}
                CZenraraStreamReader ampReader;
                try
                {
                    ampReader = new CZenraraStreamReader(path);
				}
                catch(Exception e)
                {
					ampReader = null;
				}
				if (ampReader == null)
				{
					errorCode = -2;
					return null;
				}
				return ampReader;
			}
			errorCode = -2;
			return null;
		}



        /// <summary>
        /// Looks up, in LAlternateParameterFormats (fields separated by ADRAW.style_delimiter), the
        /// field that follows the consecutive pair style_name, type_name, and returns default_pix
        /// when the list is empty or the pair is absent.
        /// </summary>
        public static string Pick_a_picture(string style_name, string type_name, string default_pix, string LAlternateParameterFormats)
        {
            if (LAlternateParameterFormats.Length == 0)
            {
            }
            else
            {
                string needle1 = style_name + ADRAW.style_delimiter + type_name + ADRAW.style_delimiter;
                // Prepending the delimiter to both sides makes a match start only at a field
                // boundary. Adding 1 turns IndexOf's -1 into 0 for "not found", and with a
                // one-character delimiter it makes the result the 1-based position of needle1 in
                // LAlternateParameterFormats.
                int StartParam = (ADRAW.style_delimiter + LAlternateParameterFormats).IndexOf(ADRAW.style_delimiter + needle1) + 1;
                if (StartParam == 0) goto ExitPick;
                int OnPastParam = StartParam + needle1.Length;
                // Writing d for the delimiter, list "AdBdPd" with style "A" and type "B" gives
                // needle1 "AdBd", StartParam 1 and OnPastParam 5. The next d at or after index 4
                // is at index 5, so StartParam becomes 6 and Substring(4, 1) returns "P".
                StartParam = LAlternateParameterFormats.IndexOf(ADRAW.style_delimiter, OnPastParam - 1) + 1;
                return LAlternateParameterFormats.Substring(OnPastParam - 1, StartParam - OnPastParam);
            }
        ExitPick:
            return default_pix;
        }

        /// <summary>
        /// Resets the per-model fields that Scan_graphics_output fills from one model's section.
        /// </summary>
        public static void AmpInitialize(ref ADRAW.Amptype theAmp)
        {
            theAmp.convergence = "";
            theAmp.cminIsAvailable = false;
            theAmp.found_macros = "";
            theAmp.standardized = false;
            theAmp.smc = false;
        }

        /// <summary>
        /// Returns gg_status, or -1 when an exception occurs. In the -1 case it also sets
        /// Dirty.dirty_flag_amp to GG_ERROR. Either way it leaves the output button enabled or
        /// disabled to match the outcome.
        /// </summary>
        public static int Scan_graphics_output()
        {
            int return_value = 0;
            CZenraraStreamReader g = null;
            // Length 2 leaves slot 1 for the first name and slot 0 unused. Add_to_stringlist grows
            // the arrays, and its return value becomes the current count.
            gg_models = new string[2];
            gg_groups = new string[2];
            int errorCode = 0;
            bool at_least_one_apparently_good_model = false;
            int model_counter;
            int group_counter;
            try
            {
                Dirty.CheckFileDatesAndUpdateDirtyFlags();
                // The status starts from the dirty flag computed from file dates.
                gg_status = Dirty.dirty_flag_amp;      // COMPARE THE TWO DATES
                if (gg_status == GG_DOESNTEXIST)
                    goto Exit_label;
                // Below GG_STRUCTURE, the status is raised to Isdirty_amp() when that value is
                // larger, so the worse of the two readings is kept.
                if (gg_status < GG_STRUCTURE)
                {
                    if (Module1d.Isdirty_amp() > gg_status)
                        gg_status = Module1d.Isdirty_amp();
                }
                // The button stays disabled while parsing. Exit_label re-enables it only on a good
                // outcome.
                ValidateModelListAndOutputButtonIfNeeded(false);
                // GG_CONSTRAINTS and above (structure, unexpected, missing, obsolete, error) skip
                // parsing and return that status.
                if (gg_status > GG_APPEARANCE)
                    goto Exit_label;

                //VERIFY THAT EXPECTED NUMBER OF MODELS EXIST
                model_counter = 0;
                group_counter = 0;
                // [2, 2, 9] gives room for model 1, group 1 and kinds 1 to 8. Index 0 of each
                // dimension is left as spare, and the arrays are grown by one as further models or
                // groups appear.
                EstimatesWithStandardErrors = new List<TEstimateWithStandardError>[2, 2, 9];

                // AMPTYPE USES INDEXING AT 1 INSTEAD OF 0!!!
                ADRAW.amp = new ADRAW.Amptype[2];
                AmpInitialize(ref ADRAW.amp[1]); // Initialize

                g = Open_graphics_output(ref errorCode);
            }
            catch (Exception Exc)
            {
                // A failure before the reader exists skips the close step and goes straight to the
                // error status.
                goto Error_exit2;
            }
            try
            {
                // Both -1 and -2 from Open_graphics_output are reported as GG_DOESNTEXIST.
                if (errorCode <= 0)
                {
                    gg_status = GG_DOESNTEXIST;
                    goto Exit_label;
                }

                string gString1 = g.DoLineInput();
                // The first line is a version header, and a rejected version stops the scan as
                // GG_OBSOLETEFORMAT.
                if (!AMPSupport.AmpVersionIsOK(gString1))
                {
                    gg_status = GG_OBSOLETEFORMAT;
                    goto Exit_label;
                }

                bool localDataModel = false;
                while (true)
                {
                    if (g.AtEof())
                        break;
                    gString1 = g.DoLineInput();
                    if (string.Equals(gString1, "$EndFile", StringComparison.OrdinalIgnoreCase))
                        break;
                    if (string.Equals(gString1, "$Bin", StringComparison.OrdinalIgnoreCase))
                    {
                        Trace.Assert(false, "Should never occur.");
                        AMPSupport.BinSkip(g);
                    }
                    else if (string.Equals(gString1, "$SList", StringComparison.OrdinalIgnoreCase))
                    {
                        Trace.Assert(false, "Should never occur.");
                        AMPSupport.SListSkip(g);
                    }
                    else if (gString1.Length > 0)
                    {
                        if (Strings.Asc(gString1) == Strings.Asc("$"))
                        {
                            if (gString1.ToLower().StartsWith("$error="))
                            {
                                gg_status = GG_ERROR;
                                goto Exit_label;
                            }
                            else if (gString1.ToLower().StartsWith("$model="))
                            {
                                // Substring(7) drops the seven characters of "$model=".
                                string modelName = gString1.Substring(7);
                                // The four reference models are compared by their localized names.
                                // When one matches, localDataModel makes the loop skip every
                                // following section up to the next "$model=" line, and the model
                                // is not counted.
                                if (string.Equals(modelName, Rr.StringFromSource("710_Saturated model"), StringComparison.OrdinalIgnoreCase))
                                    localDataModel = true;
                                else if (string.Equals(modelName, Rr.StringFromSource("727_Independence model"), StringComparison.OrdinalIgnoreCase))
                                    localDataModel = true;
                                else if (string.Equals(modelName, Rr.StringFromSource("711_Null model"), StringComparison.OrdinalIgnoreCase))
                                    localDataModel = true;
                                else if (string.Equals(modelName, Rr.StringFromSource("728_Zero model"), StringComparison.OrdinalIgnoreCase))
                                    localDataModel = true;
                                else
                                    localDataModel = false;

                                if (!localDataModel)
                                {
                                    // return_value is reset for each counted model and then serves
                                    // as the group index for that model's sections.
                                    return_value = 0;
                                    if (model_counter == 0)
                                    {
                                        model_counter = 1;
                                        gg_models[1] = gString1.Substring(7);
                                    }
                                    else
                                    {
                                        // From the second counted model on, names are appended.
                                        // When the count passes the model dimension's upper bound,
                                        // the estimates and ADRAW.amp are grown by one slot.
                                        model_counter = MODULE2.Add_to_stringlist(ref gg_models, gString1.Substring(7));
                                        // IS "EstimatesWithStandardErrors" LARGE NUFF
                                        if (model_counter > EstimatesWithStandardErrors.GetUpperBound(0))
                                        {
                                            int ub1 = EstimatesWithStandardErrors.GetUpperBound(0);
                                            int ub2 = EstimatesWithStandardErrors.GetUpperBound(1);
                                            int ub3 = EstimatesWithStandardErrors.GetUpperBound(2);
                                            TempEstimatesWithStandardErrors = new List<TEstimateWithStandardError>[ub1 + 1, ub2 + 1, ub3 + 1];
                                            for (int x = 1; x <= ub1; x++)
                                                for (int y = 1; y <= ub2; y++)
                                                    for (int z = 1; z <= ub3; z++)
                                                        TempEstimatesWithStandardErrors[x, y, z] = EstimatesWithStandardErrors[x, y, z];

                                            // Data is copied into a same-sized temporary and back
                                            // into an array one larger in the model dimension.
                                            // Only indices from 1 up are copied, since index 0 is
                                            // unused. For example, with upper bound 1 and a second
                                            // model, the new array is [3, ub2 + 1, 9].
                                            EstimatesWithStandardErrors = new List<TEstimateWithStandardError>[ub1 + 2, ub2 + 1, ub3 + 1];
                                            for (int x = 1; x <= ub1; x++)
                                                for (int y = 1; y <= ub2; y++)
                                                    for (int z = 1; z <= ub3; z++)
                                                        EstimatesWithStandardErrors[x, y, z] = TempEstimatesWithStandardErrors[x, y, z];

                                            ub1 = ub1 + 1; // INCREASE EXTENTS
                                            // TO ZERO
                                            for (int y = 1; y <= ub2; y++)
                                                for (int z = 1; z <= ub3; z++)
                                                    EstimatesWithStandardErrors[ub1, y, z] = null;

                                            // amp_temp has length equal to the new upper bound,
                                            // which holds the old entries 1 to ub1 - 1. ADRAW.amp
                                            // is then reallocated one longer, the old entries are
                                            // copied back through AmpTypeOpEquals, and the new
                                            // slot is initialized. For example, ub1 = 2 keeps
                                            // amp[1] and initializes amp[2].
                                            ADRAW.Amptype[] amp_temp = new ADRAW.Amptype[ub1];
                                            for (int Index = 1; Index < ub1; Index++)
                                                ADRAW.AmpTypeOpEquals(ref amp_temp[Index], ADRAW.amp[Index]);

                                            ADRAW.amp = new ADRAW.Amptype[ub1+1];

                                            for (int Index = 1; Index < ub1; Index++)
                                                ADRAW.AmpTypeOpEquals(ref ADRAW.amp[Index], amp_temp[Index]);
                                            // Initialize it
                                            AmpInitialize(ref ADRAW.amp[ub1]);
                                        }
                                    }

                                }
                            }
                            else
                            {
                                if (localDataModel) goto TopWhileLoop; // if data (not model) then go to end

                                if (gString1.ToLower().StartsWith("$group="))
                                {
                                    // Group names are recorded only under the first model. A later
                                    // model just advances return_value per "$group=" line, so its
                                    // n-th group's sections are stored at group index n.
                                    if (model_counter == 1)
                                    {
                                        if (group_counter == 0)
                                        {
                                            group_counter = 1;
                                            gg_groups[1] = gString1.Substring(7);
                                        }
                                        else
                                        {
                                            group_counter = MODULE2.Add_to_stringlist(ref gg_groups, gString1.Substring(7));
                                            // IS "EstimatesWithStandardErrors" LARGE NUFF
                                            if (group_counter > EstimatesWithStandardErrors.GetUpperBound(1))
                                            {
                                                int ub1 = EstimatesWithStandardErrors.GetUpperBound(0);
                                                int ub2 = EstimatesWithStandardErrors.GetUpperBound(1);
                                                int ub3 = EstimatesWithStandardErrors.GetUpperBound(2);
                                                TempEstimatesWithStandardErrors = new List<TEstimateWithStandardError>[ub1 + 1, ub2 + 1, ub3 + 1];
                                                for (int x = 1; x <= ub1; x++)
                                                    for (int y = 1; y <= ub2; y++)
                                                        for (int z = 1; z <= ub3; z++)
                                                            TempEstimatesWithStandardErrors[x, y, z] = EstimatesWithStandardErrors[x, y, z];

                                                EstimatesWithStandardErrors = new List<TEstimateWithStandardError>[ub1 + 1, ub2 + 2, ub3 + 1];
                                                for (int x = 1; x <= ub1; x++)
                                                    for (int y = 1; y <= ub2; y++)
                                                        for (int z = 1; z <= ub3; z++)
                                                            EstimatesWithStandardErrors[x, y, z] = TempEstimatesWithStandardErrors[x, y, z];

                                                ub2 = ub2 + 1; // INCREASE EXTENTS
                                                // TO ZERO
                                                for (int x = 1; x <= ub1; x++)
                                                    for (int z = 1; z <= ub3; z++)
                                                        EstimatesWithStandardErrors[x, ub2, z] = null;
                                            }
                                        }
                                        return_value = group_counter;
                                    }
                                    else if (model_counter > 1)
                                        return_value = return_value + 1;
                                }
                                else if (string.Equals(gString1, "$Regression Weights:", StringComparison.OrdinalIgnoreCase))
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_REGRESSION_WEIGHTS] = ReadListOfEstimatesWithStandardErrors(g);
                                else if (string.Equals(gString1, "$Standardized Regression Weights:", StringComparison.OrdinalIgnoreCase))
                                {
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_STANDARDIZED_REGRESSION_WEIGHTS] = ReadListOfEstimatesWithStandardErrors(g);
                                    // Standardized weights and correlations set the standardized
                                    // flag, and squared multiple correlations set the smc flag.
                                    // Show_model_group reads these flags to decide whether to load
                                    // those kinds.
                                    ADRAW.amp[model_counter].standardized = true;
                                }
                                else if (string.Equals(gString1, "$Covariances:", StringComparison.OrdinalIgnoreCase))
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_COVARIANCES] = ReadListOfEstimatesWithStandardErrors(g);
                                else if (string.Equals(gString1, "$Correlations:", StringComparison.OrdinalIgnoreCase))
                                {
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_CORRELATIONS] = ReadListOfEstimatesWithStandardErrors(g);
                                    ADRAW.amp[model_counter].standardized = true;
                                }
                                else if (string.Equals(gString1, "$Variances:", StringComparison.OrdinalIgnoreCase))
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_VARIANCES] = ReadListOfEstimatesWithStandardErrors(g);
                                else if (string.Equals(gString1, "$Squared Multiple Correlations:", StringComparison.OrdinalIgnoreCase))
                                {
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_SQUARED_MULTIPLE_CORRELATIONS] = ReadListOfEstimatesWithStandardErrors(g);
                                    ADRAW.amp[model_counter].smc = true;
                                }
                                else if (string.Equals(gString1, "$Means:", StringComparison.OrdinalIgnoreCase))
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_MEANS] = ReadListOfEstimatesWithStandardErrors(g);
                                else if (string.Equals(gString1, "$Intercepts:", StringComparison.OrdinalIgnoreCase))
                                    EstimatesWithStandardErrors[model_counter, return_value, GG1_INTERCEPTS] = ReadListOfEstimatesWithStandardErrors(g);
                                else if (gString1.ToLower().StartsWith("$convergence="))
                                    ADRAW.amp[model_counter].convergence = gString1.Substring(13);
                                else
                                {
                                    if (gString1.ToLower().StartsWith("$datetime"))
                                        goto TopWhileLoop;
                                    // "$datetime" lines are ignored. Any other line containing "="
                                    // is appended to found_macros followed by "$". For example,
                                    // "$cmin=12.3" turns an empty found_macros into "$cmin=12.3$".
                                    // A case-sensitive "$cmin=" prefix also sets cminIsAvailable.
                                    int equalsPos = gString1.IndexOf("=") + 1;
                                    if (equalsPos > 0)
                                    {
                                        if (gString1.StartsWith("$cmin="))
                                            ADRAW.amp[model_counter].cminIsAvailable = true;
                                        ADRAW.amp[model_counter].found_macros = (ADRAW.amp[model_counter].found_macros + gString1) + "$";
                                    }
                                }
                            }
                        }
                    }
// A C# label must be followed by a statement, so this placeholder lets TopWhileLoop sit at the end
// of the loop body.
TopWhileLoop:
                    bool dummy = true;
                }
                // The number of groups read must equal the number of entries in the group list
                // box, or the scan reports GG_UNEXPECTED.
                if (group_counter != ADRAW.cmf.MFGroupList.ItemsCount())
                {
                    gg_status = GG_UNEXPECTED;
                    goto Exit_label;
                }
                // CHECK THAT NAMES ARE RIGHT
                for (int ModelIndex = 1; ModelIndex <= group_counter; ModelIndex++)
                {
                    // The list box is 0-based and gg_groups is 1-based. Both names are normalized
                    // by Label_to_zenrara and compared without regard to case.
                    string TempDoThingsHaveTheSameNames = ADRAW.cmf.MFGroupList.ItemString(ModelIndex - 1);
                    if (!string.Equals(Module1d.Label_to_zenrara(TempDoThingsHaveTheSameNames), Module1d.Label_to_zenrara(gg_groups[ModelIndex]), StringComparison.OrdinalIgnoreCase))
                    {
                        gg_status = GG_UNEXPECTED;
                        goto Exit_label;
                    }
                }
                for (int ModelIndex = 1; ModelIndex <= model_counter; ModelIndex++)
                {
                    string adj_model_name = gg_models[ModelIndex];
                    // A model is marked "OK: " only when its convergence text is exactly "Minimum
                    // was achieved", ignoring case, and a "$cmin=" line was seen. Otherwise it is
                    // marked "XX: ".
                    if (string.Equals(ADRAW.amp[ModelIndex].convergence, "Minimum was achieved", StringComparison.OrdinalIgnoreCase) & ADRAW.amp[ModelIndex].cminIsAvailable)
                    {
                        adj_model_name = "OK: " + CodeOnly_ZenraraGraphics.StripOKPrefix(adj_model_name);
                        at_least_one_apparently_good_model = true;
                    }
                    else
                        adj_model_name = "XX: " + CodeOnly_ZenraraGraphics.StripOKPrefix(adj_model_name);
                    // A name that differs from the matching model list entry sets GG_UNEXPECTED.
                    // The loop still continues and relabels every model.
                    if (!string.Equals(CodeOnly_ZenraraGraphics.StripOKPrefix(adj_model_name), CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(ModelIndex - 1)), StringComparison.OrdinalIgnoreCase))
                        gg_status = GG_UNEXPECTED;
                    ADRAW.cmf.MFmodelList.SetItem(ModelIndex - 1, adj_model_name);
                }
            }
            catch (System.Exception e)
            {
                // A failure while parsing, including a wrong-format exception from
                // ReadListOfEstimatesWithStandardErrors, closes the reader at Error_exit and falls
                // through to Error_exit2.
                goto Error_exit;
            }
        // The button is enabled only when the status is up to date or appearance-only and at least
        // one model is marked "OK: ".
        Exit_label:
            if ((gg_status <= GG_APPEARANCE) && at_least_one_apparently_good_model)
            {
                ValidateModelListAndOutputButtonIfNeeded(true);
            }
            else
            {
                ValidateModelListAndOutputButtonIfNeeded(false);
            }

            if (g != null)
            {
                g.DoClose();
            }
            return gg_status;
        Error_exit:

            if (g != null)
            {
                g.DoClose();
            }
        Error_exit2:
            Dirty.dirty_flag_amp = GG_ERROR;
            ValidateModelListAndOutputButtonIfNeeded(false);
            return -1;
        }

        /// <summary>
        /// Indexed [model, group, GG1 kind], with index 0 of each dimension unused. Until
        /// Scan_graphics_output replaces it, this empty array makes every index out of range.
        /// </summary>
        internal static List<TEstimateWithStandardError>[,,] EstimatesWithStandardErrors = new List<TEstimateWithStandardError>[0,0,0];
        /// <summary>
        /// Scratch copy used only while EstimatesWithStandardErrors is being grown.
        /// </summary>
        private static List<TEstimateWithStandardError>[,,] TempEstimatesWithStandardErrors = new List<TEstimateWithStandardError>[0,0,0];

        /// <summary>
        /// One "$p" record from the amp file, with every field kept as raw text. Insert_value reads
        /// only the two names and the estimate.
        /// </summary>
        internal class TEstimateWithStandardError
        {
            internal string variableName1;
            internal string variableName2;
            internal string estimate;
            internal string standardError;
            internal string criticalRatio;
            internal string parName;
        }
        
        /// <summary>
        /// Reads records up to a "$x" token. Each record is a "$p" token, two names read with
        /// InputString, and four lines read with DoLineInput (estimate, standard error, critical
        /// ratio, parameter name). Any other token throws, which Scan_graphics_output catches. A
        /// "$x" read at once gives an empty list rather than null.
        /// </summary>
        private static List<TEstimateWithStandardError> ReadListOfEstimatesWithStandardErrors(CZenraraStreamReader ampReader)
        {
            var estimates = new List<TEstimateWithStandardError>();
            while (true)
            {
                string gString1 = ampReader.InputString();
                if (string.Equals(gString1, "$x", StringComparison.OrdinalIgnoreCase))
                    break;

                if (!string.Equals(gString1, "$p", StringComparison.OrdinalIgnoreCase))
                    throw new Exception(Rr.NoTranslate("The AMP file is in the wrong format."));

                TEstimateWithStandardError model_coef = new TEstimateWithStandardError
                {
                    variableName1 = ampReader.InputString(),
                    variableName2 = ampReader.InputString(),
                    estimate = ampReader.DoLineInput(),
                    standardError = ampReader.DoLineInput(),
                    criticalRatio = ampReader.DoLineInput(),
                    parName = ampReader.DoLineInput()
                };
                estimates.Add(model_coef);
                bool dummy = true;
            }

            return estimates;
        }

        public static void ShowCurrentModelGroup()
        {
            // The group list box is 0-based, while groups in EstimatesWithStandardErrors start at
            // 1, hence the +1.
            Show_model_group(MformCode.ModelNumberFromControls(), ADRAW.cmf.MFGroupList.SelectedIndex+1, MformCode.FormatNumberFromControls());
        }

        /// <summary>
        /// Maps normalized names to indices in ADRAW.qq[1..NObjects] for the keys Insert_value
        /// looks up. Paths use the Obj1 name, "(", then the Obj2 name; covariances put the
        /// ordinally larger name first, ignoring case; observed and unobserved variables use their
        /// own name. Label_to_zenrara normalizes the captions the same way as the names compared in
        /// Scan_graphics_output.
        /// </summary>
        public static void MakePathAndCovCollections(ref IntegerDictionary Paths, ref IntegerDictionary Covariances, ref IntegerDictionary Variables)
        {
            Paths = new IntegerDictionary();
            Covariances = new IntegerDictionary();
            Variables = new IntegerDictionary();
            for (int ie = 1; ie <= ADRAW.NObjects; ie++)
            {
                switch (ADRAW.qq[ie].o_type)
                {
                    case Pd.PDElementType.o_type_path:
                        {
                            string var1 = ADRAW.qq[ADRAW.qq[ie].Obj1].NameOrCaption;
                            string var2 = ADRAW.qq[ADRAW.qq[ie].Obj2].NameOrCaption;
                            var1 = Module1d.Label_to_zenrara(var1);
                            var2 = Module1d.Label_to_zenrara(var2);
                            Paths.Add(var1 + "(" + var2, ie);
                            break;
                        }

                    case Pd.PDElementType.o_type_covar:
                        {
                            string var1 = ADRAW.qq[ADRAW.qq[ie].Obj1].NameOrCaption;
                            string var2 = ADRAW.qq[ADRAW.qq[ie].Obj2].NameOrCaption;
                            var1 = Module1d.Label_to_zenrara(var1);
                            var2 = Module1d.Label_to_zenrara(var2);
                            if (string.Compare(var1, var2, StringComparison.OrdinalIgnoreCase) > 0)
                                Covariances.Add(var1 + "(" + var2, ie);
                            else
                                Covariances.Add(var2 + "(" + var1, ie);
                            break;
                        }

                    case Pd.PDElementType.o_type_var_obs:
                    case Pd.PDElementType.o_type_var_unobs:
                        {
                            string var1 = ADRAW.qq[ie].NameOrCaption;
                            var1 = Module1d.Label_to_zenrara(var1);
                            Variables.Add(var1, ie);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Same key scheme as MakePathAndCovCollections, but over ADRAW.ag_objects[igroup]. Path
        /// and covariance endpoints are resolved inside that group's collection, and each element's
        /// MyIndex is stored as the value.
        /// </summary>
        public static void MakePathAndCovCollectionsForGroup(int igroup, ref IntegerDictionary Paths, ref IntegerDictionary Covariances, ref IntegerDictionary Variables)
        {
            Paths = new IntegerDictionary();
            Covariances = new IntegerDictionary();
            Variables = new IntegerDictionary();
            var currentGroupWithoutGlobalVariables = ADRAW.ag_objects[igroup];
            foreach (var groupObject in currentGroupWithoutGlobalVariables)
            {
                int ie = groupObject.MyIndex;
                switch (groupObject.o_type)
                {
                    case Pd.PDElementType.o_type_path:
                        {
                            string var1 = currentGroupWithoutGlobalVariables[groupObject.Obj1].NameOrCaption;
                            string var2 = currentGroupWithoutGlobalVariables[groupObject.Obj2].NameOrCaption;
                            var1 = Module1d.Label_to_zenrara(var1);
                            var2 = Module1d.Label_to_zenrara(var2);
                            Paths.Add(var1 + "(" + var2, ie);
                            break;
                        }

                    case Pd.PDElementType.o_type_covar:
                        {
                            string var1 = currentGroupWithoutGlobalVariables[groupObject.Obj1].NameOrCaption;
                            string var2 = currentGroupWithoutGlobalVariables[groupObject.Obj2].NameOrCaption;
                            var1 = Module1d.Label_to_zenrara(var1);
                            var2 = Module1d.Label_to_zenrara(var2);
                            if (string.Compare(var1, var2, StringComparison.OrdinalIgnoreCase) > 0)
                                Covariances.Add(var1 + "(" + var2, ie);
                            else
                                Covariances.Add(var2 + "(" + var1, ie);
                            break;
                        }

                    case Pd.PDElementType.o_type_var_obs:
                    case Pd.PDElementType.o_type_var_unobs:
                        {
                            string var1 = groupObject.NameOrCaption;
                            var1 = Module1d.Label_to_zenrara(var1);
                            Variables.Add(var1, ie);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Sets the current model, style and group, and for a model above 0 refreshes each object's
        /// picture for the format before loading the estimates. With model 0 it only sets those
        /// current values.
        /// </summary>
        public static void Show_model_group(int m, int G, int FormatNumber_Renamed)
        {
            ADRAW.gCurrentModel = m;
            ADRAW.gCurrentStyle = FormatNumber_Renamed;
            Module1d.MakeCurrentGroup(G);
            IntegerDictionary Paths = null;
            IntegerDictionary Covariances = null;
            IntegerDictionary Variables = null;
            if (ADRAW.gCurrentModel > 0)
            {
                MakePathAndCovCollections(ref Paths, ref Covariances, ref Variables);
                for (int ie = 1; ie <= ADRAW.NObjects; ie++)
                {
                    ADRAW.qq[ie].Set_object_picture(FormatNumber_Renamed);
                }

                // Standardized kinds are loaded first when flagged, then the unstandardized ones.
                // Because each Jformat call starts from the Value1 left by the previous one,
                // changing this order changes the final text.
                if (ADRAW.amp[m].standardized)
                {
                    if (Insert_value(m, G, GG1_STANDARDIZED_REGRESSION_WEIGHTS, Paths)) goto Exit_label;
                    if (Insert_value(m, G, GG1_CORRELATIONS, Covariances)) goto Exit_label;
                }
                if (ADRAW.amp[m].smc)
                {
                    if (Insert_value(m, G, GG1_SQUARED_MULTIPLE_CORRELATIONS, Variables)) goto Exit_label;
                }
                if (Insert_value(m, G, GG1_REGRESSION_WEIGHTS, Paths)) goto Exit_label;
                if (Insert_value(m, G, GG1_COVARIANCES, Covariances)) goto Exit_label;
                if (Insert_value(m, G, GG1_VARIANCES, Variables)) goto Exit_label;
                if (Insert_value(m, G, GG1_INTERCEPTS, Variables)) goto Exit_label;
                if (Insert_value(m, G, GG1_MEANS, Variables)) goto Exit_label;
                // After all kinds are written, Remove_jformat post-processes every object's Value1
                // according to its type, and the diagram is copied to the alternate view.
                for (int ie = 1; ie <= ADRAW.NObjects; ie++)
                {
                    ADRAW.qq[ie].Value1 = Module1e.Remove_jformat(ADRAW.qq[ie].o_type, ADRAW.qq[ie].Value1);
                }
                ADRAW.mf_wpf.CopyPathDiagramToAlternateView();
            }

            return;
            // Reached only when an Insert_value call returns true, in which case the current group
            // is reset from the list box instead of finishing the display steps.
            Exit_label:;
            Module1d.SetCurrentGroupFromListbox();
        }

        /// <summary>
        /// Picks a format by magnitude. Zero is checked first and uses an empty format even when
        /// xmin is 0 or more. |d| &gt;= XMax uses FmtMax, |d| &lt;= xmin uses FmtMin, and any other
        /// value uses Fmt. For example, d = -2500 with XMax = 1000 takes FmtMax.
        /// </summary>
        public static string LFormat(double d, string Fmt, double XMax, string FmtMax, double xmin, string FmtMin)
        {
            string result;
            double xabs = Math.Abs(d);
            if (d == 0)
                result = Strings.Format(d, "");
            else if (xabs >= XMax)
                result = Strings.Format(d, FmtMax);
            else if (xabs <= xmin)
                result = Strings.Format(d, FmtMin);
            else
                result = Strings.Format(d, Fmt);
            // An empty formatted result falls back to ".000", so 0.5 becomes ".500" when the
            // current culture uses a period as its decimal separator.
            if (string.IsNullOrEmpty(result))
            {
                result = d.ToString(".000");
            }
            return result;
        }

    } // Module
} // Namespace
