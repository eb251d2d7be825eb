/*
 * Drives a dialog that gives each group of the model a data file and, optionally, a grouping
 * variable and grouping value. The settings live in CPublicVariables.dbGraphics.ag, indexed from 1
 * to ngroups. The list view shows one row per group, refreshed through Displaystring, and its
 * zero-based selection maps to group SelectedIndex + 1, which decides which buttons are enabled.
 * Button, key and context-menu actions funnel into DoButtonClick, which copies the selected group
 * first and puts the copy back when an action fails. The variable and value pickers scan the data
 * file record by record, show a modal child form, and then read the choice from dbVarValResult,
 * the value DbVarValPostResult stores.
 */
using Zenrara;
using ClassLibrary1;
using LibraryColorAccess;
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using static LD.CDbfile;

namespace Zenrara
{
    internal partial class Formclass_Dbfile : System.Windows.Window
    {
    /// <summary>
    /// InitializeComponent must run first because MoreInitialization clears ListView1, which exists
    /// only once the XAML content is built; the file dialog is created here so the file-name action
    /// can pass it to GetTableConnectInfo.
    /// </summary>
    public Formclass_Dbfile()
    {


        this.InitializeComponent();
        OpenFileDialog1 = new OpenFileDialog();
        MoreInitialization();
    }
    /// <summary>
    /// Resets the pooled variables and sets the remembered group count to zero, so the next
    /// activation refreshes no rows and trims the list view down to empty.
    /// </summary>
    public void DbNewModel()
    {


        CPublicVariables.dbGraphics.PooledVariablesInitialize();
        DbFileRelated.SetPreviousNgroups(0);
    }


    /// <summary>
    /// Walks groups 1 to ngroups and points each group flagged UseDefaultDataFile at the working
    /// data file; other groups keep their own file settings, and with ngroups 0 the loop body never
    /// runs.
    /// </summary>
    public void DbSetKindOfData()
    {
        for (int j = 1, loopTo = CPublicVariables.dbGraphics.ngroups; j <= loopTo; j++)
        {
            var gi2 = CPublicVariables.dbGraphics.ag[j];
            if (gi2.Dbci.UseDefaultDataFile)
            {
                DbFileRelated.SetDbciToWorkingFile(gi2);
            }
        }
    }

    /// <summary>
    /// WinForms file dialog created once in the constructor and reused each time the file-name
    /// action asks for a data file.
    /// </summary>
    internal System.Windows.Forms.OpenFileDialog OpenFileDialog1;
    /// <summary>
    /// Last choice posted for a picker: -1 for cancel, 0 to clear the grouping, or a 1-based
    /// position in the list the picker showed; AskGroupingValue and GetGroupSelectionVariable read
    /// it right after their ShowDialog returns.
    /// </summary>
    int dbVarValResult;



    /// <summary>
    /// Stores the picker's choice so the method that opened the picker can act on it once the modal
    /// dialog closes.
    /// </summary>
    public void DbVarValPostResult(int varvalIndex)
    {
        dbVarValResult = varvalIndex;
    }
    /// <summary>
    /// The switch compares case-sensitively, so only the exact text "MS Access" becomes an empty
    /// connect string; every other displayed name is returned unchanged as the connect string.
    /// </summary>
    public string TrueConnectString(string DisplayedConnectString)
    {
        string sConnectString;
        string tempLocal_sConnectString = DisplayedConnectString;
        switch (tempLocal_sConnectString)
        {
            case "MS Access":
                {
                    sConnectString = "";
                    break;
                }

            default:
                {
                    sConnectString = tempLocal_sConnectString;
                    break;
                }
        }

        return sConnectString;
    }

    /// <summary>
    /// Rebuilds the display text for one group through DbFileRelated.MakeString, then re-evaluates
    /// button states because the group's file or grouping may have changed.
    /// </summary>
    private void Displaystring(int GroupNumber)
    {
        DbFileRelated.MakeString(GroupNumber);
        ListboxMayHaveChanged();

    }




