using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The path diagram as plug-ins, macros and the built-in tools see it: its objects, groups,
    /// models and files, the mouse actions that scripts replay through the drawing tools, and the
    /// events that tell a tool what the user did.
    /// </summary>
    public static class Pd
    {
        #region Types

        /// <summary>
        /// The kind of a diagram object, as a set of bits so that a tool can name several kinds at
        /// once. The values are written to .amw files. The other names are the same kinds under
        /// the names that other parts of the program use.
        /// </summary>
        [Flags]
        public enum PDElementType
        {
            o_type_nothing = 0,
            o_type_rect = 1,
            o_type_ellipse = 2,
            o_type_path = 4,
            o_type_covar = 8,
            o_type_title = 16,
            o_type_frame = 32,
            o_type_dist = 64,
            o_type_avar = 128,

            o_type_var_obs = o_type_rect,
            o_type_observed = o_type_rect,
            o_type_rectangle = o_type_rect,
            o_type_var_unobs = o_type_ellipse,
            o_type_unobserved = o_type_ellipse,
            o_type_variable = o_type_rect | o_type_ellipse,
            /// <summary>The objects that Touch Up acts on.</summary>
            o_type_note = o_type_rect | o_type_ellipse,
            o_type_arrow = o_type_path,
            o_type_arc = o_type_covar,
            REGWGT = o_type_path,
        }

        /// <summary>What to do with unsaved changes when another diagram replaces this one.</summary>
        public enum PDSaveChangesEnum
        {
            pdPromptToSaveChanges = 0,
            pdSaveChanges = 1,
            pdDoNotSaveChanges = 2,
        }

        #endregion

        #region Events

        public delegate void PreFitOptionsEventHandler(SyleLia.ZenraraEngine Sem);
        public delegate void PostFitResultsEventHandler(SyleLia.ZenraraEngine Sem, string ModelName, int status);
        public delegate void QueryUnloadEventHandler(ref bool Cancel);
        public delegate void AmwFileReadEventHandler(string filename);
        public delegate void AmwFileWrittenEventHandler(string filename, bool IsTemplate);
        public delegate void MouseEventHandler(MouseButtons Button, int Shift, double x, double Y);
        public delegate void ObjectEnteredEventHandler(MouseButtons Button, int Shift, int ObjectNumber);
        public delegate void ButtonPressedEventHandler(int ButtonNumber, ref bool Handled);
        public delegate void NotificationEventHandler();

        /// <summary>Before a model is fitted: the handler may set engine options.</summary>
        public static event PreFitOptionsEventHandler PreFitOptions;
        /// <summary>After a model is fitted, with the engine that holds the results.</summary>
        public static event PostFitResultsEventHandler PostFitResults;
        /// <summary>Before the main window closes; a handler may cancel.</summary>
        public static event QueryUnloadEventHandler QueryUnload;
        public static event AmwFileReadEventHandler AmwFileRead;
        public static event AmwFileWrittenEventHandler AmwFileWritten;
        public static event MouseEventHandler MouseDown;
        public static event MouseEventHandler MouseUp;
        /// <summary>The mouse moved onto an object (its number in PDElements).</summary>
        public static event ObjectEnteredEventHandler ObjectEntered;
        /// <summary>A command is about to run; a handler that sets Handled takes it over.</summary>
        public static event ButtonPressedEventHandler ButtonPressed;
        public static event NotificationEventHandler OutputIsInvalid;
        public static event NotificationEventHandler PDChanged;

        public static void RaisePreFitOptions(SyleLia.ZenraraEngine Sem)
        {
            PreFitOptions?.Invoke(Sem);
        }

        public static void RaisePostFitResults(SyleLia.ZenraraEngine Sem, string ModelName, int status)
        {
            PostFitResults?.Invoke(Sem, ModelName, status);
        }

        public static void RaiseQueryUnload(ref bool Cancel)
        {
            QueryUnload?.Invoke(ref Cancel);
        }

        public static void RaiseAmwFileRead(string filename)
        {
            AmwFileRead?.Invoke(filename);
        }

        public static void RaiseAmwFileWritten(string filename, bool IsTemplate)
        {
            AmwFileWritten?.Invoke(filename, IsTemplate);
        }

        public static void RaiseMouseDown(MouseButtons Button, int Shift, double x, double Y)
        {
            MouseDown?.Invoke(Button, Shift, x, Y);
        }

        public static void RaiseMouseUp(MouseButtons Button, int Shift, double x, double Y)
        {
            MouseUp?.Invoke(Button, Shift, x, Y);
        }

        public static void RaiseObjectEntered(MouseButtons Button, int Shift, int ObjectNumber)
        {
            ObjectEntered?.Invoke(Button, Shift, ObjectNumber);
        }

        public static void RaiseButtonPressed(int ButtonNumber, ref bool Handled)
        {
            ButtonPressed?.Invoke(ButtonNumber, ref Handled);
        }

        public static void RaiseOutputIsInvalid()
        {
            OutputIsInvalid?.Invoke();
        }

        public static void RaisePDChanged()
        {
            PDChanged?.Invoke();
        }

        #endregion

        #region Session

        /// <summary>
        /// Every scripted command starts here: it refuses, with the program's message, while a
        /// dialog or a running command keeps the diagram from responding.
        /// </summary>
        public static void MStart()
        {
            MODULE1.VerifyThatCanRespond();
        }

        /// <summary>
        /// For commands that edit the diagram: also shows the input path diagram. A tool number
        /// (such as 4, the covariance tool) releases that tool first when it is latched, so the
        /// press that follows starts it afresh.
        /// </summary>
        public static void MStartInputOnly(int toolNumber = 0)
        {
            MStart();
            if (GRAPHOUT.ShowingOutputPD())
            {
                MODULE2.DisplayInput();
            }
            if (!ADRAW.mf_wpf.IsPathDiagramView())
            {
                ADRAW.mf_wpf.SwitchToPathDiagramView();
            }
            if (toolNumber > 0)
            {
                TBox1Form.GuaranteeButtonOut((ADRAW.Cmd)toolNumber);
            }
        }

        public static void DoEvents()
        {
            Application.DoEvents();
        }

        /// <summary>The main window, as owner of a tool's message boxes.</summary>
        public static System.Windows.Window GetWindow()
        {
            return ADRAW.mf_wpf;
        }

        public static void ShowWithMainWindowAsOwner(Form aForm)
        {
            MODULE1.Show_wf_over_mainform(aForm);
        }

        /// <summary>Locks (enable = false) or unlocks the buttons and menus while a tool works.</summary>
        public static void EnableUserInteraction2(bool enable, bool showHandCursorOnCanvas)
        {
            TBox1Form.DisableAllButtonsAndMenus(!enable, showHandCursorOnCanvas);
        }

        public static void PopAllButtons()
        {
            TBox1Form.PopAllOtherButtons(ADRAW.Cmd.NullCommand);
        }

        #endregion

        #region Objects

        /// <summary>The objects of the current group, numbered from 1.</summary>
        public static PDElementCollection PDElements
        {
            get { return ADRAW.Objects; }
        }

        public static PDElement PDE(int objectNumber)
        {
            return ADRAW.Objects[objectNumber];
        }

        public static PDElement GetPDElement(int objectNumber)
        {
            return ADRAW.Objects[objectNumber];
        }

        public static PDElement GetPDElement(PDElement theElement)
        {
            return theElement;
        }

        /// <summary>The variable of that name (case ignored), or null.</summary>
        public static PDElement GetPDElement(string variableName)
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsVariable() && string.Equals(pde.NameOrCaption, variableName, StringComparison.OrdinalIgnoreCase))
                {
                    return pde;
                }
            }
            return null;
        }

        /// <summary>The covariance between the two variables, in either direction, or null.</summary>
        public static PDElement FindCovariance(PDElement variable1, PDElement variable2)
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsCovariance())
                {
                    if ((pde.Variable1 == variable1 && pde.Variable2 == variable2) || (pde.Variable1 == variable2 && pde.Variable2 == variable1))
                    {
                        return pde;
                    }
                }
            }
            return null;
        }

        /// <summary>The object under the point, or null.</summary>
        public static PDElement XYObject(double x, double Y)
        {
            int i = MPicturePD.Kpicked2(x, Y);
            return i > 0 ? ADRAW.qq[i] : null;
        }

        /// <summary>The point at which a script clicks an object: its centre.</summary>
        public static void GetXYFromElement(PDElement theElement, ref double x, ref double Y)
        {
            x = theElement.GetCenterX();
            Y = theElement.GetCenterY();
        }

        /// <summary>Redraws every object of the diagram.</summary>
        public static void DiagramRedrawDiagram()
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                pde.AddUI();
                pde.UpdateUI();
            }
        }

        /// <summary>Saves one undo step and holds back the ones that the following edits would save.</summary>
        public static void UndoToHere()
        {
            MODULE1.SaveDo();
            MODULE1.SaveDoIsDisabled = true;
        }

        public static void UndoResume()
        {
            MODULE1.SaveDoIsDisabled = false;
        }

        #endregion

        #region Mouse

        /// <summary>
        /// A click of the current tool on the object: the pointer moves onto it, which highlights
        /// it, and the button goes down and up there.
        /// </summary>
        public static void ClickMouse(PDElement theElement)
        {
            double x = 0;
            double y = 0;
            GetXYFromElement(theElement, ref x, ref y);
            MoveMouse(x, y);
            MouseButtonDown(x, y);
            MouseButtonUp(x, y);
        }

        /// <summary>A drag of the current tool from the object's centre to (x2, y2).</summary>
        public static void DragMouse(PDElement theElement, double x2, double y2)
        {
            double x1 = 0;
            double y1 = 0;
            GetXYFromElement(theElement, ref x1, ref y1);
            DragMouse(x1, y1, x2, y2);
        }

        /// <summary>
        /// A drag of the current tool from (x1, y1) to (x2, y2): down at the start, moves in ten
        /// steps, up at the end.
        /// </summary>
        public static void DragMouse(double x1, double y1, double x2, double y2)
        {
            const int steps = 10;
            MoveMouse(x1, y1);
            MouseButtonDown(x1, y1);
            for (int i = 1; i <= steps; i++)
            {
                MoveMouse(x1 + (x2 - x1) * i / steps, y1 + (y2 - y1) * i / steps, MouseButtons.Left);
            }
            MouseButtonUp(x2, y2);
        }

        /// <summary>The same drag with a single move.</summary>
        public static void DragMouseOneStep(double x1, double y1, double x2, double y2)
        {
            MoveMouse(x1, y1);
            MouseButtonDown(x1, y1);
            MoveMouse(x2, y2, MouseButtons.Left);
            MouseButtonUp(x2, y2);
        }

        private static void MoveMouse(double x, double y, MouseButtons button = MouseButtons.None)
        {
            MPicturePD.PicturePD_MouseMove(button, 0, ref x, ref y, null);
        }

        private static void MouseButtonDown(double x, double y)
        {
            MPicturePD.PicturePD_MouseDown(MouseButtons.Left, 0, ref x, ref y, null);
        }

        private static void MouseButtonUp(double x, double y)
        {
            MPicturePD.PicturePD_MouseUp(MouseButtons.Left, 0, ref x, ref y, null);
        }

        #endregion

        #region Drawing by name (plug-ins and the syntax view)

        /// <summary>
        /// The variables that a plug-in or the syntax view drew without a place of their own;
        /// Reposition lays them out.
        /// </summary>
        private static readonly List<PDElement> VariablesDrawnInWithRandomCoordinates = new List<PDElement>();
        private static readonly Random RandomPlace = new Random();

        public static PDElement Observed(string variableName, string value2 = "", string value1 = "")
        {
            return NewVariable(Pd.PDElementType.o_type_rect, variableName, value2, value1);
        }

        public static PDElement Unobserved(string variableName, string value2 = "", string value1 = "")
        {
            return NewVariable(Pd.PDElementType.o_type_ellipse, variableName, value2, value1);
        }

        /// <summary>
        /// A new variable of default size at a random place on the page, marked for Reposition.
        /// value2 is its mean or intercept, value1 its variance.
        /// </summary>
        private static PDElement NewVariable(PDElementType kind, string variableName, string value2, string value1)
        {
            MStartInputOnly();
            bool observed = kind == PDElementType.o_type_rect;
            double halfWidth = 0.5 * (observed ? Persist.BoxWidth : Persist.EllipseWidth);
            double halfHeight = 0.5 * (observed ? Persist.BoxHeight : Persist.EllipseHeight);
            double pageWidth = MODULE2.PixelsFromInches(ADRAW.TargetPageWidthWithDefault());
            double pageHeight = MODULE2.PixelsFromInches(ADRAW.TargetPageHeightWithDefault());
            double x = halfWidth + RandomPlace.NextDouble() * Math.Max(0, pageWidth - 2 * halfWidth);
            double y = halfHeight + RandomPlace.NextDouble() * Math.Max(0, pageHeight - 2 * halfHeight);
            PDElement th = Module1d.NewXObject(kind);
            th.OriginX = x;
            th.OriginY = y;
            th.TermX = x + halfWidth;
            th.TermY = y + halfHeight;
            th.NameOrCaption = variableName;
            th.Value1 = value1;
            th.Value2 = value2;
            th.RandomSizeAndLocation = true;
            th.AddUI();
            th.UpdateUI();
            th.AddXObjectAndDiscard();
            AddToVariablesDrawninWithRandomCoordinatesByPlugin(th);
            return th;
        }

        /// <summary>A path from the predictor to the dependent variable, as the syntax writes "dependent = (value) predictor".</summary>
        public static PDElement Path(string dependentName, string predictorName, string value1)
        {
            return Path(GetPDElement(dependentName), GetPDElement(predictorName), value1);
        }

        public static PDElement Path(PDElement dependent, PDElement predictor, string value1)
        {
            PDElement th = NewArrow(PDElementType.o_type_path, predictor, dependent);
            if (th != null)
            {
                th.Value1 = value1;
            }
            return th;
        }

        public static PDElement Cov(string variableName1, string variableName2, string value1)
        {
            PDElement th = Cov(GetPDElement(variableName1), GetPDElement(variableName2));
            if (th != null)
            {
                th.Value1 = value1;
            }
            return th;
        }

        /// <summary>A covariance from the first variable to the second, in the current shape.</summary>
        public static PDElement Cov(PDElement variable1, PDElement variable2)
        {
            return NewArrow(PDElementType.o_type_covar, variable1, variable2);
        }

        /// <summary>
        /// An arrow between two variables, its ends on the sides that face each other. Null when a
        /// variable is missing.
        /// </summary>
        private static PDElement NewArrow(PDElementType kind, PDElement from, PDElement to)
        {
            if (from == null || to == null)
            {
                return null;
            }
            MStartInputOnly();
            PDElement th = Module1d.NewXObject(kind);
            th.Obj1 = from.MyIndex;
            th.Obj2 = to.MyIndex;
            th.Position1 = from.Coordinates_to_vposition(to.GetCenterX(), to.GetCenterY());
            th.Position2 = to.Coordinates_to_vposition(from.GetCenterX(), from.GetCenterY());
            if (kind == PDElementType.o_type_covar)
            {
                th.phi = ADRAW.global_phi;
                th.Curvature = ADRAW.global_curvature;
            }
            th.AddArrowCovAndDiscard();
            PDElement added = ADRAW.qq[ADRAW.NObjects];
            added.PositionAnArrow();
            added.UpdateUI();
            return added;
        }

        public static void AddToVariablesDrawninWithRandomCoordinatesByPlugin(PDElement theElement)
        {
            if (!VariablesDrawnInWithRandomCoordinates.Contains(theElement))
            {
                VariablesDrawnInWithRandomCoordinates.Add(theElement);
            }
        }

        /// <summary>
        /// Lays out the variables drawn without a place: in rows across the page, below the
        /// objects already placed, each then fixed where it is; their arrows follow.
        /// </summary>
        public static void Reposition()
        {
            if (VariablesDrawnInWithRandomCoordinates.Count == 0)
            {
                return;
            }
            double margin = MODULE2.PixelsFromInches(0.25);
            double pageWidth = MODULE2.PixelsFromInches(ADRAW.TargetPageWidthWithDefault());
            double top = margin;
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsVariable() && !VariablesDrawnInWithRandomCoordinates.Contains(pde))
                {
                    top = Math.Max(top, pde.OriginY + Math.Abs(pde.TermY - pde.OriginY) + margin);
                }
            }
            double x = margin;
            double rowHeight = 0;
            foreach (PDElement pde in VariablesDrawnInWithRandomCoordinates)
            {
                double halfWidth = Math.Abs(pde.TermX - pde.OriginX);
                double halfHeight = Math.Abs(pde.TermY - pde.OriginY);
                if (x + 2 * halfWidth > pageWidth - margin && x > margin)
                {
                    x = margin;
                    top += rowHeight + margin;
                    rowHeight = 0;
                }
                using (new UIUpdateSuppressor())
                {
                    pde.SetOrigin(x + halfWidth, top + halfHeight);
                    pde.SetTerm(x + 2 * halfWidth, top + 2 * halfHeight);
                }
                pde.FreezeSizeAndLocation();
                pde.UpdateUI();
                pde.RepositionConnectedArrows();
                x += 2 * halfWidth + margin;
                rowHeight = Math.Max(rowHeight, 2 * halfHeight);
            }
            VariablesDrawnInWithRandomCoordinates.Clear();
        }

        public static void DoBeforeRunningPlugin()
        {
            VariablesDrawnInWithRandomCoordinates.Clear();
        }

        public static void DoAfterRunningPlugin()
        {
            Reposition();
            MODULE2.CheckAnyObjects();
        }

        #endregion

        #region Groups and models

        public static int NGroups
        {
            get { return GetNGroups(); }
        }

        public static int GetNGroups()
        {
            return CPublicVariables.dbGraphics.ngroups;
        }

        /// <summary>Shows group g (numbered from 1).</summary>
        public static void GroupSelect(int g)
        {
            ADRAW.cmf.MFGroupList.SetSelectedIndex(g - 1, true);
        }

        /// <summary>
        /// The data of group g as the engine takes it: format, file, table, grouping variable and
        /// grouping value.
        /// </summary>
        public static void GetDataFile(int g, ref MiscZenraraTypes.CDatabaseFormat DatabaseFormat, ref string FileName, ref string TableName, ref string GroupingVariable, ref object GroupingValue)
        {
            LD.CAg G = CPublicVariables.dbGraphics.ag[g];
            DatabaseFormat = G.Dbci.Connectstringnumber;
            TableName = G.Dbci.TableName;
            FileName = G.Dbci.FileName;
            GroupingVariable = G.GroupingVariableName;
            if (string.IsNullOrEmpty(G.GroupingVariableName))
            {
                GroupingValue = null;
            }
            else if (G.GroupingVariableType == (int)LD.VariableCharacterType.Numeric)
            {
                GroupingValue = G.GroupingValueNumeric;
            }
            else
            {
                GroupingValue = G.GroupingValueChar;
            }
        }

        /// <summary>The models' names and constraints, both numbered from 1.</summary>
        public static void GetModels(ref string[] Names, ref string[] Constraints)
        {
            int n = ADRAW.cmf.MFmodelList.ItemsCount();
            Names = new string[n + 1];
            Constraints = new string[n + 1];
            for (int i = 1; i <= n; i++)
            {
                Names[i] = CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(i - 1));
                Constraints[i] = ADRAW.ModelCollection[i].Constraints;
            }
        }

        public static void ModelAdd(string ModelName, string ModelConstraints)
        {
            MformCode.AddModel(ModelName, ModelConstraints);
        }

        public static void ModelRedefine(int ModelNumber, string ModelName, string ModelConstraints)
        {
            MformCode.ReplaceModel(ModelNumber, ModelName, ModelConstraints);
        }

        /// <summary>Shows the model of that name (its estimates, when the output is shown).</summary>
        public static void ModelSelect(string modelName)
        {
            for (int i = 0; i < ADRAW.cmf.MFmodelList.ItemsCount(); i++)
            {
                if (string.Equals(CodeOnly_ZenraraGraphics.StripOKPrefix(ADRAW.cmf.MFmodelList.ItemString(i)), modelName, StringComparison.OrdinalIgnoreCase))
                {
                    ADRAW.cmf.MFmodelList.SetSelectedIndex(i, true);
                    return;
                }
            }
        }

        /// <summary>The analysis properties go into the engine; 0 when they were applied.</summary>
        public static int ApplyAnalysisProperties(SyleLia.ZenraraEngine sem)
        {
            MODULE2.ApplyAnalysisProperties(sem);
            return 0;
        }

        /// <summary>The diagram's groups, their data and diagrams, and the models go into the engine.</summary>
        public static void SpecifyModel(SyleLia.ZenraraEngine sem)
        {
            MODULE2.SpecifyModel(sem);
        }

        public static void DisplayInputPD()
        {
            MODULE2.DisplayInput();
        }

        public static void DisplayOutputPD()
        {
            MODULE2.DisplayOutput();
        }

        /// <summary>The shown estimates no longer fit the diagram.</summary>
        public static void InvalidateOutput()
        {
            GRAPHOUT.InvalidateAllOutputControls();
        }

        /// <summary>How far the results file is out of date (Dirty: 0 up to date, 1 appearance ... 6 missing).</summary>
        public static int IsDirtyAmp()
        {
            return Dirty.dirty_flag_amp;
        }

        /// <summary>A property of the diagram by name: "groupname" is the current group's name.</summary>
        public static object NewMethod(string propertyName)
        {
            if (string.Equals(propertyName, "groupname", StringComparison.OrdinalIgnoreCase))
            {
                return CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Name;
            }
            return null;
        }

        /// <summary>A colour as the diagram's objects keep it.</summary>
        public static object NewMethod(System.Drawing.Color color)
        {
            return Module1_wpf.StringFromDrawingColor(color);
        }

        /// <summary>Deletes the selected model.</summary>
        public static void ModelDelete()
        {
            ADRAW.ManageModelsForm.DeleteModel();
        }

        #endregion

        #region Files and commands

        public static string AmwFileName()
        {
            return LD.CDbfile.TheAmwFileName;
        }

        /// <summary>Opens a model file; true when it could not be opened (the version history relies on it).</summary>
        public static bool FileOpen(string fileName)
        {
            return Module1e.OldFile_Doit(fileName, "amw", true, PDSaveChangesEnum.pdPromptToSaveChanges) != Module1b.ResultOkCancelError.BOC_OK;
        }

        public static bool FileSave()
        {
            return MODULE1.Savefile_doit() == Module1b.ResultOkCancelError.OkRslt;
        }

        public static bool FileSaveAs(string fileName = "")
        {
            return MODULE1.FileSaveAs(fileName) == Module1b.ResultOkCancelError.OkRslt;
        }

        public static void FileExit()
        {
            ADRAW.mf_wpf.Close();
        }

        public static void AnalyzeCalculateEstimates()
        {
            MStart();
            TBox1Form.GuaranteeButtonIn(ADRAW.Cmd.CalculateEstimates);
        }

        /// <summary>The whole model (groups, data, diagram, models) as XML; 0 when it could be built.</summary>
        public static long GetXML(ref string XMLString)
        {
            try
            {
                XMLString = new CGlobalModel().GetXMLMultiGroupModel();
                return 0;
            }
            catch (Exception ex)
            {
                GEHandlerModule.ShowError(ex);
                return 1;
            }
        }

        /// <summary>A check box of a dialog, by the dialog's and the control's names.</summary>
        public static CheckBox GetCheckBox(string formName, string controlName)
        {
            return (CheckBox)GetControl(formName, controlName);
        }

        public static RadioButton GetRadioButton(string formName, string controlName)
        {
            return (RadioButton)GetControl(formName, controlName);
        }

        public static TextBox GetTextBox(string formName, string controlName)
        {
            return (TextBox)GetControl(formName, controlName);
        }

        public static Button GetButton(string formName, string controlName)
        {
            return (Button)GetControl(formName, controlName);
        }

        /// <summary>The dialogs are named "formclass_" and the name that callers give.</summary>
        private static Control GetControl(string formName, string controlName)
        {
            foreach (Form f in ADRAW.MakeshiftFormsCollection)
            {
                if (string.Equals(f.Name, formName, StringComparison.OrdinalIgnoreCase) || string.Equals(f.Name, "formclass_" + formName, StringComparison.OrdinalIgnoreCase))
                {
                    Control[] found = f.Controls.Find(controlName, true);
                    if (found.Length > 0)
                    {
                        return found[0];
                    }
                }
            }
            throw new ArgumentException(Rr.NoTranslate("No control " + controlName + " on " + formName));
        }

        #endregion
    }
}
