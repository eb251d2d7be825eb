/*
 * A timer started in the constructor polls every 250 ms. Each tick asks ControlUnderMouse for the
 * deepest visible control under the cursor and rewrites the label with that control's details.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ClassLibrary1
{
    /// <summary>
    /// Developer window (shown when CConfig.ShowResourceIDs is set): the name, Tag, resource id and help id of the
    /// control under the mouse.
    /// </summary>
    public class Formclass_frmHelpMonitor : Form
    {
        private readonly Label Label1 = new Label();
        private readonly Timer Timer1 = new Timer();

        public Formclass_frmHelpMonitor()
        {
            Text = "Help Monitor";
            FormBorderStyle = FormBorderStyle.SizableToolWindow;
            ClientSize = new Size(320, 90);
            ShowInTaskbar = false;
            TopMost = true;
            Label1.Dock = DockStyle.Fill;
            Controls.Add(Label1);
            Timer1.Interval = 250;
            Timer1.Tick += Timer1_Tick;
            Timer1.Start();
        }

        private void Timer1_Tick(object sender, EventArgs e)
        {
            Control c = ControlUnderMouse();
            // When no control is found, or the cursor is over this window's own label, the
            // previous text stays.
            if (c == null || c == Label1) return;
            Label1.Text = "Name: " + c.Name + "\r\nTag: " + Convert.ToString(c.Tag) +
                "\r\nResource ID: " + Rr.MakeResourceID(c) +
                "\r\nHelp ID: " + CContextHelper.GetWhatsThisContextID(c);
        }

        private static Control ControlUnderMouse()
        {
            // Takes the first visible open form, in OpenForms order, whose bounds hold the cursor.
            // That form is not necessarily the topmost one.
            foreach (Form f in Application.OpenForms)
            {
                if (!f.Visible || !f.Bounds.Contains(Control.MousePosition)) continue;
                Control c = f;
                Control child;
                while ((child = c.GetChildAtPoint(c.PointToClient(Control.MousePosition), GetChildAtPointSkip.Invisible)) != null) c = child;
                return c;
            }
            return null;
        }

        protected override void Dispose(bool disposing)
        {
            // The timer belongs to no container, so it is disposed here, which also stops its
            // ticks.
            if (disposing) Timer1.Dispose();
            base.Dispose(disposing);
        }
    }
}
