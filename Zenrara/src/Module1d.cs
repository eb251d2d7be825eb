using System;
using System.Globalization;
using System.IO;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The part of the old Module1 that keeps the diagram's bookkeeping: how dirty it is, the
    /// object list qq, the current group, the undo ring, names on file and in the engine, the
    /// toolbar state, and the mouse-up actions of the tools that reshape a latent variable's
    /// neighbourhood (touch up, rotate, reflect, indicator, unique).
    /// </summary>
    internal static class Module1d
    {
        #region Dirty state

        /// <summary>
        /// Records a change: 1 changes only how the diagram looks, 2 its constraints, 3 the model.
        /// The date stamps of that level and below are renewed, so results computed before it
        /// count as out of date to that level (Dirty compares them with the files' stamps).
        /// </summary>
        public static void Make_dirty(int level)
        {
            if (level <= 0 || ADRAW.reading_an_old_file)
            {
                return;
            }
            string stamp = DateTime.Now.Ticks.ToString(CultureInfo.InvariantCulture);
            ADRAW.SNewDateTime1 = stamp;
            if (level >= 2)
            {
                ADRAW.SNewDateTime2 = stamp;
            }
            if (level >= 3)
            {
                ADRAW.SNewDateTime3 = stamp;
            }
            Dirty.dirty_flag_amw = Math.Max(Dirty.dirty_flag_amw, level);
            Dirty.dirty_flag_amo = Math.Max(Dirty.dirty_flag_amo, level);
            Dirty.dirty_flag_amp = Math.Max(Dirty.dirty_flag_amp, level);
            Dirty.EnableOrDisableOutputButtons();
            if (level >= 2)
            {
                GRAPHOUT.InvalidateAllOutputControls();
            }
            Pd.RaisePDChanged();
        }

        /// <summary>How far the diagram has changed since it was read or saved (0 = not at all).</summary>
        public static int Isdirty_amp()
        {
            return Dirty.dirty_flag_amw;
        }

        #endregion

        #region Names and labels

        /// <summary>A diagram name as the engine knows it: the lines of a name joined by spaces.</summary>
        public static string Label_to_zenrara(string label)
        {
            return Module1e.ReplaceCrLfWithSpace(label ?? "").Trim();
        }

        /// <summary>One line of the .amw file holds one attribute, so line breaks are written as \n.</summary>
        public static string Label_to_file(string label)
        {
            return (label ?? "").Replace("\r\n", "\\n");
        }

        public static string Label_from_file(string label)
        {
            return (label ?? "").Replace("\\n", "\r\n");
        }

        /// <summary>"name&lt;TAB&gt;label": the name.</summary>
        public static string BeforeTab(ref string nameAndLabel)
        {
            int tab = (nameAndLabel ?? "").IndexOf('\t');
            return tab < 0 ? nameAndLabel ?? "" : nameAndLabel.Substring(0, tab);
        }

        /// <summary>"name&lt;TAB&gt;label": the label, "" when there is no tab.</summary>
        public static string AfterTab(ref string nameAndLabel)
        {
            int tab = (nameAndLabel ?? "").IndexOf('\t');
            return tab < 0 ? "" : nameAndLabel.Substring(tab + 1);
        }

        /// <summary>
        /// Puts a number into a parameter format: the first run of the letter (such as "x.xx")
        /// becomes the value with as many decimals as letters follow the point. A format without
        /// the letter is returned as it is.
        /// </summary>
        public static string Jformat(double value, string format, string letter)
        {
            format = format ?? "";
            int start = format.IndexOf(letter, StringComparison.OrdinalIgnoreCase);
            if (start < 0)
            {
                start = format.IndexOf("." + letter, StringComparison.OrdinalIgnoreCase);
            }
            if (start < 0)
            {
                return format;
            }
            int point = format[start] == '.' ? start : -1;
            int decimals = 0;
            int end = start + 1;
            for (; end < format.Length; end++)
            {
                string c = format.Substring(end, 1);
                if (c == "." && point < 0)
                {
                    point = end;
                }
                else if (string.Equals(c, letter, StringComparison.OrdinalIgnoreCase))
                {
                    if (point >= 0)
                    {
                        decimals++;
                    }
                }
                else
                {
                    break;
                }
            }
            string text = value.ToString("F" + decimals.ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture);
            return format.Substring(0, start) + text + format.Substring(end);
        }

        /// <summary>The window title and the short name used in captions: the model file's name.</summary>
        public static void Make_project_name()
        {
            string file = LD.CDbfile.TheAmwFileName ?? "";
            if (file.Length == 0)
            {
                ADRAW.project_name = Rr.Xr("84_Unnamed project");
                ADRAW.short_project_name = "";
            }
            else
            {
                ADRAW.project_name = Path.Combine(Path.GetDirectoryName(file) ?? "", Path.GetFileNameWithoutExtension(file));
                ADRAW.short_project_name = Path.GetFileNameWithoutExtension(file);
            }
            if (ADRAW.mf_wpf != null && ADRAW.cmf != null)
            {
                MODULE1.Set_caption();
            }
        }

        /// <summary>
        /// Empty when every variable of the current group has a name and no two share one;
        /// otherwise the message (also shown unless the caller shows it itself).
        /// </summary>
        public static string Missing_or_duplicate_names(bool callerDisplaysError)
        {
            string message = "";
            for (int i = 1; i <= ADRAW.NObjects && message.Length == 0; i++)
            {
                PDElement pde = ADRAW.qq[i];
                if (!pde.IsVariable())
                {
                    continue;
                }
                string name = Label_to_zenrara(pde.NameOrCaption);
                if (name.Length == 0)
                {
                    message = Module1b.In_group() + Rr.NoTranslate("Every variable must have a name.");
                    break;
                }
                for (int j = i + 1; j <= ADRAW.NObjects; j++)
                {
                    if (ADRAW.qq[j].IsVariable() && string.Equals(name, Label_to_zenrara(ADRAW.qq[j].NameOrCaption), StringComparison.OrdinalIgnoreCase))
                    {
                        message = Module1b.In_group() + Rr.XrMacro("87_There is more than one variable named '%1'.", name);
                        break;
                    }
                }
            }
            if (message.Length > 0 && !callerDisplaysError)
            {
                Su.WinformsErrorMessageBox(message);
            }
            return message;
        }

        #endregion

        #region Toolbar state

        public static void Button_on(ADRAW.Cmd button)
        {
            ADRAW.zbutton[(int)button].State = ADRAW.Buttonstate.On;
            SetToggle(button, true);
        }

        public static void Button_out(ADRAW.Cmd button)
        {
            ADRAW.zbutton[(int)button].State = ADRAW.Buttonstate.Out;
            SetToggle(button, false);
        }

        /// <summary>
        /// For a window that closes itself: its command is drawn out and no longer the one in
        /// force.
        /// </summary>
        public static void ButtonOutMenuUncheck(ADRAW.Cmd button)
        {
            Button_out(button);
            if (ADRAW.LastButton == button)
            {
                ADRAW.LastButton = ADRAW.Cmd.NullCommand;
            }
            CommandManager.InvalidateRequerySuggested();
        }

        private static void SetToggle(ADRAW.Cmd button, bool isChecked)
        {
            ToggleButton toggle = ButtonMapper.GetToggleButtonFromCmd(button);
            if (toggle != null)
            {
                toggle.IsChecked = isChecked;
            }
        }

        #endregion

        #region Objects and groups

        /// <summary>A new object of the kind, with the diagram's default fonts, colours and pen.</summary>
        public static PDElement NewXObject(Pd.PDElementType kind)
        {
            var pde = new PDElement { o_type = kind };
            pde.NameFontSizeField = kind == Pd.PDElementType.o_type_title ? ADRAW.default_tp_fontsize : ADRAW.default_vp_fontsize;
            pde.NameFontBoldField = kind == Pd.PDElementType.o_type_title ? ADRAW.default_tp_fontbold : ADRAW.default_vp_fontbold;
            pde.NameFontItalicField = kind == Pd.PDElementType.o_type_title ? ADRAW.default_tp_fontitalic : ADRAW.default_vp_fontitalic;
            pde.ParameterFontSizeField = ADRAW.default_pp_fontsize;
            pde.ParameterFontBoldField = ADRAW.default_pp_fontbold;
            pde.ParameterFontItalicField = ADRAW.default_pp_fontitalic;
            pde.ParameterOrientationField = ADRAW.Default_ParameterOrientation;
            pde.PenwidthField = ADRAW.ObjectPenwidth;
            pde.FillColorField = ColorOrDefault(ADRAW.ObjectFillColor, Module1_wpf.DefaultFillColor());
            pde.FillColor2Field = ColorOrDefault(ADRAW.ObjectFillColor2, Module1_wpf.DefaultFillColor2());
            pde.BorderColorField = ColorOrDefault(ADRAW.ObjectBorderColor, Module1_wpf.DefaultBorderColor());
            pde.BorderColor2Field = ColorOrDefault(ADRAW.ObjectBorderColor2, Module1_wpf.DefaultBorderColor2());
            pde.NameColorField = ColorOrDefault(ADRAW.ObjectNameColor, Module1_wpf.DefaultNameColor());
            pde.ParameterColorField = ColorOrDefault(ADRAW.ObjectParameterColor, Module1_wpf.DefaultParameterColor());
            pde.FillAngleField = ADRAW.ObjectFillAngle;
            pde.BorderAngleField = ADRAW.ObjectBorderAngle;
            pde.FillLinearOrRadialField = ADRAW.ObjectFillLinearOrRadial;
            pde.InvisiblePictureField = ADRAW.ObjectInvisiblePicture;
            pde.InvisibleNameField = ADRAW.ObjectInvisibleName;
            pde.InvisibleParametersField = ADRAW.ObjectInvisibleParameters;
            pde.Value_Allgroups = ADRAW.ObjectAllGroupsChecked;
            switch (kind)
            {
                case Pd.PDElementType.o_type_rect:
                    pde.ParameterPositionField = ADRAW.default_pos_rect;
                    break;
                case Pd.PDElementType.o_type_ellipse:
                    pde.ParameterPositionField = ADRAW.default_pos_ellipse;
                    break;
                case Pd.PDElementType.o_type_path:
                    pde.ParameterPositionField = ADRAW.default_pos_path;
                    break;
                case Pd.PDElementType.o_type_covar:
                    pde.ParameterPositionField = ADRAW.default_pos_covar;
                    pde.phi = ADRAW.global_phi;
                    pde.curvatureField = ADRAW.global_curvature;
                    break;
            }
            return pde;
        }

        private static string ColorOrDefault(string color, System.Windows.Media.Color defaultColor)
        {
            return string.IsNullOrEmpty(color) ? Module1_wpf.StringFromWindowsMediaColor(defaultColor) : color;
        }

        /// <summary>A new object that copies another (its visuals included, as OpEquals does).</summary>
        public static PDElement NewXObjectWith(PDElement source)
        {
            var pde = new PDElement();
            pde.OpEquals(source);
            return pde;
        }

        /// <summary>qq[1..NObjects] becomes Objects again, each object knowing its position.</summary>
        public static void UpdateQQPart1()
        {
            int n = ADRAW.Objects.Count;
            ADRAW.qq = new PDElement[n + 1];
            for (int i = 1; i <= n; i++)
            {
                ADRAW.qq[i] = ADRAW.Objects[i];
                ADRAW.qq[i].MyIndex = i;
            }
            ADRAW.NObjects = n;
        }

        /// <summary>
        /// Rebuilds qq from Objects, makes room in the per-object work arrays, and counts the paths
        /// into and out of each variable.
        /// </summary>
        public static void UpdateQQ()
        {
            UpdateQQPart1();
            Module1e.Need(0, ADRAW.NObjects);
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                ADRAW.qq[i].Incoming = 0;
                ADRAW.qq[i].Outgoing = 0;
            }
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                PDElement pde = ADRAW.qq[i];
                if (pde.IsPath() && pde.Obj1 >= 1 && pde.Obj1 <= ADRAW.NObjects && pde.Obj2 >= 1 && pde.Obj2 <= ADRAW.NObjects)
                {
                    ADRAW.qq[pde.Obj1].Outgoing++;
                    ADRAW.qq[pde.Obj2].Incoming++;
                }
            }
        }

        /// <summary>Shows the group that the group list has selected.</summary>
        public static void SetCurrentGroupFromListbox()
        {
            int group = ADRAW.cmf.MFGroupList.SelectedIndex + 1;
            MakeCurrentGroup(group < 1 ? 1 : group);
        }

        /// <summary>
        /// Puts group G's stored objects on the canvas (new visuals for each) and makes G current.
        /// </summary>
        public static void MakeCurrentGroup(int G)
        {
            if (G < 1 || G > ADRAW.ag_objects.Count)
            {
                return;
            }
            ADRAW.gCurrentGroup = G;
            if (ADRAW.cmf.MFGroupList.SelectedIndex != G - 1 && G - 1 < ADRAW.cmf.MFGroupList.ItemsCount())
            {
                ADRAW.cmf.MFGroupList.SetSelectedIndex(G - 1, false);
            }
            MODULE2.ClearObjectsAndCanvas();
            PDElementCollection stored = ADRAW.ag_objects[G];
            int n = Math.Min(CPublicVariables.dbGraphics.ag[G].NObjects, stored.Count);
            for (int i = 1; i <= n; i++)
            {
                PDElement pde = NewXObjectWith(stored[i]);
                pde.ZeroTheVisualRepresentationReferences();
                pde.IsHighlightedField = false;
                pde.AddUI();
                MODULE1.ObjectsAdd(pde);
            }
            UpdateQQ();
            foreach (PDElement pde in ADRAW.Objects)
            {
                pde.UpdateUI();
            }
            if (ADRAW.highlighted_object > ADRAW.NObjects)
            {
                ADRAW.highlighted_object = 0;
            }
            MODULE2.CheckAnyObjects();
        }

        /// <summary>
        /// The mouse-up of Move and Copy also takes along the objects that belong to the
        /// designated ones: the indicators and residuals of a latent variable and the residual of
        /// any variable (see MODULE1.Super_select); they are added to the designated list.
        /// </summary>
        public static void Make_select_smarter()
        {
            if (ADRAW.n_designated == 0)
            {
                return;
            }
            Module1b.Classify_Objects(0);
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                ADRAW.md[i].super_selected = false;
            }
            bool moving = ADRAW.p_lastb == ADRAW.Cmd.Move || ADRAW.p_lastb == ADRAW.Cmd.Copy;
            for (int d = 1; d <= ADRAW.n_designated; d++)
            {
                int o = ADRAW.designated_list[d];
                for (int i = 1; i <= ADRAW.NObjects; i++)
                {
                    bool belongs = ADRAW.md[i].unique_for_variable == o
                        || (ADRAW.md[o].latent != 0 && (ADRAW.md[i].unique_for_latent == o || ADRAW.md[i].indicator_for_latent == o));
                    if (moving && belongs)
                    {
                        ADRAW.md[i].super_selected = true;
                    }
                }
            }
            for (int d = 1; d <= ADRAW.n_designated; d++)
            {
                ADRAW.md[ADRAW.designated_list[d]].super_selected = false;
            }
            int extra = 0;
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.md[i].super_selected)
                {
                    extra++;
                }
            }
            Module1e.Need(0, ADRAW.NObjects + extra);
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.md[i].super_selected)
                {
                    ADRAW.n_designated++;
                    ADRAW.designated_list[ADRAW.n_designated] = i;
                }
            }
        }

        /// <summary>
        /// True when latent variable i has the size (width p, height q) of another one, within
        /// tolerance; the two are then shaped, moved and reflected alike.
        /// </summary>
        public static bool Latent_variables_are_matched(bool sameKind, int i, int j, double p, double q, double tolerance)
        {
            PDElement a = ADRAW.qq[i];
            if (sameKind && a.o_type != ADRAW.qq[j].o_type)
            {
                return false;
            }
            return Math.Abs(a.TermX - a.OriginX - p) < tolerance && Math.Abs(a.TermY - a.OriginY - q) < tolerance;
        }

        /// <summary>True when the segments (x1,y1)-(x2,y2) and (x3,y3)-(x4,y4) cross.</summary>
        public static bool Intersect(ref double x1, ref double y1, ref double x2, ref double y2, ref double x3, ref double y3, ref double x4, ref double y4)
        {
            double d1 = Side(x3, y3, x4, y4, x1, y1);
            double d2 = Side(x3, y3, x4, y4, x2, y2);
            double d3 = Side(x1, y1, x2, y2, x3, y3);
            double d4 = Side(x1, y1, x2, y2, x4, y4);
            return d1 * d2 < 0 && d3 * d4 < 0;
        }

        private static double Side(double ax, double ay, double bx, double by, double px, double py)
        {
            return (bx - ax) * (py - ay) - (by - ay) * (px - ax);
        }

        #endregion

        #region Undo

        public static void Init_undo()
        {
            ADRAW.n_done = 0;
            ADRAW.n_undone = 0;
            ADRAW.n_justsaved = 0;
            MODULE2.Enable_undo();
            MODULE2.Enable_redo();
        }

        /// <summary>The next slot of the undo ring 1..5.</summary>
        public static int Incrmod(int slot)
        {
            return slot % 5 + 1;
        }

        #endregion

        #region Files

        /// <summary>
        /// Reads a model, template or backup file and sets the program up for it: undo, the
        /// buttons, the page and the output controls start afresh.
        /// </summary>
        public static Module1b.ResultOkCancelError ReadOldAmwAmtBkFileAndReinitialize(string fileName, string amwAmtBk, bool showMessage, Pd.PDSaveChangesEnum saveChanges)
        {
            var result = Module1e.ReadOldAmwAmtBkFileWithoutReinitializing(fileName, amwAmtBk, showMessage, saveChanges);
            Init_undo();
            MODULE2.Enable_all_buttons(true);
            MODULE2.Enable_button(ADRAW.Cmd.Scroll, false);
            MODULE2.CheckAnyObjects();
            MODULE2.EnableBasedOnDataScalingUse();
            ADRAW.mf_wpf.Wpf_zoom_page();
            return result;
        }

        /// <summary>
        /// False when the group's data file can be used with the diagram; otherwise the problem
        /// has been reported (unless the caller reports it) and the result is true.
        /// </summary>
        public static bool DbFileProblems1(int group, bool callerDisplaysError)
        {
            LD.CAg ag = CPublicVariables.dbGraphics.ag[group];
            string problem = DbFileRelated.GetDataDimensionsOrInitialize(ag, true);
            if (string.IsNullOrEmpty(problem))
            {
                return false;
            }
            if (!callerDisplaysError)
            {
                Su.WinformsErrorMessageBox(Module1b.In_group() + problem);
            }
            return true;
        }

        #endregion

        #region Mouse-up actions

        /// <summary>
        /// Touch up: the arrows of a variable leave it from the side that faces their other end,
        /// spread evenly along that side and without crossing. Clicking an arrow touches up its
        /// two ends.
        /// </summary>
        public static void Mouseup_prettify(int obj)
        {
            if (obj < 1 || obj > ADRAW.NObjects)
            {
                return;
            }
            PDElement th = ADRAW.qq[obj];
            if (th.Isarrow())
            {
                Mouseup_prettify(th.Obj1);
                Mouseup_prettify(th.Obj2);
                return;
            }
            if (!th.IsVariable())
            {
                return;
            }
            int[] arrows = new int[ADRAW.NObjects + 1];
            int n = 0;
            // Covariances first, then paths: the untangling steps stop at the first arrow of the
            // other kind.
            foreach (Pd.PDElementType kind in new[] { Pd.PDElementType.o_type_covar, Pd.PDElementType.o_type_path })
            {
                for (int i = 1; i <= ADRAW.NObjects; i++)
                {
                    PDElement a = ADRAW.qq[i];
                    if (a.o_type == kind && (a.Obj1 == obj || a.Obj2 == obj) && a.Obj1 != a.Obj2)
                    {
                        arrows[++n] = i;
                    }
                }
            }
            if (n == 0)
            {
                return;
            }
            for (int k = 1; k <= n; k++)
            {
                PDElement a = ADRAW.qq[arrows[k]];
                if (th.IsUnobservedVariable() && a.IsCovariance())
                {
                    Module1e.Prettify_covariance(th, a);
                }
                else if (th.IsUnobservedVariable())
                {
                    PDElement other = ADRAW.qq[a.Obj1 == obj ? a.Obj2 : a.Obj1];
                    double p = th.Coordinates_to_vposition(other.GetCenterX(), other.GetCenterY());
                    if (a.Obj1 == obj) a.Position1 = p; else a.Position2 = p;
                }
                else
                {
                    Module1e.Pick_a_side(th, a, 0.5);
                }
            }
            if (th.IsObservedVariable())
            {
                // Each side holds a quarter of the outline; its arrows are spread evenly on it.
                for (double side = 0; side < 1; side += 0.25)
                {
                    int[] onSide = new int[n + 1];
                    int m = 0;
                    for (int k = 1; k <= n; k++)
                    {
                        PDElement a = ADRAW.qq[arrows[k]];
                        double p = a.Obj1 == obj ? a.Position1 : a.Position2;
                        if (Module1e.Position_to_side(p) == Module1e.Position_to_side(side + 0.125))
                        {
                            onSide[++m] = arrows[k];
                        }
                    }
                    if (m == 0)
                    {
                        continue;
                    }
                    MODULE1.Sort_arrows_on_a_side(obj, onSide, m);
                    for (int k = 1; k <= m; k++)
                    {
                        PDElement a = ADRAW.qq[onSide[k]];
                        double p = side + 0.25 * k / (m + 1);
                        if (a.Obj1 == obj) a.Position1 = p; else a.Position2 = p;
                    }
                }
            }
            MODULE1.Untangle_covar(obj, arrows, n);
            MODULE1.Untangle_path(obj, arrows, n);
            for (int k = 1; k <= n; k++)
            {
                ADRAW.qq[arrows[k]].PositionAnArrow();
                ADRAW.qq[arrows[k]].UpdateUI();
            }
            Make_dirty(1);
        }

        /// <summary>
        /// The indicators of the highlighted latent variable, with their residuals, turn a
        /// quarter (or, with rotate45, an eighth) of a turn clockwise about it.
        /// </summary>
        public static void Mouseup_rotate(bool rotate45)
        {
            int o = ADRAW.highlighted_object;
            if (!IsLatentWithIndicators(o))
            {
                return;
            }
            MODULE1.SaveDo();
            double xc = ADRAW.qq[o].GetCenterX();
            double yc = ADRAW.qq[o].GetCenterY();
            foreach (int k in Cluster(o))
            {
                PDElement pde = ADRAW.qq[k];
                double dx = pde.GetCenterX() - xc;
                double dy = pde.GetCenterY() - yc;
                if (rotate45)
                {
                    MODULE1.Rotate_right_45(ref dx, ref dy);
                }
                else
                {
                    MODULE1.Rotate_right_90(ref dx, ref dy);
                }
                MoveCenter(pde, xc + dx, yc + dy);
            }
            foreach (PDElement a in ADRAW.Objects)
            {
                if (a.Isarrow() && (a.Obj1 == o || a.Obj2 == o))
                {
                    if (a.Obj1 == o) a.Position1 = rotate45 ? MODULE1.Rotate_position_45(a.Position1) : MODULE1.Rotate_position_90(a.Position1);
                    else a.Position2 = rotate45 ? MODULE1.Rotate_position_45(a.Position2) : MODULE1.Rotate_position_90(a.Position2);
                }
            }
            FinishReshape(o);
        }

        /// <summary>
        /// The indicators of the highlighted latent variable, with their residuals, change sides:
        /// those above or below it are mirrored top to bottom, those beside it left to right.
        /// </summary>
        public static void Mouseup_reflect(bool leftToRight)
        {
            int o = ADRAW.highlighted_object;
            if (!IsLatentWithIndicators(o))
            {
                return;
            }
            MODULE1.SaveDo();
            double xc = ADRAW.qq[o].GetCenterX();
            double yc = ADRAW.qq[o].GetCenterY();
            double sx = 0, sy = 0;
            foreach (int k in Cluster(o))
            {
                sx += Math.Abs(ADRAW.qq[k].GetCenterX() - xc);
                sy += Math.Abs(ADRAW.qq[k].GetCenterY() - yc);
            }
            bool horizontal = leftToRight || sx > sy;
            foreach (int k in Cluster(o))
            {
                PDElement pde = ADRAW.qq[k];
                if (horizontal)
                {
                    MoveCenter(pde, 2 * xc - pde.GetCenterX(), pde.GetCenterY());
                }
                else
                {
                    MoveCenter(pde, pde.GetCenterX(), 2 * yc - pde.GetCenterY());
                }
            }
            foreach (PDElement a in ADRAW.Objects)
            {
                if (!a.Isarrow())
                {
                    continue;
                }
                if (a.Obj1 == o) a.Position1 = ReflectPosition(ADRAW.qq[o], a.Position1, horizontal);
                if (a.Obj2 == o) a.Position2 = ReflectPosition(ADRAW.qq[o], a.Position2, horizontal);
            }
            FinishReshape(o);
        }

        private static double ReflectPosition(PDElement end, double position, bool horizontal)
        {
            if (end.IsUnobservedVariable())
            {
                return horizontal ? Module1e.Reflect_ellipse_position_horizontal(position) : Module1e.Reflect_ellipse_position_vertical(position);
            }
            return horizontal ? Module1e.Reflect_rect_position_horizontal(position) : Module1e.Reflect_rect_position_vertical(position);
        }

        /// <summary>
        /// Adds an indicator to the highlighted latent variable: an observed variable below it, in
        /// line with the indicators it has, with a residual below that. The first indicator's path
        /// and every residual's path are fixed at 1.
        /// </summary>
        public static void Mouseup_create_indicator()
        {
            int o = ADRAW.highlighted_object;
            if (o < 1 || !ADRAW.qq[o].IsUnobservedVariable())
            {
                return;
            }
            MODULE1.SaveDo();
            Module1b.Classify_Objects(0);
            PDElement latent = ADRAW.qq[o];
            double w = Math.Abs(latent.TermX - latent.OriginX);
            double h = Math.Abs(latent.TermY - latent.OriginY);
            int existing = 0;
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.md[i].indicator_for_latent == o)
                {
                    existing++;
                }
            }
            double boxW = w * 0.6;
            double boxH = h * 0.6;
            double x = latent.GetCenterX() + existing * boxW * 0.75;
            double y = latent.GetCenterY() + h * 2;
            // The indicators stay centred under the latent variable.
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.md[i].indicator_for_latent == o)
                {
                    PDElement other = ADRAW.qq[i];
                    MoveCenter(other, other.GetCenterX() - boxW * 0.75, other.GetCenterY());
                }
            }
            PDElement box = NewXObject(Pd.PDElementType.o_type_rect);
            box.SetOrigin(x - boxW / 2, y - boxH / 2);
            box.SetTerm(x + boxW / 2, y + boxH / 2);
            box.AddUI();
            box.AddXObjectAndDiscard();
            int boxIndex = ADRAW.NObjects;
            AddPath(o, boxIndex, existing == 0 ? "1" : "");
            AddResidual(boxIndex, x, y + boxH * 2, boxW * 0.6, boxH * 0.8);
            FinishReshape(o);
        }

        /// <summary>
        /// Adds a residual to the highlighted variable: an unobserved variable above it (beside
        /// it when that place is taken by an arrow), with its path fixed at 1.
        /// </summary>
        public static void Mouseup_create_unique()
        {
            int o = ADRAW.highlighted_object;
            if (o < 1 || !ADRAW.qq[o].IsVariable())
            {
                return;
            }
            MODULE1.SaveDo();
            PDElement v = ADRAW.qq[o];
            double w = Math.Abs(v.TermX - v.OriginX);
            double h = Math.Abs(v.TermY - v.OriginY);
            double size = Math.Min(w, h) * 0.8;
            AddResidual(o, v.GetCenterX(), v.GetCenterY() - h / 2 - size * 1.2, size, size);
            FinishReshape(o);
        }

        private static void AddResidual(int target, double x, double y, double w, double h)
        {
            PDElement residual = NewXObject(Pd.PDElementType.o_type_ellipse);
            residual.SetOrigin(x - w / 2, y - h / 2);
            residual.SetTerm(x + w / 2, y + h / 2);
            residual.AddUI();
            residual.AddXObjectAndDiscard();
            AddPath(ADRAW.NObjects, target, "1");
        }

        private static void AddPath(int from, int to, string value)
        {
            PDElement path = NewXObject(Pd.PDElementType.o_type_path);
            path.Obj1 = from;
            path.Obj2 = to;
            path.Position1 = ADRAW.qq[from].Coordinates_to_vposition(ADRAW.qq[to].GetCenterX(), ADRAW.qq[to].GetCenterY());
            path.Position2 = ADRAW.qq[to].Coordinates_to_vposition(ADRAW.qq[from].GetCenterX(), ADRAW.qq[from].GetCenterY());
            path.Value1 = value;
            path.AddArrowCovAndDiscard();
            ADRAW.qq[ADRAW.NObjects].PositionAnArrow();
            ADRAW.qq[ADRAW.NObjects].UpdateUI();
        }

        private static bool IsLatentWithIndicators(int o)
        {
            if (o < 1 || o > ADRAW.NObjects || !ADRAW.qq[o].IsUnobservedVariable())
            {
                return false;
            }
            Module1b.Classify_Objects(0);
            return ADRAW.md[o].latent != 0;
        }

        /// <summary>The indicators of latent variable o and the residuals that belong to them.</summary>
        private static System.Collections.Generic.List<int> Cluster(int o)
        {
            var members = new System.Collections.Generic.List<int>();
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                if (ADRAW.md[i].indicator_for_latent == o || (ADRAW.md[i].unique_for_latent == o && ADRAW.md[i].unique_for_variable != o))
                {
                    members.Add(i);
                }
            }
            return members;
        }

        private static void MoveCenter(PDElement pde, double x, double y)
        {
            double dx = x - pde.GetCenterX();
            double dy = y - pde.GetCenterY();
            pde.SetOrigin(pde.OriginX + dx, pde.OriginY + dy);
            pde.SetTerm(pde.TermX + dx, pde.TermY + dy);
            pde.UpdateUI();
        }

        /// <summary>Arrows follow the moved variables; the latent variable's neighbourhood is touched up.</summary>
        private static void FinishReshape(int o)
        {
            foreach (PDElement pde in ADRAW.Objects)
            {
                if (pde.IsVariable())
                {
                    pde.RepositionConnectedArrows();
                }
            }
            MODULE1.Super_mouseup_prettify(o);
            Make_dirty(3);
            MODULE2.CheckAnyObjects();
        }

        #endregion
    }
}