    /// <summary>
    /// Becomes true only at the end of Window_Loaded; the selection and checkbox handlers return
    /// early until then, so assigning IsChecked from the global options during loading neither
    /// starts clustering nor flips the other checkbox.
    /// </summary>
    private bool MeIsLoaded = false;
    /// <summary>
    /// Localizes column headers, copies the two global options into the checkboxes, then localizes
    /// the rest of the window; an exception goes to the general handler and leaves MeIsLoaded
    /// false.
    /// </summary>
    private void Window_Loaded(object sender, System.Windows.RoutedEventArgs e)
    {
        try
        {

            colGroupName.Header = ClassLibrary1.Rr.Xr("175_Group Name");
            colFile.Header = ClassLibrary1.Rr.Xr("176_File");
            colVariable.Header = ClassLibrary1.Rr.Xr("177_Variable");
            colValue.Header = ClassLibrary1.Rr.Xr("178_Value");
            colN.Header = ClassLibrary1.Rr.Xr("179_N");

            CheckDataScalingOptions.IsChecked = LD.DbfileModuleCommon.global_UseDataScalingOptions;
            CheckAllowClustering.IsChecked = LD.DbfileModuleCommon.global_AllowClustering;

            ClassLibrary1.Rr.LocalizeControlsOnWindow(this);
            MeIsLoaded = true;
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }



    /// <summary>
    /// Each activation re-syncs the list view rows with the current groups.
    /// </summary>
    private void Window_Activated(object sender, EventArgs e)
    {
        Formclass_Dbfile_Activated();
    }


    private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
    {
    }




    /// <summary>
    /// F1 opens help for the element under the mouse, Escape acts like Cancel, and Return acts like
    /// OK only while OK is enabled, which ListboxMayHaveChanged allows only when a row is selected;
    /// a Return that is not handled passes on to the focused control.
    /// </summary>
    private void Window_PreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
    {
        var key = e.Key;
        if (key == System.Windows.Input.Key.F1)
        {
            ShowContextHelp();
            e.Handled = true;
        }
        else if (key == System.Windows.Input.Key.Escape)
        {
            Button_Click(btnCancel, new System.Windows.RoutedEventArgs());
            e.Handled = true;
        }
        else if (key == System.Windows.Input.Key.Return)
        {
            if (btnOK.IsEnabled)
            {
                Button_Click(btnOK, new System.Windows.RoutedEventArgs());
                e.Handled = true;
            }
        }
    }

    /// <summary>
    /// Hit-tests at the mouse position and walks up the visual tree from the element hit; the first
    /// FrameworkElement whose string Tag contains a slash and yields a usable help number decides
    /// the topic. When nothing is hit or no element qualifies, topic 43 is shown, the same one the
    /// Help button opens.
    /// </summary>
    private void ShowContextHelp()
    {
        string tagversion = default;

        var p = System.Windows.Input.Mouse.GetPosition(this);
        var result = System.Windows.Media.VisualTreeHelper.HitTest(this, p);
        if (result is not null)
        {
            for (var depObj = result.VisualHit; depObj is not null; depObj = System.Windows.Media.VisualTreeHelper.GetParent(depObj))
            {
                if (depObj is System.Windows.FrameworkElement fe)
                {
                    tagversion = fe.Tag as string;
                    if (tagversion is not null && tagversion.Contains("/"))
                    {
                        int ihelp = ClassLibrary1.CContextHelper.SplitIntegerFromObject(tagversion, 2);
                        // A number of 0 or 999 does not end the search; the walk continues with
                        // the parent element.
                        if (ihelp != 0 && ihelp != 999)
                        {
                            DRAW1.Show_help(ihelp);
                            return;
                        }
                    }
                }
            }
        }

        DRAW1.Show_help(43);
    }
    /// <summary>
    /// Refreshes rows for groups 1 to the remembered group count, then removes rows from the end
    /// until no more rows remain than that count; with 3 groups remembered and 5 rows, rows 4 and 5
    /// are removed.
    /// </summary>
    private void Formclass_Dbfile_Activated()
    {


        try
        {
            int groupNumber = 0;

            int i = DbFileRelated.GetpreviousNgroups();
            for (groupNumber = 1; groupNumber <= i; groupNumber++)
                Displaystring(groupNumber);
            while (ListView1.Items.Count > DbFileRelated.GetpreviousNgroups())
            {
                ListView1.Items.RemoveAt(ListView1.Items.Count - 1);
            }

            ListboxMayHaveChanged();
        }

        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    /// <summary>
    /// Returns the lower-case names of the variables defined in the group's data view editor
    /// </summary>
    private StringCollection GetVariableNamesTransformed(int groupNumber)
    {
        // Makes sure the group's data view editor form exists before reading its grid, then
        // gathers every variable name of every variable group in lower case, matching the
        // vName.ToLower() lookup in BoxesAndEllipsesMatchDataActual.
        CLocalDataViewEditor.CreateDataViewEditorFormIfNeeded(groupNumber);
        var flexGrid = CLocalDataViewEditor.GetDataView();
        var nameCollection = new StringCollection();
        for (int row = 0; row < flexGrid.NumberOfVariableGroups; row++)
        {
            var varGroup = flexGrid.VariableGroups[row];
            for (int varIndex = 0; varIndex < varGroup.NumberOfVariables; varIndex++)
            {
                nameCollection.Add(varGroup.variableNames[varIndex].ToLower());
            }
        }

        return nameCollection;
    }







    /// <summary>
    /// Checks the path diagram against group GroupIndex's data file and returns true when they
    /// agree; BoxesAndEllipsesMatchData is set when a problem is found, so the result is its
    /// negation. A data set with no variables reports its message and returns false. Otherwise each
    /// data variable's ModelRole is reset, then marked Rectangle or Ellipse as matching diagram
    /// objects are found, and the scan stops after the first object that raised a problem.
    /// </summary>
    public bool BoxesAndEllipsesMatchDataActual(int GroupIndex, bool callerDisplaysError)
    {
        bool BoxesAndEllipsesMatchData = false;
        int i, k;
        var gi = CPublicVariables.dbGraphics.ag[GroupIndex];
        var oVar = gi.ObservedVariablesB1;
        int nvar = gi.DataFileNVariables;
        if (nvar == 0)
        {
            System.Windows.MessageBox.Show(ClassLibrary1.Rr.XrMacro("342_The data set, %1, either does not exist or contains no variables.", CPublicVariables.dbGraphics.Adbtablenamefordisplay(CPublicVariables.dbGraphics.ag[GroupIndex])));
            BoxesAndEllipsesMatchData = true;
        }
        else
        {
            // oVar is 1-based; indices 1 to nvar are reset so roles from an earlier check do not
            // linger for variables no longer in the diagram.
            for (i = 1; i <= nvar; i++)
                oVar[i].ModelRole = (int)LD.VariableModelRoleType.NotInModel;
            var varTransformedNamesLowerCase = default(StringCollection);
            // The collection stays null when scaling options are off, which turns off the
            // exemption for transformed names further down.
            if (LD.DbfileModuleCommon.global_UseDataScalingOptions)
            {
                varTransformedNamesLowerCase = GetVariableNamesTransformed(GroupIndex);
            }

            // ADRAW.qq is scanned from 1 to NObjects; only o_type 1 and 2 take part, every other
            // object type is skipped.
            for (k = 1; k <= ADRAW.NObjects; k++)
            {
                int tempLocal2 = (int)ADRAW.qq[k].o_type;
                if (tempLocal2 == 1 || tempLocal2 == 2) // rectangle (observed) or ellipse (latent)
                {
                    string vName = ADRAW.qq[k].NameOrCaption;
                    int vnum = 0;
                    // Names match ignoring case and the loop breaks on the first match, so
                    // whenever vnum ends up 1, i still indexes the matched variable; the
                    // non-numeric check further down depends on that.
                    for (i = 1; i <= nvar; i++)
                    {
                        if (string.Equals(oVar[i].Name, vName, StringComparison.OrdinalIgnoreCase))
                        {
                            vnum += 1;
                            if (tempLocal2 == 1) // rectangle
                            {
                                oVar[i].ModelRole = (int)LD.VariableModelRoleType.Rectangle;
                                // A non-numeric rectangle is rejected here only while scaling
                                // options are off.
                                if (oVar[i].VType != (int)LD.VariableCharacterType.Numeric && !LD.DbfileModuleCommon.global_UseDataScalingOptions)
                                {
                                    LD.DbfileModuleCommon.MsgboxandzorderExclamation(ClassLibrary1.Su.Macro(Module1b.In_group() + ClassLibrary1.Rr.Xr("11989_The observed variable, %1, is non-numeric."), vName));
                                    BoxesAndEllipsesMatchData = true;
                                }
                            }
                            else // ellipse
                            {
                                // An ellipse whose name matches a data variable is an error
                                // whatever the variable's type.
                                oVar[i].ModelRole = (int)LD.VariableModelRoleType.Ellipse;
                                LD.DbfileModuleCommon.MsgboxandzorderExclamation(ClassLibrary1.Su.Macro(Module1b.In_group() + ClassLibrary1.Rr.Xr("162_The observed variable, %1, is represented by an ellipse in the path diagram."), vName));
                                BoxesAndEllipsesMatchData = true;
                            }

                            break;
                        }
                    }

                    // Order matters: a name in the transformed set skips the remaining checks, an
                    // unmatched ellipse is accepted, and an unmatched rectangle fails, with its
                    // message left to the caller when callerDisplaysError is true.
                    if (varTransformedNamesLowerCase is not null && varTransformedNamesLowerCase.Contains(vName.ToLower()))
                    {
                        // ignore these names.
                    }
                    else if (vnum == 0)
                    {
                        // There was no variable in the data set that corresponds to the observed variable.
                        if (tempLocal2 == 1)
                        {
                            if (!callerDisplaysError)
                            {
                                LD.DbfileModuleCommon.MsgboxandzorderExclamation(ClassLibrary1.Su.Macro(Module1b.In_group() + ClassLibrary1.Rr.Xr("163_The variable, %1, is represented by a rectangle in the path diagram, but it is not an observed variable."), vName));
                            }

                            BoxesAndEllipsesMatchData = true;
                        }
                    }
                    else if (oVar[i].VType != (int)LD.VariableCharacterType.Numeric)
                    {
                        // A matched non-numeric variable fails here even with scaling options on,
                        // unless UsingRocx returns true.
                        if (!ClassLibrary1.Su.UsingRocx())
                        {
                            LD.DbfileModuleCommon.MsgboxandzorderExclamation(ClassLibrary1.Su.Macro(Module1b.In_group() + ClassLibrary1.Rr.Xr("164_The variable, %1, is represented by a rectangle in the path diagram. However, this variable appears in the dataset as a non-numeric variable."), vName));
                            BoxesAndEllipsesMatchData = true;
                        }
                    }

                    // If the model is going to produce an error message then don't continue.
                    // We want to display only one error message at a time.
                    if (BoxesAndEllipsesMatchData)
                        break;
                }
            }
        }

        return !BoxesAndEllipsesMatchData;
    }


    /// <summary>
    /// Selects every item whose text equals S ignoring case and deselects all others; when S
    /// matches no item, every item ends up deselected. If the first selected item already equals S,
    /// the method returns without touching the list.
    /// </summary>
    public void SetListview(System.Windows.Forms.ListView LV, string S)
    {
        if (LV.SelectedItems.Count > 0 && LV.SelectedIndices[0] != -1)
        {
            if (string.Equals(LV.SelectedItems[0].Text, S, StringComparison.OrdinalIgnoreCase))
                // Get out, this is already selected, no need to do anything
                return;
        }

        {
            int j;
            for (j = 0; j < LV.Items.Count; j++)
                LV.Items[j].Selected = string.Equals(LV.Items[j].Text, S, StringComparison.OrdinalIgnoreCase);
        }
    }

    /// <summary>
    /// Returns 0 when clustering is unchecked or the scan finished, 1 when the group has no
    /// grouping variable, and 99 after a read error; CheckAllowClustering_CheckedChanged redisplays
    /// a group only for 0. The scan stops at the first record with a non-missing value, which sets
    /// missingValueFound; when every value is missing or there are no records, the group gets the
    /// cluster value instead.
    /// </summary>
    private int AssignGroupingValuesForClustering(int groupNumber)
    {
        if (CheckAllowClustering.IsChecked != true)
        {
            return 0;
        }

        bool missingValueFound = false;
        var gi = CPublicVariables.dbGraphics.ag[groupNumber];
        int k = gi.GroupingVariableIndex;
        if (k == 0)
        {
            return 1;
        }

        double vnum = 0d;
        string vstring = "";
        var oVar = gi.ObservedVariablesB1;
        // Numeric values equal to this value count as missing; non-numeric values count as missing
        // when blank after trimming spaces.
        double missingValue = LD.CDbfile.GetZenraraMissingValue();
        string vName = oVar[k].Name;
        int vType = oVar[k].VType;
        gi.GroupingVariableName = vName;
        gi.GroupingVariableType = vType;
        // The file is reopened before scanning with AdbReadCaseRecord, where -5 ends the loop as
        // end of file and any other nonzero code is reported as a read error.
        CPublicVariables.dbGraphics.AdbOpenReopen(gi);
        int err = 0;
        if (vType == (int)LD.VariableCharacterType.Numeric)
        {
            while (true)
            {
                err = CPublicVariables.dbGraphics.AdbReadCaseRecord();
                if (err == -5) // eof
                    break;
                if (err != 0)
                    return ReportReadError(gi);
                err = CPublicVariables.dbGraphics.AdbGetValueNumericByIndexM(k, ref vnum);
                if (err != 0)
                {
                    LD.DbfileModuleCommon.MsgboxAndZorder(ClassLibrary1.Rr.XrMacro("165_An error occurred while attempting to read a value for the numeric variable, %1.", vName));
                    return ReportReadError(gi);
                }

                if (vnum != missingValue)
                {
                    missingValueFound = true;
                    break;
                }
            }
        }
        else
        {
            while (true)
            {
                err = CPublicVariables.dbGraphics.AdbReadCaseRecord();
                if (err == -5) // eof
                    break;
                if (err != 0)
                    return ReportReadError(gi);
                err = CPublicVariables.dbGraphics.AdbGetValuecharByIndex(k, ref vstring);
                if (err != 0)
                {
                    LD.DbfileModuleCommon.MsgboxAndZorder(ClassLibrary1.Rr.XrMacro("166_An error occurred while attempting to read a value for the non-numeric variable, %1.", vName));
                    return ReportReadError(gi);
                }

                if (!string.IsNullOrWhiteSpace(vstring.Trim(' ')))
                {
                    missingValueFound = true;
                    break;
                }
            }
        }


        // For group 3 this sets value index 1, numeric value 3, character value "Cluster3" and a
        // case count of 0.
        if (!missingValueFound)
        {
            gi.GroupingValueIndex = 1;
            gi.GroupingValueNumeric = groupNumber;
            gi.GroupingValueChar = GetClusterNameNoTranslate(groupNumber);
            gi.DataFileGroupNCases = 0;
        }

        return 0;
    }

    /// <summary>
    /// Passes the localized read-error text and the group's table name to Msgfill, then returns 99,
    /// the failure code the callers hand back.
    /// </summary>
    private int ReportReadError(LD.CAg gi)
    {
        LD.DbfileModuleCommon.Msgfill(ClassLibrary1.Rr.Xr("173_An error occurred while trying to read the file, '%1'."), CPublicVariables.dbGraphics.Adbtablenamefordisplay(gi));
        return 99;
    }

    /// <summary>
    /// Restores the cursor that AskGroupingValue replaced with the wait cursor, then reports like
    /// the one-argument overload.
    /// </summary>
    private int ReportReadError(LD.CAg gi, System.Windows.Input.Cursor oldcursor)
    {
        ADRAW.Dbfile.Cursor = oldcursor;
        return ReportReadError(gi);
    }





    /// <summary>
    /// Tallies the distinct values of the group's grouping variable, lists them with their
    /// frequencies in DbValueForm, and stores the chosen value. distinct is 1-based with slot 0
    /// unused and grows by one slot per new value. The wait cursor set here is put back on every
    /// return path, through the two-argument ReportReadError on failures.
    /// </summary>
    private int AskGroupingValue(int groupNumber, bool boolAllowClustering)
    {
        var gi = CPublicVariables.dbGraphics.ag[groupNumber];
        double vnum = 0d;
        string vstring = "";
        var oVar = gi.ObservedVariablesB1;
        System.Windows.Input.Cursor oldcursor = ADRAW.Dbfile.Cursor;
        ADRAW.Dbfile.Cursor = System.Windows.Input.Cursors.Wait;
        double missingValue = LD.CDbfile.GetZenraraMissingValue();
        int k = gi.GroupingVariableIndex;
        string vName = oVar[k].Name;
        int vType = oVar[k].VType;
        gi.GroupingVariableName = vName;
        gi.GroupingVariableType = vType;
        CPublicVariables.dbGraphics.AdbOpenReopen(gi);
        var distinct = new DbValue[1];
        var tempLocal_distinct = default(DbValue);
        int ndistinct = 0;
        int err;
        if (vType == (int)LD.VariableCharacterType.Numeric)
        {
            while (true)
            {
                err = CPublicVariables.dbGraphics.AdbReadCaseRecord();
                if (err == -5) // eof
                    break;
                if (err != 0)
                    return ReportReadError(gi, oldcursor);
                err = CPublicVariables.dbGraphics.AdbGetValueNumericByIndexM(k, ref vnum);
                if (err != 0)
                {
                    LD.DbfileModuleCommon.MsgboxAndZorder(ClassLibrary1.Rr.XrMacro("165_An error occurred while attempting to read a value for the numeric variable, %1.", vName));
                    return ReportReadError(gi, oldcursor);
                }

                // Linear search for an equal value; when it runs past ndistinct without a break, i
                // equals ndistinct + 1, which marks a new value. Values 5, 2, 5 give counts of 2
                // for 5 and 1 for 2.
                int i = 1;
                while (i <= ndistinct)
                {
                    if (vnum == distinct[i].d)
                    {
                        distinct[i].Count += 1;
                        break;
                    }

                    i += 1;
                }

                if (i == ndistinct + 1)
                {
                    ndistinct += 1;
                    if (ndistinct > distinct.GetUpperBound(0))
                        Array.Resize(ref distinct, ndistinct + 1);
                    distinct[ndistinct].d = vnum;
                    // The missing-value sentinel is listed as the localized <missing> text instead
                    // of its number, while d keeps the raw value.
                    if (vnum == missingValue)
                        distinct[ndistinct].S = ClassLibrary1.Rr.Xr("152_<missing>");
                    else
                        distinct[ndistinct].S = vnum.ToString();
                    distinct[ndistinct].Count = 1;
                    // A value label is looked up once per new distinct value; a nonzero code
                    // aborts the scan as a read error.
                    err = CPublicVariables.dbGraphics.AdbGetVarNValueLabel(vName, vnum, ref distinct[ndistinct].Label);
                    Statistics.SpErrorcheck(err);
                    if (err != 0)
                        return ReportReadError(gi, oldcursor);
                }
            }

            {
                // Exchange sort into ascending numeric order over slots 1 to ndistinct, with
                // withBlock as swap space; values 5, 2, 9 become 2, 5, 9. Sorting happens before
                // the list is filled, so list rows follow the sorted order.
                var withBlock = tempLocal_distinct;
                for (int j = 1, loopTo = ndistinct - 1; j <= loopTo; j++)
                {
                    for (int i = j + 1; i <= ndistinct; i++)
                    {
                        if (distinct[j].d > distinct[i].d)
                        {
                            withBlock = distinct[j];
                            distinct[j] = distinct[i];
                            distinct[i] = withBlock;
                        }
                    }
                }
            }
        }
        else
        {
            while (true)
            {
                err = CPublicVariables.dbGraphics.AdbReadCaseRecord();
                if (err == -5) // eof
                    break;
                if (err != 0)
                    return ReportReadError(gi, oldcursor);
                err = CPublicVariables.dbGraphics.AdbGetValuecharByIndex(k, ref vstring);
                if (err != 0)
                {
                    LD.DbfileModuleCommon.MsgboxAndZorder(ClassLibrary1.Rr.XrMacro("166_An error occurred while attempting to read a value for the non-numeric variable, %1.", vName));
                    return ReportReadError(gi, oldcursor);
                }

                // With clustering allowed, empty strings are skipped entirely, so they neither
                // appear in the list nor add to any count.
                if (boolAllowClustering && string.IsNullOrEmpty(vstring))
                {
                    continue;
                }

                int i = 1;
                while (i <= ndistinct)
                {
                    // The comparison ignores case, so "a" and "A" are counted as one value, kept
                    // with the spelling seen first.
                    if (string.Equals(vstring, distinct[i].S, StringComparison.OrdinalIgnoreCase))
                    {
                        distinct[i].Count += 1;
                        break;
                    }

                    i += 1;
                }

                if (i == ndistinct + 1)
                {
                    // tempLocal_distinct is refilled for every new value and then stored by
                    // DistinctAdd.
                    tempLocal_distinct.d = 0d;
                    tempLocal_distinct.S = vstring;
                    tempLocal_distinct.Label = "";
                    tempLocal_distinct.Count = 1;
                    err = CPublicVariables.dbGraphics.AdbGetVarCValueLabel(vType, vName, vstring, ref tempLocal_distinct.Label);
                    Statistics.SpErrorcheck(err);
                    if (err != 0)
                        return ReportReadError(gi, oldcursor);
                    DistinctAdd(ref ndistinct, tempLocal_distinct, ref distinct);
                }
            }

            {
                // Ordinal, case-insensitive sort into ascending text order, done before the
                // cluster entry is added so that entry stays last.
                var withBlock1 = tempLocal_distinct;
                for (int j = 1, loopTo1 = ndistinct - 1; j <= loopTo1; j++)
                {
                    for (int i = j + 1; i <= ndistinct; i++)
                    {
                        if (string.Compare(distinct[j].S, distinct[i].S, StringComparison.OrdinalIgnoreCase) > 0)
                        {
                            withBlock1 = distinct[j];
                            distinct[j] = distinct[i];
                            distinct[i] = withBlock1;
                        }
                    }
                }
            }

            // With clustering allowed, a "ClusterN" entry with count 0 is appended after the
            // sorted values, e.g. "Cluster2" for group 2.
            if (boolAllowClustering)
            {
                {
                    var withBlock2 = tempLocal_distinct;
                    withBlock2.d = 0d;
                    withBlock2.S = GetClusterNameNoTranslate(groupNumber);
                    withBlock2.Label = "";
                    withBlock2.Count = 0;
                    DistinctAdd(ref ndistinct, withBlock2, ref distinct);
                }
            }
        }

        // The value form is created on first use and then reused; its list is cleared and rebuilt
        // on each call.
        if (ADRAW.DbValueForm is null)
        {
            ADRAW.DbValueForm = new Formclass_DbValueForm();
        }

        ADRAW.DbValueForm.ListView1.Clear();
        ADRAW.DbValueForm.ListView1.Columns.Add(new System.Windows.Forms.ColumnHeader());
        ADRAW.DbValueForm.ListView1.Columns.Add(new System.Windows.Forms.ColumnHeader());
        ADRAW.DbValueForm.ListView1.Columns[0].Text = ClassLibrary1.Rr.Xr("167_Value");
        ADRAW.DbValueForm.ListView1.Columns[1].Text = ClassLibrary1.Rr.Xr("168_Freq");
        ADRAW.DbValueForm.ListView1.Columns[1].TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // Rows are added in distinct order, so row n of the list corresponds to distinct[n]; blank
        // texts are shown as <missing>.
        for (int i = 1; i <= ndistinct; i++)
        {
            vstring = distinct[i].S;
            if (string.IsNullOrWhiteSpace(vstring.Trim(' ')))
            {
                vstring = ClassLibrary1.Rr.Xr("152_<missing>");
            }

            var lvi = ADRAW.DbValueForm.ListView1.Items.Add(vstring);
            lvi.SubItems.Add(distinct[i].Count.ToString());
        }

        // The current choice is preselected by its text; a numeric value is matched through its
        // ToString form.
        if (gi.GroupingVariableType == (int)LD.VariableCharacterType.Numeric)
        {
            vstring = gi.GroupingValueNumeric.ToString();
        }
        else
        {
            vstring = gi.GroupingValueChar;
        }

        SetListview(ADRAW.DbValueForm.ListView1, vstring);
        // Ellipsis shortens the file name so the line fits the label's width.
        ADRAW.DbValueForm.Label1.Text = ClassLibrary1.Rr.Xr("169_Group:") + " " + gi.Name + "\r\n" + CPublicVariables.dbGraphics.Ellipsis(ClassLibrary1.Rr.Xr("170_File:") + " ", gi.Dbci.DbaseName, ADRAW.DbValueForm, ADRAW.DbValueForm.Label1.Size.Width) + "\r\n" + ClassLibrary1.Rr.Xr("171_Variable:") + " " + gi.GroupingVariableName + "\r\n" + ClassLibrary1.Rr.Xr("172_Cases:") + " " + gi.DataFileNCases.ToString();
        // The normal cursor is restored before the modal dialog so it does not stay as the wait
        // cursor while the user chooses.
        ADRAW.Dbfile.Cursor = oldcursor;
        ADRAW.DbValueForm.ShowDialog();
        // -1 leaves the group unchanged, 0 clears the grouping value and counts all cases, and n >
        // 0 takes value, text and frequency from distinct[n].
        if (dbVarValResult == -1) // canceled
        {
        }
        else if (dbVarValResult == 0)
        {
            gi.GroupingValueIndex = 0;
            gi.DataFileGroupNCases = gi.DataFileNCases;
        }
        else if (dbVarValResult > 0)
        {
            gi.GroupingValueIndex = dbVarValResult;
            gi.GroupingValueNumeric = distinct[dbVarValResult].d;
            gi.GroupingValueChar = distinct[dbVarValResult].S;
            gi.DataFileGroupNCases = distinct[dbVarValResult].Count;
        }

        return 0;
    }

    /// <summary>
    /// Appends newDistinct at index ndistinct + 1, growing the 1-based array whenever needed so its
    /// upper bound stays at least ndistinct; the new count comes back through ref.
    /// </summary>
    private void DistinctAdd(ref int ndistinct, LD.CDbfile.DbValue newDistinct, ref DbValue[] distinct)
    {
        ndistinct += 1;
        if (ndistinct > distinct.GetUpperBound(0))
            Array.Resize(ref distinct, ndistinct + 1);
        distinct[ndistinct] = newDistinct;
    }

    /// <summary>
    /// Builds the untranslated cluster value, "Cluster" followed by the group number, e.g.
    /// "Cluster4"; different group numbers give different names, so two cluster values never
    /// collide in FormIsValid's duplicate check.
    /// </summary>
    private string GetClusterNameNoTranslate(int groupNumber)
    {
        return "Cluster" + groupNumber.ToString();
    }

    /// <summary>
    /// Lets the user pick the grouping variable for group GroupIndex from the data file's
    /// variables; a GroupIndex of 0 does nothing. The group's file is reopened before the list is
    /// built.
    /// </summary>
    public void GetGroupSelectionVariable(int GroupIndex)
    {
        if (GroupIndex == 0)
            return;
        var gi = CPublicVariables.dbGraphics.ag[GroupIndex];
        var oVar = gi.ObservedVariablesB1;
        CPublicVariables.dbGraphics.AdbOpenReopen(CPublicVariables.dbGraphics.ag[GroupIndex]);
        if (ADRAW.DbVariableForm is null)
        {
            ADRAW.DbVariableForm = new Formclass_DbVariableForm();
        }

        ADRAW.DbVariableForm.Label1.Text = ClassLibrary1.Rr.Xr("169_Group:") + " " + gi.Name + "\r\n" + CPublicVariables.dbGraphics.Ellipsis(ClassLibrary1.Rr.Xr("170_File:") + " ", gi.Dbci.DbaseName, ADRAW.DbVariableForm, ADRAW.DbVariableForm.Label1.Width);
        int nvar = gi.DataFileNVariables;
        ADRAW.DbVariableForm.ListView1.Clear();
        ADRAW.DbVariableForm.ListView1.Columns.Add(new System.Windows.Forms.ColumnHeader());
        ADRAW.DbVariableForm.ListView1.Columns[0].Text = ClassLibrary1.Rr.Xr("174_Variable");
        // Names are added in oVar order from 1 to nvar, so a result n is used directly as the
        // index into ObservedVariablesB1.
        for (int k = 1; k <= nvar; k++)
        {
            ADRAW.DbVariableForm.ListView1.Items.Add(oVar[k].Name);
        }

        SetListview(ADRAW.DbVariableForm.ListView1, gi.GroupingVariableName);
        ADRAW.DbVariableForm.ShowDialog();
        // -1 keeps everything; 0 removes the grouping variable and value; n > 0 sets the variable,
        // drops any earlier value, counts all cases, and then lets
        // AssignGroupingValuesForClustering fill a cluster value when clustering is on and the
        // variable holds only missing values.
        if (dbVarValResult == -1) // canceled
        {
            return;
        }
        else if (dbVarValResult == 0)
        {
            gi.GroupingVariableIndex = 0;
            gi.GroupingVariableName = "";
            gi.GroupingVariableType = 0;
            gi.GroupingValueIndex = 0;
            gi.DataFileGroupNCases = gi.DataFileNCases;
        }
        else if (dbVarValResult > 0)
        {
            gi.GroupingVariableIndex = dbVarValResult;
            gi.GroupingVariableName = oVar[dbVarValResult].Name;
            gi.GroupingVariableType = oVar[dbVarValResult].VType;
            gi.GroupingValueIndex = 0;
            gi.DataFileGroupNCases = gi.DataFileNCases;
            AssignGroupingValuesForClustering(GroupIndex);
        }
    }



    /// <summary>
    /// Initializations that don't need to occur inside the activated event,
    /// but need to run as code behind initializer
    /// </summary>
    private void MoreInitialization()
    {
        try
        {

            // Starts with no remembered groups and an empty list, and reads the default database
            // format from the dbFormat setting, passing "SPSS" as the second argument.
            DbFileRelated.SetPreviousNgroups(0);
            ListView1.Items.Clear();
            CPublicVariables.dbGraphics.dbDefaultConnect = Module4.GetSet("dbFormat", "SPSS");
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }


    /// <summary>
    /// Runs the clustering checks only when the dialog is not being cancelled, and a failed check
    /// leaves the window open. Otherwise the data file is closed and DialogResult is set to true
    /// for OK or false for Cancel, which in WPF closes a window shown with ShowDialog.
    /// </summary>
    private void HideForm()
    {
        if (!DbFileRelated.dbfileCancel)
        {
            if (!FormIsValid(CheckAllowClustering.IsChecked == true))
            {
                return;
            }
        }

        CPublicVariables.dbGraphics.AdbCloseDataFileIfOpen();
        this.DialogResult = !DbFileRelated.dbfileCancel;
    }

    /// <summary>
    /// With no selection, OK and all group actions are disabled. With one, the zero-based row maps
    /// to group p = SelectedIndex + 1. Grouping needs a specified file with raw data, a grouping
    /// value also needs a grouping variable, and the working-file action needs a non-blank working
    /// file name.
    /// </summary>
    private void ListboxMayHaveChanged()
    {
        if (ListView1.SelectedIndex == -1)
        {
            btnFileName.IsEnabled = false;
            btnGroupingVariable.IsEnabled = false;
            btnGroupValue.IsEnabled = false;
            btnOK.IsEnabled = false;
            btnViewData.IsEnabled = false;
            btnWorkingFile.IsEnabled = false;
        }
        else
        {
            // The file-name action stays disabled whenever CommandLineParser.valueClem is true.
            btnFileName.IsEnabled = !CommandLineParser.valueClem;
            btnOK.IsEnabled = true;
            int p = ListView1.SelectedIndex + 1;
            if (p > 0 && p <= CPublicVariables.dbGraphics.ngroups)
            {
                var g = CPublicVariables.dbGraphics.ag[p];
                btnWorkingFile.IsEnabled = !String.IsNullOrWhiteSpace(CPublicVariables.dbGraphics.dbWorkingFileName);
                btnGroupingVariable.IsEnabled = g.Dbci.DataFileSpecified && g.FileHasRawData;
                btnGroupValue.IsEnabled = btnGroupingVariable.IsEnabled && g.GroupingVariableIndex > 0;
                btnViewData.IsEnabled = g.Dbci.DataFileSpecified;
            }
        }
    }

    /// <summary>
    /// Double-clicking a row behaves like the file-name button.
    /// </summary>
    private void ListView1_DoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
    {
        Button_Click(btnFileName, new System.Windows.RoutedEventArgs());
    }
    /// <summary>
    /// Ignored until the window has loaded; after that only button states are updated.
    /// </summary>
    private void ListView1_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
    {
        if (!MeIsLoaded)
        {
            return;
        }

        try
        {
            ListboxMayHaveChanged();
        }

        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }
    }

    /// <summary>
    /// Shared click handler for the buttons; Escape and Return in the key handler also come through
    /// here.
    /// </summary>
    private void Button_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        DoButtonClick(sender);
    }

    /// <summary>
    /// k is the 1-based group of the selected row, or 0 with no selection, in which case no backup
    /// is made. When RunButtonAction returns true or throws, the group is reset from the backup,
    /// redisplayed, and its data file closed; an exception outside that call goes to the general
    /// handler and restores nothing.
    /// </summary>
    private void DoButtonClick(object sender)
    {
        int k = 0;
        var backup = default(LD.CAg);
        bool restoreParameter = false;
        try
        {
            if (ListView1.SelectedIndex >= 0)
            {
                k = ListView1.SelectedIndex + 1;
                backup = new LD.CAg();
                backup.OpEquals(CPublicVariables.dbGraphics.ag[k]);
            }

            try
            {
                restoreParameter = RunButtonAction(sender, k, backup);
            }
            catch (Exception)
            {
                restoreParameter = true;
            }
        }
        catch (Exception ex)
        {
            ClassLibrary1.GEHandlerModule.GEHandler(ex);
        }

        if (!restoreParameter)
        {
            return;
        }

        CPublicVariables.dbGraphics.ag[k].OpEquals(backup);
        Displaystring(k);
        CPublicVariables.dbGraphics.AdbCloseDataFileIfOpen();
    }

    /// <summary>
    /// Carries out the action of the given button for group k.
    /// Returns true if the group's previous settings have to be restored.
    /// </summary>
    private bool RunButtonAction(object sender, int k, LD.CAg backup)
    {
        string parametervalue = null;
        int err = 0;





        // Branches are chosen by reference to the button object, which is why the context-menu
        // handlers pass the buttons themselves.
        if (ReferenceEquals(sender, btnFileName)) // Specify Data File
        {
            // Actions that need a group return false for k == 0, so nothing is restored.
            if (k == 0)
            {
                return false;
            }

            string originalFileName = null;
            try
            {
                // The connection is closed and the group's connect info cleared before asking for
                // a new file; if no file name results, true is returned and DoButtonClick brings
                // back the previous settings.
                CPublicVariables.dbGraphics.AdoClose();
                originalFileName = CPublicVariables.dbGraphics.ag[k].Dbci.FileName;
                CPublicVariables.dbGraphics.DbClearDbci(CPublicVariables.dbGraphics.ag[k]);
                CPublicVariables.dbGraphics.GetTableConnectInfo(OpenFileDialog1, CPublicVariables.dbGraphics, CPublicVariables.dbGraphics.ag[k], k);
                if (String.IsNullOrWhiteSpace(CPublicVariables.dbGraphics.ag[k].Dbci.FileName))
                {
                    return true;
                }
            }
            catch (Exception exWPF)
            {
                // An exception message ending in "nomessage" is not shown, and in every case the
                // previous settings are restored; for an MDB file when IsAccess2007Installed is
                // false, a message about a possibly needed install replaces the error text.
                if (!exWPF.Message.EndsWith("nomessage"))
                {
                    if (CPublicVariables.dbGraphics.ag[k].Dbci.DbaseType == LD.VariableDataBaseType.MDB && !ClassLibrary1.Su.IsAccess2007Installed())
                    {
                        ClassLibrary1.Su.ShowMessageYouMayNeedToInstall(exWPF.Message);
                    }
                    else
                    {
                        ClassLibrary1.GEHandlerModule.ShowErrorNonTechnical(exWPF);
                    }
                }
                return true;
            }

            var gBeforeChanges = CPublicVariables.dbGraphics.ag[k];
            // The grouping is kept only if the new file resolves to the same full path as the old
            // one, ignoring case; data\a.sav and C:\work\data\A.SAV match when the current
            // directory is C:\work. A null or empty old name always clears it.
            if (!(!string.Equals(originalFileName, null, StringComparison.OrdinalIgnoreCase) && !string.IsNullOrEmpty(originalFileName) && string.Equals(System.IO.Path.GetFullPath(gBeforeChanges.Dbci.FileName).ToLower(), System.IO.Path.GetFullPath(originalFileName).ToLower(), StringComparison.OrdinalIgnoreCase)))
            {
                gBeforeChanges.GroupingVariableIndex = 0;
                gBeforeChanges.GroupingVariableName = "";
                gBeforeChanges.GroupingVariableType = 0;
                gBeforeChanges.GroupingValueIndex = 0;
                gBeforeChanges.DataFileGroupNCases = gBeforeChanges.DataFileNCases;
            }

            // An uninitialized database type leaves both case counts at zero.
            if (CPublicVariables.dbGraphics.ag[k].Dbci.DbaseType == LD.VariableDataBaseType.Uninitialized)
            {
                CPublicVariables.dbGraphics.ag[k].DataFileNCases = 0;
                CPublicVariables.dbGraphics.ag[k].DataFileGroupNCases = 0;
            }

            Displaystring(k);
            CPublicVariables.dbGraphics.AdbCloseDataFileIfOpen();
        }
        else if (ReferenceEquals(sender, btnGroupingVariable))
        {
            if (k == 0)
            {
                return false;
            }

            try
            {
                // A failure shows the error and returns true, so the group's earlier settings come
                // back.
                GetGroupSelectionVariable(k);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.ShowError(ex);
                return true;
            }

            Displaystring(k);
            CPublicVariables.dbGraphics.AdbCloseDataFileIfOpen();
        }
        else if (ReferenceEquals(sender, btnGroupValue))
        {
            try
            {
                // The clustering checkbox decides whether empty values are skipped and a cluster
                // entry offered.
                err = AskGroupingValue(k, CheckAllowClustering.IsChecked == true);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.ShowError(ex);
                return true;
            }

            Displaystring(k);
            CPublicVariables.dbGraphics.AdbCloseDataFileIfOpen();
        }
        else if (ReferenceEquals(sender, btnOK)) // OK
        {
            // The settings of every group are logged before the form closes.
            WriteToLog();
            HideForm();
            MformCode.UpdateOpenWindows();
        }
        else if (ReferenceEquals(sender, btnCancel))
        {
            // Setting dbfileCancel first makes HideForm skip validation and set a false
            // DialogResult.
            DbFileRelated.dbfileCancel = true;
            HideForm();
        }
        else if (ReferenceEquals(sender, btnHelp))
        {
            DRAW1.Show_help(43);
        }
        else if (ReferenceEquals(sender, btnWorkingFile))
        {
            if (k == 0)
            {
                return false;
            }

            // The data file is closed before the group is pointed at the working file, and the
            // backup is refreshed right after redisplay, so a later failure restores the
            // working-file choice rather than the earlier file.
            CPublicVariables.dbGraphics.AdbCloseDataFileIfOpen();
            DbFileRelated.SetDbciToWorkingFile(CPublicVariables.dbGraphics.ag[k]);
            CPublicVariables.dbGraphics.ag[k].Dbci.DataFileSpecified = true;
            CPublicVariables.dbGraphics.ag[k].Dbci.UseDefaultDataFile = true;
            Displaystring(k);
            backup.OpEquals(CPublicVariables.dbGraphics.ag[k]);
            try
            {
                CPublicVariables.dbGraphics.MakeSureDefaultFileSpecified();
                CPublicVariables.dbGraphics.AdbOpenReopen(CPublicVariables.dbGraphics.ag[k]);
                // The grouping is cleared because the group now reads the working file; a
                // non-empty string from GetDataDimensions is treated as failure and reported as
                // "Could not read the working data file".
                CPublicVariables.dbGraphics.ag[k].GroupingVariableIndex = 0;
                CPublicVariables.dbGraphics.ag[k].GroupingVariableType = 0;
                CPublicVariables.dbGraphics.ag[k].GroupingVariableName = "";
                CPublicVariables.dbGraphics.ag[k].GroupingValueIndex = 0;
                parametervalue = CPublicVariables.dbGraphics.GetDataDimensions(CPublicVariables.dbGraphics.ag[k], true, true);
                if (!string.IsNullOrEmpty(parametervalue))
                {
                    ClassLibrary1.Lib_ErrorMessages.SaveErrDescription();
                    DbFileRelated.Raise99(40318, ClassLibrary1.Lib_ErrorMessages.MakeAugmentedErrorMessage(ClassLibrary1.Rr.Xr("318_Could not read the working data file.")));
                }

                Displaystring(k);
                return false;
            }

            catch (Exception ex)
            {
                // The error is shown and the backup taken above, which already points at the
                // working file, is restored.
                ClassLibrary1.GEHandlerModule.ShowError(ex);
                return true;
            }
        }
        else if (ReferenceEquals(sender, btnViewData))
        {
            try
            {
                // The group's file name, filled in with defaults when needed, is resolved against
                // the current directory before the viewer opens it with the table name; an error
                // is shown but nothing is restored.
                LD.CDbfile.DBFileDataViewer(ClassLibrary1.Su.AbsolutePath(CPublicVariables.dbGraphics.ag[k].FillInDefaultFileName(CPublicVariables.dbGraphics), System.IO.Directory.GetCurrentDirectory()), CPublicVariables.dbGraphics.ag[k].Dbci.TableName);
            }
            catch (Exception ex)
            {
                ClassLibrary1.GEHandlerModule.ShowErrorNonTechnical(ex);
                return false;
            }
        }

        return false;
    }



    /// <summary>
    /// Row model with five string columns, each starting empty rather than null.
    /// </summary>
    public class DbfileListItem
    {
        public string GroupName { get; set; } = "";
        public string File { get; set; } = "";
        public string Variable { get; set; } = "";
        public string Value { get; set; } = "";
        public string N { get; set; } = "";
    }

    /// <summary>
    /// Writes one call line per group, groups 1 to ngroups, e.g. pd.SetDataFile(1,
    /// MiscZenraraTypes.cDatabaseFormat.N, "file", "table", "var", 2) when the grouping value is
    /// numeric, or with the value in quotes when it is text.
    /// </summary>
    private void WriteToLog()
    {
        for (int i = 0; i < CPublicVariables.dbGraphics.ngroups; i++)
        {
            string mssg = "pd.SetDataFile(";
            mssg += (i + 1).ToString() + ", ";
            mssg += "MiscZenraraTypes.cDatabaseFormat.";
            mssg += CPublicVariables.dbGraphics.ag[i + 1].Dbci.Connectstringnumber.ToString();
            mssg += ", ";
            mssg += "\"" + CPublicVariables.dbGraphics.ag[i + 1].Dbci.FileName + "\"";
            mssg += ", ";
            mssg += "\"" + CPublicVariables.dbGraphics.ag[i + 1].Dbci.TableName + "\"";
            mssg += ", ";
            mssg += "\"" + CPublicVariables.dbGraphics.ag[i + 1].GroupingVariableName + "\"";
            mssg += ", ";
            if (CPublicVariables.dbGraphics.ag[i + 1].GroupingVariableType == (int)LD.VariableCharacterType.Numeric)
                mssg += CPublicVariables.dbGraphics.ag[i + 1].GroupingValueNumeric.ToString();
            else
                mssg += "\"" + CPublicVariables.dbGraphics.ag[i + 1].GroupingValueChar + "\"";
            mssg += ")";
            MControls.LogAMessage(mssg);
        }
    }
    /// <summary>
    /// Returns true when clustering is off. Otherwise the checks run in order and the first failure
    /// shows its message and returns false: every group needs a data file, all must resolve to
    /// group 1's file, every group needs a grouping variable, all must share group 1's variable
    /// index, that variable must be non-numeric, every group needs a chosen value, and no two
    /// groups may share a value ignoring case. With values "A", "B" and "a", groups 1 and 3 are
    /// reported.
    /// </summary>
    internal bool FormIsValid(bool boolAllowClustering)
    {
        if (boolAllowClustering)
        {
            var ag = CPublicVariables.dbGraphics.ag;
            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; i++)
            {
                if (string.IsNullOrWhiteSpace(ag[i].Dbci.FileName.Trim()))
                {
                    ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.XrMacro("12107_Please specify a data file for group number %1.", i.ToString()));
                    return false;
                }
            }

            for (int i = 2; i <= CPublicVariables.dbGraphics.ngroups; i++)
            {
                if (!string.Equals(GroupDatafilePath(i), GroupDatafilePath(1), StringComparison.OrdinalIgnoreCase))
                {
                    ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.Xr("12108_All groups must use the same data file."));
                    return false;
                }
            }

            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; i++)
            {
                if (ag[i].GroupingVariableIndex == 0)
                {
                    ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.XrMacro("12109_Please specify a grouping variable for group number %1.", i.ToString()));
                    return false;
                }
            }

            for (int i = 2; i <= CPublicVariables.dbGraphics.ngroups; i++)
            {
                if (!(ag[i].GroupingVariableIndex == ag[1].GroupingVariableIndex))
                {
                    ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.Xr("12110_All groups must use the same grouping variable."));
                    return false;
                }
            }

            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; i++)
            {
                if (ag[i].GroupingVariableType == (int)LD.VariableCharacterType.Numeric)
                {
                    ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.XrMacro("12111_Please specify a non-numeric grouping variable for group number %1.", i.ToString()));
                    return false;
                }
            }

            for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; i++)
            {
                if (ag[i].GroupingValueIndex == 0)
                {
                    ClassLibrary1.Su.WinformsStandardMessageBox(ClassLibrary1.Rr.XrMacro("12112_Please specify a value for the grouping variable in group number %1.", i.ToString()));
                    return false;
                }
            }

            // Every pair k < i is compared once; with 4 groups that is 6 comparisons.
            for (int k = 1; k < CPublicVariables.dbGraphics.ngroups; k++)
            {
                for (int i = k + 1, loopTo = CPublicVariables.dbGraphics.ngroups; i <= loopTo; i++)
                {
                    if (string.Equals(ag[k].GroupingValueChar, ag[i].GroupingValueChar, StringComparison.OrdinalIgnoreCase))
                    {
                        ClassLibrary1.Su.WinformsErrorMessageBox(ClassLibrary1.Rr.XrMacro2("12113_Please make sure that groups %1 and %2 have different value for the grouping variable..", k.ToString(), i.ToString()));
                        return false;
                    }
                }
            }
        }

        return true;
    }

    /// <summary>
    /// Full path in lower case, so names that differ only in case or in relative form compare
    /// equal.
    /// </summary>
    private string GroupDatafilePath(int groupNumber)
    {
        return System.IO.Path.GetFullPath(CPublicVariables.dbGraphics.ag[groupNumber].Dbci.FileName).ToLower();
    }
        /// <summary>
        /// Turning clustering on also turns scaling options on, then gives each group whose
        /// grouping variable holds only missing values its cluster value; groups with a nonzero
        /// return are not redisplayed. Turning it off changes nothing else here.
        /// </summary>
        private void CheckAllowClustering_CheckedChanged(object sender, System.Windows.RoutedEventArgs e)
        {
            if (!MeIsLoaded)
            {
                return;
            }

            if (CheckAllowClustering.IsChecked == true) // checked
            {
                if (CheckDataScalingOptions.IsChecked != true)
                {
                    CheckDataScalingOptions.IsChecked = true;
                }

                for (int i = 1; i <= CPublicVariables.dbGraphics.ngroups; i++)
                {
                    int res = AssignGroupingValuesForClustering(i);
                    if (res == 0)
                    {
                        Displaystring(i);
                    }
                }
            }
        }

        /// <summary>
        /// Unchecking scaling options also unchecks clustering; checking it has no further effect.
        /// Together with the clustering handler this ties clustering to scaling options once the
        /// window has loaded.
        /// </summary>
        private void CheckDataScalingOptions_CheckedChanged(object sender, System.Windows.RoutedEventArgs e)
        {
            if (!MeIsLoaded)
            {
                return;
            }

            if (CheckDataScalingOptions.IsChecked != true) // unchecked
            {
                if (CheckAllowClustering.IsChecked == true)
                {
                    CheckAllowClustering.IsChecked = false;
                }
            }
        }

        /// <summary>
        /// With no selected row the menu is suppressed; otherwise each item copies the enabled
        /// state and caption of its button, so menu and buttons agree when the menu opens.
        /// </summary>
        private void ListView1_ContextMenuOpening(object sender, System.Windows.Controls.ContextMenuEventArgs e)
        {
            if (ListView1.SelectedIndex < 0)
            {
                e.Handled = true;
                return;
            }

            mnuFileName.IsEnabled = btnFileName.IsEnabled;
            mnuFileName.Header = btnFileName.Content;
            mnuGroupingVariable.IsEnabled = btnGroupingVariable.IsEnabled;
            mnuGroupingVariable.Header = btnGroupingVariable.Content;
            mnuGroupValue.IsEnabled = btnGroupValue.IsEnabled;
            mnuGroupValue.Header = btnGroupValue.Content;
            mnuViewData.IsEnabled = btnViewData.IsEnabled;
            mnuViewData.Header = btnViewData.Content;
            mnuWorkingFile.IsEnabled = btnWorkingFile.IsEnabled;
            mnuWorkingFile.Header = btnWorkingFile.Content;
        }

    /// <summary>
    /// Menu items go straight to DoButtonClick with the matching button, bypassing Button_Click.
    /// </summary>
    private void MnuFileName_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        DoButtonClick(btnFileName);
    }

    private void MnuGroupingVariable_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        DoButtonClick(btnGroupingVariable);
    }

    private void MnuGroupValue_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        DoButtonClick(btnGroupValue);
    }

    private void MnuViewData_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        DoButtonClick(btnViewData);
    }

    private void MnuWorkingFile_Click(object sender, System.Windows.RoutedEventArgs e)
    {
        DoButtonClick(btnWorkingFile);
    }
    /// <summary>
    /// Keeps the window inside the primary screen's working area: right and bottom edges are pulled
    /// in first, then top and left, so a window larger than the area ends up aligned to its
    /// top-left corner. With an area 1920 wide from 0, width 2000 and Left 100, Left becomes -80
    /// and then 0. Exceptions are ignored.
    /// </summary>
    internal void MakeSureOnScreen()
    {
        try
        {

            var wa = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea;
            if (Left > wa.Left + wa.Width - ActualWidth)
            {
                Left = wa.Left + wa.Width - ActualWidth;
            }

            if (Top > wa.Top + wa.Height - ActualHeight)
            {
                Top = wa.Top + wa.Height - ActualHeight;
            }

            if (Top < wa.Top)
            {
                Top = wa.Top;
            }

            if (Left < wa.Left)
            {
                Left = wa.Left;
            }
        }

        catch (Exception)
        {
        }
    }
}
}
