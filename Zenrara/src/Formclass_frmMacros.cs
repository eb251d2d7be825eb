/*
 * Lists the available plug-ins with the selected one's description and lets the user run, edit or
 * create one. The list is rebound to CPlugins.availablePlugins each time the window becomes
 * visible, building that collection first if it is null. Close, Esc and a user close all only hide
 * the form, so the same instance is refilled at its next showing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// The plug-ins dialog: the plug-ins found in the plug-ins folder (CPlugins.availablePlugins),
    /// the selected one's description, and Run, Edit, Create and Close.
    /// </summary>
    internal class Formclass_frmMacros : Form
    {
        public ListBox List1;
        public TextBox TextDescription;

        public Formclass_frmMacros()
        {
            Text = Rr.NoTranslate("Plugins");
            ClientSize = new Size(460, 320);
            StartPosition = FormStartPosition.CenterParent;
            List1 = new ListBox { Dock = DockStyle.Fill, IntegralHeight = false };
            TextDescription = new TextBox { Dock = DockStyle.Bottom, Height = 60, Multiline = true, ReadOnly = true };
            var run = new Button { Text = Rr.NoTranslate("Run"), AutoSize = true };
            var edit = new Button { Text = Rr.NoTranslate("Edit"), AutoSize = true };
            var create = new Button { Text = Rr.NoTranslate("Create"), AutoSize = true };
            // Close is also the CancelButton, so Esc clicks it and hides the form.
            var close = new Button { Text = Rr.NoTranslate("Close"), AutoSize = true, DialogResult = DialogResult.Cancel };
            var buttons = new FlowLayoutPanel { Dock = DockStyle.Right, FlowDirection = FlowDirection.TopDown, AutoSize = true };
            buttons.Controls.AddRange(new Control[] { run, edit, create, close });
            Controls.Add(List1);
            Controls.Add(TextDescription);
            Controls.Add(buttons);
            CancelButton = close;
            List1.SelectedIndexChanged += (s, e) => DisplayPluginDescription();
            // Double-click and Run share RunSelected, which does nothing when no plug-in is
            // selected.
            List1.DoubleClick += (s, e) => RunSelected();
            run.Click += (s, e) => RunSelected();
            edit.Click += (s, e) =>
            {
                // With nothing selected, Edit does nothing.
                if (List1.SelectedItem is CPlugins.AvailablePlugin plugin)
                {
                    CPlugins.EditPlugin(plugin);
                }
            };
            create.Click += (s, e) => ADRAW.cmf.BasicEditorCreateNewPluginFile();
            close.Click += (s, e) => Hide();
            VisibleChanged += (s, e) => { if (Visible) FillList(); };
            // The one window is shown again by the next Plugins command: closing only hides it.
            FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Hide(); } };
        }

        /// <summary>The list is bound to the plug-ins that CPlugins keeps up to date.</summary>
        private void FillList()
        {
            if (CPlugins.availablePlugins == null)
            {
                ModuleMacros.InitializeMacroCollection();
            }
            // The description is refreshed after binding so it matches whatever item is selected,
            // or is blank when none is.
            List1.DataSource = CPlugins.availablePlugins;
            DisplayPluginDescription();
        }

        public void DisplayPluginDescription()
        {
            // No selected plug-in or a null description gives an empty box.
            TextDescription.Text = List1.SelectedItem is CPlugins.AvailablePlugin plugin ? plugin.Description ?? "" : "";
        }

        private void RunSelected()
        {
            if (List1.SelectedItem is CPlugins.AvailablePlugin plugin)
            {
                // The dialog is hidden before the plug-in runs.
                Hide();
                CPlugins.RunPlugin(plugin);
            }
        }
    }
}
