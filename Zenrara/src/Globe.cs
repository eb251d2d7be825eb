using System;
using System.Printing;
using LD;
using static System.StringComparison;
using static System.Windows.Forms.CheckState;

namespace Zenrara
{
    /// <summary>
    /// These are miscellaneous routines that ordinary Basic files cannot
    /// use because we don't want to allow the assumptions that are associated
    /// with them.
    /// </summary>
    static class Globe
    {
        public static void AddAGroup()
        {
                //Stow the current group number, so we don't forget anything.
            MODULE1.Stow_current_group();
            Module1d.Make_dirty(3);
            
            // The new element list is added before ngroups goes up, so ag_objects[ngroups] can be
            // filled once the count is raised.
            ADRAW.ag_objects.Add(new PDElementCollection());
                //ADRAW.ag_objects is a CollectionBase of PDElementCollection.

#pragma warning restore IDE1006
            Module1e.Need(CPublicVariables.dbGraphics.ngroups + 1, 0);
            CPublicVariables.dbGraphics.ngroups++;

            Module1e.AddGroupToListboxAndSaveGroupName(MODULE1.GroupNumberTextUnique(CPublicVariables.dbGraphics.ngroups));

            if (ADRAW.InterfacePropertiesForm.DistinctCheck.CheckState == Checked)
            {
                //If this will have its own distinct model, we need to get rid
                //of all the elements from whatever is being copied. To do
                //so, we set the number of elements to 0.
                CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].NObjects = 0;
                CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].SyntaxText = "";
                CPublicVariables.dbGraphics.DbClearDbciAndDataDimensions(CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups]);
            }
            else
            {
                //If this will not have its own distinct model, we copy the model from the first group.
                CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].NObjects = CPublicVariables.dbGraphics.ag[1].NObjects;
                // The syntax text is cleared in both branches; only the element count and the
                // copied elements differ.
                CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].SyntaxText = "";
                // Elements are counted from 1. Each one is copied into a fresh PDElement, so
                // editing the new group's diagram does not change group 1.
                for (int I = 1, loopTo = CPublicVariables.dbGraphics.ag[1].NObjects; I <= loopTo; I++)
                {
                    var MyElt = new PDElement();
                    PDElement pdeXX = ADRAW.ag_objects[1][I];
                    MyElt.OpEquals(pdeXX);
                    ADRAW.ag_objects[CPublicVariables.dbGraphics.ngroups].Add(MyElt);
                }

                CPublicVariables.dbGraphics.DbClearDbciAndDataDimensions(CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups]);
            }

            // This runs after either branch, so every new group starts pointed at the working data
            // file and set to use the default file.
            DbFileRelated.SetDbciToWorkingFile(CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups]);

            CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].Dbci.DataFileSpecified = true;
            CPublicVariables.dbGraphics.ag[CPublicVariables.dbGraphics.ngroups].Dbci.UseDefaultDataFile = true;

            EnableOrDisableDistinctCheck();
        }

        public static void RemoveAGroup(int GroupNumber)
        {
            GRAPHOUT.InvalidateAllOutputControls();
            //Don't update the syntax here-- it may slow things down a lot!

            MODULE1.Stow_current_group();

            // The check comes after the current group is stowed and before anything is shifted or
            // removed, so a refused removal leaves the groups as they were.
            if (CPublicVariables.dbGraphics.ngroups < 2)
            {
                DbFileRelated.TranslateRaise("306_You must retain at least one group.", null, null);
            }

            // Each group from GroupNumber onward takes the contents of the next one, which closes
            // the gap; the last slot keeps a stale copy, and lowering ngroups below drops it from
            // use. For example, removing group 2 of 4 copies 3 into 2 and 4 into 3, leaving
            // ngroups at 3.
            for (int I = GroupNumber, loopTo = CPublicVariables.dbGraphics.ngroups - 1; I <= loopTo; I++)
            {
                int regressionLine277 = I + 1;
                CPublicVariables.dbGraphics.ag[I].OpEquals((CPublicVariables.dbGraphics.ag[regressionLine277]));
            }

            ADRAW.ag_objects.Remove(GroupNumber);
            CPublicVariables.dbGraphics.ngroups--;

            // The list box is zero-based while groups count from 1.
            ADRAW.cmf.MFGroupList.ItemsRemoveAt(GroupNumber - 1);

            // Clearing the selection first makes selecting index 0 a real change even if it was
            // already selected, before the current group is reset from the list box.
            ADRAW.cmf.MFGroupList.SetSelectedIndex(-1, false);
            ADRAW.cmf.MFGroupList.SetSelectedIndex(0, false);
            Module1d.SetCurrentGroupFromListbox();

            EnableOrDisableDistinctCheck();
            Module1d.Make_dirty(3);
        }

        public static void EnableOrDisableDistinctCheck()
        {
            System.Windows.Forms.CheckBox cbDtc = ADRAW.InterfacePropertiesForm.DistinctCheck;
            // The box can be used with one group, or when it is unchecked. Once it is checked with
            // more than one group, it stays locked.
            cbDtc.Enabled = CPublicVariables.dbGraphics.ngroups == 1 || (cbDtc.CheckState == Unchecked);
            // Apparently, we DO want to be able to control the correspondences
            // or lack of such for multiple groups, since the use of
            // multiple groups is, at least in my mind, for multiple
            // ways of running the same model!
        }

        /// <summary>
        /// This routine finds the best index for a list of 10 (0 to 9) elements
        /// that starts with 0. The list must reflect equal spacing, ascending, and
        /// be of type single.
        /// </summary>
        /// <param name="target">
        /// The target value; out-of-bounds values give the first or last index.
        /// </param>
        /// <returns>
        /// The best index.
        /// </returns>
        public static int BestIndex09(float target)
        {
            return GeneralBestIndex(target, First: 0.0f, Delta: 1.0f, xListCount1: 9);
        }

        
        /// <summary>
        /// xListCount1 is the last valid index, one less than the item count, and the result always
        /// falls in 0..xListCount1.
        /// </summary>
        private static int GeneralBestIndex(float target, float First, float Delta, int xListCount1)
        {
            //Returns what the best index would be
            //for a list with first item First and
            //sequential items on multiples of Delta
            //away from the first item. If the target is
            //off-list, the first or last item comes back as
            //the answer.

            int res = Convert.ToInt32((target - First) / Delta);
            if (res < 0)
            {
                res = 0;
            }
            if (res > xListCount1)
            {
                res = xListCount1;
            }
            return res;
        }

        /// <summary>
        /// Sized 59 so that slots 1 through NCleanControls are usable; CleanControlsInit makes 58
        /// calls, one for each slot.
        /// </summary>
        static readonly string[] CleanControls_V = new string[59];
        static bool CleanControlsInitialize = false;
        static int CleanControlsDirtyLevel = 0;
        const int NCleanControls = 58;

        /// <summary>
        /// Store or compare the values of all controls whose numbers the user might wish to
        /// change in order to change the behavior of the program when reruning old analyses.
        /// </summary>
        /// <param name="ControlIndex">Increment upon calling</param>
        public static void Cci0(ref int ControlIndex, System.Windows.Forms.Control C)
        {
            // The index is bumped before the store, so slot 0 is never used and the first control
            // lands in slot 1. With 58 controls the last lands in slot 58, which the 59-element
            // array just holds.
            ControlIndex += 1;
            if (CleanControlsInitialize)
            {
                // A control of any other type still uses up a slot but is neither stored nor
                // compared.
                if (C is System.Windows.Forms.TextBox)
                {
                    CleanControls_V[ControlIndex] = C.Text;
                }
                else if (C is System.Windows.Forms.CheckBox cb)
                {
                    // The numeric CheckState is stored so that Indeterminate stays distinct from
                    // Checked and Unchecked.
                    CleanControls_V[ControlIndex] = ((int)cb.CheckState).ToString();
                }
                else if (C is System.Windows.Forms.RadioButton rb)
                {
                    CleanControls_V[ControlIndex] = rb.Checked.ToString();
                }
            }
            else
            {
                if (C is System.Windows.Forms.TextBox)
                {
                    // Only this branch compares; the store branch leaves CleanControlsDirtyLevel
                    // alone, so the whole pass returns 0 after initializing. Text is compared
                    // ignoring case, so changing only the case of a value does not count as an
                    // edit.
                    if (!string.Equals(CleanControls_V[ControlIndex], C.Text, OrdinalIgnoreCase))
                    {
                        CleanControlsDirtyLevel = 3;
                    }
                }
                else if (C is System.Windows.Forms.CheckBox cb)
                {
                    if (!string.Equals(CleanControls_V[ControlIndex], ((int)cb.CheckState).ToString(), OrdinalIgnoreCase))
                    {
                        CleanControlsDirtyLevel = 3;
                    }
                }
                else if (C is System.Windows.Forms.RadioButton rb)
                {
                    if (!string.Equals(CleanControls_V[ControlIndex], rb.Checked.ToString(), OrdinalIgnoreCase))
                    {
                        CleanControlsDirtyLevel = 3;
                    }
                }
            }
        }

        /// <summary>
        /// This procedure establishes the initial values or checks
        /// whether said controls' values are different from their initialized
        /// values, in which case the CleanControlsDirtyLevel is set to 3.
        /// </summary>
        /// <param name="Initialize">If true, we are initializing the values of all
        /// the controls; if false, we're checking them</param>
        /// <returns>
        /// A number indicating how dirty the library is (0 for completely clean,
        /// 3 for completely dirty).
        /// </returns>
        public static int CleanControlsInit(bool Initialize)
        {
            int cci = 0;

            // Cci0 reads these shared fields instead of taking parameters, so both must be set
            // before the first Cci0 call. Starting the level at 0 means one changed control is
            // enough to report 3.
            CleanControlsInitialize = Initialize;
            CleanControlsDirtyLevel = 0;
            cci = 0;

            // The order of these calls fixes each control's slot in CleanControls_V, so the
            // storing pass and the checking pass must make the same calls in the same order.
            // Adding, removing or moving a call shifts every slot after it and makes the next
            // check compare against the wrong stored values.
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.DescribeText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ML);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_GLS);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ULS);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_SLS);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionDiscrepancy_ADF);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionIncompleteData_SatInd);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionIncompleteData_Sat);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionIncompleteData_None);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.EmulisrelCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ChicorrectText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.MeansInterceptsCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.Crit1Text);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.Crit2Text);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.IterationText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.FisherText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.NonpositiveCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.UnidentifiedCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionInputBias_ML);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionUseBias_ML);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.TechnicalCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.StandardizedCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.SmcCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.SampleMomCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.DSeparationCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ImpliedMomCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.AllImpliedMomCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ResidualMomCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.TotalEffectsCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.FactorScoresCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.CovestCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.CorestCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.CrdiffCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.NormalityCheckCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ObservedInfoCheck);

            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ModsText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ModsCheck);

            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.DoBootstrapCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootVerifyCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootNormalCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootADFCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootMLCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootGLSCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootSLSCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootULSCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootBSCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootstrapText);

            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ConfidencePCText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ConfidenceBCText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ConfidencePCCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.ConfidenceBCCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.BootFactorText);

            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.DoPermuteCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.PermuteDetailCheck);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.OptionPermute_All);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.PermuteText);
            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.SeedText);

            Cci0(ref cci, ADRAW.AnalysisPropertiesForm.SpecranCheck);


            return CleanControlsDirtyLevel;
        }

        public static void StowShowAndRedraw()
        {
            MODULE1.Stow_current_group();
            GRAPHOUT.ShowCurrentModelGroup();
            MPicturePD.UnHighlightHighlightedObject();
        }

        /// <summary>
        /// For example, "150" with range 0..100 gives "100", "-2" gives "0" and "42.5" stays
        /// "42.5".
        /// </summary>
        public static string StrForceRange(string X, double Low, double High)
        {
            try
            {
                // Parsing and output both use the current culture. Any text that does not parse,
                // including empty text, gives Low instead of raising an error.
                double R = double.Parse(X);
                if (R < Low)
                {
                    R = Low;
                }
                if (R > High)
                {
                    R = High;
                }
                return R.ToString();
            }
            catch
            {
                return Low.ToString();
            }

        }

        public static void Initialize()
        {
            MLoupe.SetControls();

            MFocusRectangle.SetControls();

            MStyles.SetControls();

            MiscOpt.SetControls();
        }
        public static string TheFileNameWithNewExtension(string ext)
        {
            // This assumes the file name ends in a three-character extension, which gets cut off
            // so that ext follows the dot.
            return LD.CDbfile.TheAmwFileName.Substring(0, CDbfile.TheAmwFileName.Length-3) + ext;
        }

        public static void VariousForms_QueryUnload(ref bool cancel)
        {
            // While a lab run is active, closing is always refused and the user is not asked to
            // save.
            if (ADRAW.running_lab)  //So that these vars don't prematurely terminte the thread.
            {
                cancel = true;
            }
            else if (Module1b.Backup_or_cancel(Pd.PDSaveChangesEnum.pdPromptToSaveChanges) == Module1b.ResultOkCancelError.BOC_OK)
            {
                // The window closes only after the save prompt returns OK, and only then is
                // cleanup run with the variables included.
                Module1b.Clean_up(include_vars: true);
                cancel = false;
            }
            else
            {
                cancel = true;
            }
        }
    }
}
