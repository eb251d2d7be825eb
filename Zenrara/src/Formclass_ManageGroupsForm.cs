/*
 * A small WPF window for the current group: typing in Text1 renames the group at once, New adds a
 * group and Delete removes the current one. The settingText flag is true only while code writes
 * Text1, so those writes do not come back through TextChanged as renames. Closing the window in
 * any way only hides it, and MakeVisible refreshes the name before each showing.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using ClassLibrary1;

namespace Zenrara
{
    /// <summary>
    /// Manage Groups: the current group's name (typing renames it), a new group, deleting the
    /// current group. The group list of the main window selects the group.
    /// </summary>
    internal class Formclass_ManageGroupsForm : Window
    {
        public TextBox Text1;
        private bool settingText;

        public Formclass_ManageGroupsForm()
        {
            Title = Rr.NoTranslate("Manage Groups");
            Width = 320;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;
            ShowInTaskbar = false;
            var panel = new StackPanel { Margin = new Thickness(8) };
            panel.Children.Add(new Label { Content = Rr.NoTranslate("Group Name") });
            Text1 = new TextBox();
            panel.Children.Add(Text1);
            var buttons = new StackPanel { Orientation = Orientation.Horizontal, Margin = new Thickness(0, 8, 0, 0), HorizontalAlignment = HorizontalAlignment.Right };
            var btnNew = new Button { Content = Rr.NoTranslate("New"), MinWidth = 70, Margin = new Thickness(4, 0, 0, 0) };
            var btnDelete = new Button { Content = Rr.NoTranslate("Delete"), MinWidth = 70, Margin = new Thickness(4, 0, 0, 0) };
            var btnClose = new Button { Content = Rr.NoTranslate("Close"), MinWidth = 70, Margin = new Thickness(4, 0, 0, 0) };
            buttons.Children.Add(btnNew);
            buttons.Children.Add(btnDelete);
            buttons.Children.Add(btnClose);
            panel.Children.Add(buttons);
            Content = panel;
            // Each keystroke is a rename attempt; blank text is skipped by
            // ModelFitManageGroupsRename, so clearing the box keeps the old name.
            Text1.TextChanged += (s, e) => { if (!settingText) ModelFitManageGroupsRename(Text1.Text); };
            // ShowCurrentName runs last so the box reads MFGroupList.Text after the group list has
            // changed.
            btnNew.Click += (s, e) => Run(() => { Globe.AddAGroup(); MformCode.DisplaySelectedGroup(false); ShowCurrentName(); });
            btnDelete.Click += (s, e) => Run(() => { Globe.RemoveAGroup(ADRAW.gCurrentGroup); ShowCurrentName(); });
            btnClose.Click += (s, e) => MakeInvisible();
            // Every close is cancelled, so the window is never destroyed and the same instance is
            // shown again.
            Closing += (s, e) => { e.Cancel = true; MakeInvisible(); };
        }

        /// <summary>
        /// Exceptions from the New and Delete actions go to GEHandler instead of leaving the click
        /// handler.
        /// </summary>
        private static void Run(Action action)
        {
            try
            {
                action();
            }
            catch (Exception ex)
            {
                GEHandlerModule.GEHandler(ex);
            }
        }

        private void ShowCurrentName()
        {
            settingText = true;
            Text1.Text = ADRAW.cmf.MFGroupList.Text;
            settingText = false;
        }

        /// <summary>The current group gets the new name (an empty name is not taken).</summary>
        public void ModelFitManageGroupsRename(string newGroupName)
        {
            if (string.IsNullOrWhiteSpace(newGroupName))
            {
                return;
            }
            // gCurrentGroup counts from 1 and the list positions from 0, so group 1 is item 0.
            int index = ADRAW.gCurrentGroup - 1;
            if (ADRAW.cmf.MFGroupList.ItemString(index) == newGroupName)
            {
                // An unchanged name returns before the diagram is marked dirty or a rename is
                // logged.
                return;
            }
            ADRAW.cmf.MFGroupList.SetItem(index, newGroupName);
            // The list entry and the stored group name are changed together so they stay the same.
            CPublicVariables.dbGraphics.ag[ADRAW.gCurrentGroup].Name = newGroupName;
            // Text1 is written only when it differs, and under settingText, so the write does not
            // start another rename.
            if (Text1.Text != newGroupName)
            {
                settingText = true;
                Text1.Text = newGroupName;
                settingText = false;
            }
            Module1d.Make_dirty(3);
            MControls.NewLogEx(typeof(M.Analyze.ManageGroups), "Rename", "\"" + newGroupName + "\"", null);
        }

        public void MakeVisible()
        {
            ShowCurrentName();
            Owner = ADRAW.mf_wpf;
            Show();
            Activate();
        }

        public void MakeInvisible()
        {
            // Hiding also unchecks the ManageGroups command.
            Hide();
            Module1d.ButtonOutMenuUncheck(ADRAW.Cmd.ManageGroups);
        }
    }
}
