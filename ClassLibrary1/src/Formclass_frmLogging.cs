using System;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;
using System.ComponentModel;

namespace ClassLibrary1
{
    /// <summary>
    /// Log window that holds the latest remarks. It opens only when the debug marker file exists.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    public class Formclass_frmLogging : Form
    {
        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool Disposing)
        {
            if (Disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(Disposing);
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;
        public ToolTip ToolTip1;
        public ListBox List1;
        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Formclass_frmLogging));
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.List1 = new System.Windows.Forms.ListBox();
            SuspendLayout();
            // 
            // List1
            // 
            this.List1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
            this.List1.Cursor = System.Windows.Forms.Cursors.Default;
            this.List1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.List1.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.List1.ForeColor = System.Drawing.SystemColors.WindowText;
            this.List1.ItemHeight = 14;
            this.List1.Location = new System.Drawing.Point(0, 0);
            this.List1.Name = "List1";
            this.List1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.List1.Size = new System.Drawing.Size(507, 621);
            this.List1.TabIndex = 0;
            this.List1.Tag = "/0/0/";
            // 
            // Formclass_frmLogging
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(507, 621);
            this.ControlBox = false;
            this.Controls.Add(this.List1);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Font = new System.Drawing.Font("Arial", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(4, 23);
            this.Name = "formclass_frmLogging";
            this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Text = "x";
            ResumeLayout(false);
            this.Load += new System.EventHandler(this.Formclass_frmLogging_Load);
        }

        bool Logging_BeenHere;
        bool Logging_PreviousResult;

        public Formclass_frmLogging()
        {
            InitializeComponent();
        }

        public void ShowRemark(string S)
        {
            // or WriteLog...
            // you would sprinkle logging code through your own code where you suspect a problem

            if (Logging())
            {
                // Keeps the 40 newest lines: once there are 40, the oldest is dropped before a new
                // one is added.
                if (List1.Items.Count >= 40)
                {
                    List1.Items.RemoveAt(0);
                }
                List1.Items.Add(S);
                // Refresh repaints at once, so remarks appear even while the caller keeps the UI
                // thread busy.
                List1.Refresh();
            }
        }

        /// <summary>
        /// Turns the list red and raises the window even when logging is off.
        /// </summary>
        public void RED()
        {
            // this opens a small window that collect Logging.

            List1.BackColor = Color.Red;
            Su.Really_bring_to_top(this, true);
        }

        public bool Logging()
        {

            // before every use of Logging, you must declare a
            // hidden Logging form:
            //
            // Friend WithEvents Formclass_frmLogging frmLogging;
            //
            // this will do nothing unless a file named 3.14159
            // exists. You could extend this to include other files
            // that contained a code.

            if (!Logging_BeenHere)
            {
                // The file is checked once per form and the result reused, so creating the file
                // later has no effect on an existing form.
                Logging_PreviousResult = Su.File_exists(@"C:\ZZDebuggingZenrara\3.14159");
            }
            Logging_BeenHere = true;
            if (Logging_PreviousResult && !Visible)
            {
                // The title is the name of the assembly that called this method.
                Text = Assembly.GetCallingAssembly().GetName().Name;
                try
                {
                    try
                    {
                        Show();
                    }
                    catch(Exception xx)
                    {
                        GEHandlerModule.GEHandler(xx);
                    }
                    try
                    {
                        TopMost = true;
                    }
                    catch(Exception xx)
                    {
                        GEHandlerModule.GEHandler(xx);
                    }
                }
                catch (Exception)
                {
                }
            }
            return Logging_PreviousResult;
        }
        private void Formclass_frmLogging_Load(object sender, EventArgs e)
        {
            // Keeps the window above other windows from its first display.
            TopMost = true;
        }
    }
}
