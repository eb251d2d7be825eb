/*
 * Lets the user try other values for the fitted parameters of a diagram object and see the
 * resulting chi-square at once. MakeVisible calls StartLab when no lab is running. StartLab fits
 * the model once in the engine kept in ADRAW.gAE, stores each parameter's value in tutor_thetal
 * and records in Parameter_Indices which object and slot carries it. ShowParametersOf loads an
 * object's slots into TextB and TextA; typing writes the value into qq, TUTOR1.Send_params passes
 * it on and ShowFit evaluates again. MakeInvisible ends the run, closes the engine and makes the
 * current group current again.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The modeling lab: the model is fitted once, then the parameters of the object clicked on
    /// the diagram can be given other values (TextB the first, TextA the second), and the fit at
    /// those values is shown at once (TUTOR1 moves the values between the diagram and the engine).
    /// </summary>
    internal class Formclass_Tutor : Form
    {
        public TextBox TextA;
        public TextBox TextB;
        public Label LabelFit;
        /// <summary>
        /// Index of the object shown in the panel; it is 0 until ShowParametersOf runs, and typing
        /// is ignored while it is outside 1 to NObjects.
        /// </summary>
        private int labObject;
        /// <summary>
        /// True while code fills the boxes, so those writes do not count as typed values.
        /// </summary>
        private bool settingText;

        public Formclass_Tutor()
        {
            Text = Rr.NoTranslate("Modeling Lab");
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            ShowInTaskbar = false;
            ClientSize = new Size(260, 110);
            var panel = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, Padding = new Padding(8) };
            TextB = new TextBox { Width = 120 };
            TextA = new TextBox { Width = 120 };
            LabelFit = new Label { AutoSize = true };
            panel.Controls.Add(new Label { Text = Rr.NoTranslate("Parameter 1"), AutoSize = true }, 0, 0);
            panel.Controls.Add(TextB, 1, 0);
            panel.Controls.Add(new Label { Text = Rr.NoTranslate("Parameter 2"), AutoSize = true }, 0, 1);
            panel.Controls.Add(TextA, 1, 1);
            panel.Controls.Add(LabelFit, 0, 2);
            panel.SetColumnSpan(LabelFit, 2);
            Controls.Add(panel);
            // The slot numbers 1 and 2 match the third index of Parameter_Indices.
            TextB.TextChanged += (s, e) => ValueTyped(TextB, 1);
            TextA.TextChanged += (s, e) => ValueTyped(TextA, 2);
            FormClosing += (s, e) =>
            {
                if (e.CloseReason == CloseReason.UserClosing)
                {
                    e.Cancel = true;
                    MakeInvisible();
                }
            };
        }

        public void MakeVisible()
        {
            // A lab already running is shown again without refitting; if StartLab fails, the Lab
            // command is unchecked and the window stays hidden.
            if (!ADRAW.running_lab && !StartLab())
            {
                Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.Lab);
                return;
            }
            MODULE1.Show_wf_over_mainform(this);
        }

        public void MakeInvisible()
        {
            Hide();
            // The engine is closed only when a lab was running, so hiding without one leaves
            // ADRAW.gAE alone.
            if (ADRAW.running_lab)
            {
                ADRAW.running_lab = false;
                MODULE2.CloseZenraraEngineIfOpen(ref ADRAW.gAE);
                Module1d.MakeCurrentGroup(ADRAW.gCurrentGroup);
            }
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.Lab);
        }

        /// <summary>
        /// Fits the model, keeps its parameter values (tutor_thetal) and which objects carry them
        /// (Parameter_Indices), and shows the values on the diagram.
        /// </summary>
        private bool StartLab()
        {
            string problem = MODULE2.OkToRunEngine(true, true, true);
            // Any non-empty problem text stops the lab before the engine is opened.
            if (problem.Length > 0)
            {
                Su.WinformsErrorMessageBox(problem);
                return false;
            }
            MODULE1.Stow_current_group();
            // The current group is remembered so it is made current again on both the failure path
            // and the success path.
            int current = ADRAW.gCurrentGroup;
            MODULE2.OpenZenraraEngine(ref ADRAW.gAE);
            SyleLia.ZenraraEngine ae = ADRAW.gAE;
            MODULE2.RunInitializeEx(ae, "skipscterm");
            ae.NewMethod("suppressoutput");
            MODULE2.ApplyAnalysisProperties(ae);
            MODULE2.SpecifyModel(ae);
            int status = ae.FitModel(1);
            // A nonzero status means the fit failed, and running_lab stays false.
            if (status != 0)
            {
                Su.WinformsErrorMessageBox(ae.ce.GetQErrorDescription());
                MODULE2.CloseZenraraEngineIfOpen(ref ADRAW.gAE);
                Module1d.MakeCurrentGroup(current);
                return false;
            }
            int n = ae.NumberOfParameters();
            ADRAW.glscal_ntheta = n;
            ADRAW.glscal_nconst = 0;
            // Parameters are indexed from 1, so n parameters need n + 1 elements and element 0 is
            // unused; 5 parameters give a length of 6.
            ADRAW.tutor_thetal = new double[n + 1];
            int ngroups = CPublicVariables.dbGraphics.ngroups;
            int maxObjects = 0;
            for (int g = 1; g <= ngroups; g++)
            {
                maxObjects = Math.Max(maxObjects, ADRAW.ag_objects[g].Count);
            }
            // Groups and objects count from 1 and the last index holds slots 1 and 2; the object
            // dimension takes the largest group so every group fits. Groups of 4 and 7 objects
            // give a 3 x 8 x 3 array.
            ADRAW.Parameter_Indices = new int[ngroups + 1, maxObjects + 1, 3];
            for (int k = 1; k <= n; k++)
            {
                ADRAW.tutor_thetal[k] = ae.ParameterValue(k);
                int group = 0, type = 0, left = 0, right = 0;
                ae.ParameterInfo(k, ref group, ref type, ref left, ref right);
                // A parameter whose group is outside 1 to ngroups keeps its value in tutor_thetal
                // but is tied to no object.
                if (group >= 1 && group <= ngroups)
                {
                    Assign(group, type, ae.VariableName(left, group), ae.VariableName(right, group), k);
                }
            }
            // running_lab is set before Lab_setvalues fills objects 1 to NObjects.
            ADRAW.running_lab = true;
            Module1d.MakeCurrentGroup(current);
            for (int i = 1; i <= ADRAW.NObjects; i++)
            {
                TUTOR1.Lab_setvalues(i);
            }
            ShowFit();
            return true;
        }

        /// <summary>
        /// Parameter k belongs to the path (type 3, left the dependent variable) or covariance
        /// (type 2) between the two variables, or (type 1) to a variable: its variance first, then
        /// its mean or intercept.
        /// </summary>
        private static void Assign(int group, int type, string left, string right, int k)
        {
            PDElementCollection objects = ADRAW.ag_objects[group];
            for (int i = 1; i <= objects.Count; i++)
            {
                PDElement pde = objects[i];
                // The first matching object takes the parameter. A path matches when its Obj2
                // carries the left name and its Obj1 the right name; a covariance matches in
                // either order.
                if (type == 3 && pde.IsPath() && NameIs(objects[pde.Obj2], left) && NameIs(objects[pde.Obj1], right)
                    || type == 2 && pde.IsCovariance() && (NameIs(objects[pde.Obj1], left) && NameIs(objects[pde.Obj2], right) || NameIs(objects[pde.Obj1], right) && NameIs(objects[pde.Obj2], left)))
                {
                    ADRAW.Parameter_Indices[group, i, 1] = k;
                    return;
                }
                if (type == 1 && pde.IsVariable() && NameIs(pde, left))
                {
                    bool exogenous = true;
                    // A variable with no path whose Obj2 equals i counts as exogenous.
                    foreach (PDElement arrow in objects)
                    {
                        if (arrow.IsPath() && arrow.Obj2 == i)
                        {
                            exogenous = false;
                        }
                    }
                    // An exogenous variable's first parameter goes to slot 1 and later ones to
                    // slot 2; any other variable uses slot 2 only. Exogenous X given parameters 4
                    // then 7 gets slot 1 = 4 and slot 2 = 7, while Y with a path into it given
                    // parameter 9 gets slot 2 = 9 and slot 1 stays 0.
                    int slot = exogenous && ADRAW.Parameter_Indices[group, i, 1] == 0 ? 1 : 2;
                    ADRAW.Parameter_Indices[group, i, slot] = k;
                    return;
                }
            }
        }

        private static bool NameIs(PDElement variable, string name)
        {
            // Both sides are compared after Label_to_zenrara, ignoring case.
            return string.Equals(Module1d.Label_to_zenrara(variable.NameOrCaption), name, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>The panel takes the clicked object's parameters.</summary>
        public void ShowParametersOf(int obj)
        {
            labObject = obj;
            ADRAW.labpanel_pindex1 = ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, obj, 1];
            ADRAW.labpanel_pindex2 = ADRAW.Parameter_Indices[ADRAW.gCurrentGroup, obj, 2];
            // Slot 1 is preferred; an object with only slot 2 set, such as a variable with a path
            // into it, uses slot 2.
            ADRAW.labpanel_pindex = ADRAW.labpanel_pindex1 > 0 ? ADRAW.labpanel_pindex1 : ADRAW.labpanel_pindex2;
            settingText = true;
            TextB.Text = ADRAW.labpanel_pindex1 > 0 ? ADRAW.qq[obj].Value1 : "";
            TextA.Text = ADRAW.labpanel_pindex2 > 0 ? ADRAW.qq[obj].Value2 : "";
            settingText = false;
            // A box without a parameter in its slot is left empty and disabled.
            TextB.Enabled = ADRAW.labpanel_pindex1 > 0;
            TextA.Enabled = ADRAW.labpanel_pindex2 > 0;
            TUTOR1.Textab_setfocus();
        }

        private void ValueTyped(TextBox box, int slot)
        {
            // Typing while the boxes are being filled, with no valid object, or when
            // Textab_change_value returns more than 4 changes nothing in qq.
            if (settingText || labObject < 1 || labObject > ADRAW.NObjects || MformCode.Textab_change_value(box) > 4)
            {
                return;
            }
            if (slot == 1)
            {
                ADRAW.qq[labObject].Value1 = box.Text;
            }
            else
            {
                ADRAW.qq[labObject].Value2 = box.Text;
            }
            // The fit is shown again only when Send_params returns true; otherwise the label keeps
            // its last value.
            if (TUTOR1.Send_params())
            {
                ShowFit();
            }
        }

        private void ShowFit()
        {
            int status = 0;
            double fit = 0;
            ADRAW.gAE.Evaluate0(ref status, ref fit);
            // A nonzero status clears the label; a fit of 12.3456 shows as 12.346 with the current
            // culture's decimal separator.
            LabelFit.Text = status == 0 ? Rr.NoTranslate("Chi-square = ") + fit.ToString("0.000", CultureInfo.CurrentCulture) : "";
        }
    }
}
