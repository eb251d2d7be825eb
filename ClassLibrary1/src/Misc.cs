using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace ClassLibrary1
{
    #region Partial Public Class CMFormLoadedInfo
    [EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class CMFormLoadedInfo
    {
        /// <summary>
        /// A static field, so a single value is shared across the whole process.
        /// </summary>
        public static bool FormIsLoaded = false;
    }
    #endregion Partial Public Class CMFormLoadedInfo

    #region Friend Class Formclass_frmCopyrights
    internal class Formclass_frmCopyrights : System.Windows.Forms.Form, Rr.IZenraraForm
    {

        #region Component Designer generated code
        public Formclass_frmCopyrights()
        {
            InitializeComponent();
        }
        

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

        //Windows Form Designer generated code
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();

            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Formclass_frmCopyrights));
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.cmdClose = new System.Windows.Forms.Button();
            this.Text1 = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            //
            //cmdClose
            //
            this.cmdClose.BackColor = System.Drawing.SystemColors.Control;
            this.cmdClose.Cursor = System.Windows.Forms.Cursors.Default;
            this.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdClose.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdClose.Location = new System.Drawing.Point(96, 152);
            this.cmdClose.Name = "cmdClose";
            this.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.cmdClose.Size = new System.Drawing.Size(113, 33);
            this.cmdClose.TabIndex = 1;
            this.cmdClose.Tag = "/0/3142/";
            this.cmdClose.Text = "&Close";
            //
            //Text1
            //
            this.Text1.AcceptsReturn = true;
            this.Text1.AutoSize = false;
            this.Text1.BackColor = System.Drawing.SystemColors.Control;
            this.Text1.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.Text1.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Text1.ForeColor = System.Drawing.SystemColors.WindowText;
            this.Text1.Location = new System.Drawing.Point(20, 16);
            this.Text1.MaxLength = 0;
            this.Text1.Multiline = true;
            this.Text1.Name = "Text1";
            this.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Text1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.Text1.Size = new System.Drawing.Size(265, 121);
            this.Text1.TabIndex = 0;
            this.Text1.Tag = "/0/3181/";
            this.Text1.Text = "Text1";
            //
            //frmCopyrights
            //
            this.AcceptButton = this.cmdClose;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.SystemColors.Control;
            this.CancelButton = this.cmdClose;
            this.ClientSize = new System.Drawing.Size(304, 194);
            this.Controls.Add(this.cmdClose);
            this.Controls.Add(this.Text1);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.Font = new System.Drawing.Font("Arial", 8.0f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.HelpButton = true;
            this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
            this.KeyPreview = true;
            this.Location = new System.Drawing.Point(3, 22);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "formclass_frmCopyrights";
            this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Tag = "/3180";
            this.Text = "Copyrights";
            this.ResumeLayout(false);
            cmdClose.Click += new EventHandler(cmdClose_Click);
            Load += new EventHandler(frmCopyrights_Load);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.Form_KeyUp);
        }
        
        #endregion
        

        public System.Windows.Forms.ToolTip ToolTip1;
        public System.Windows.Forms.Button cmdClose;
        public System.Windows.Forms.TextBox Text1;
        #region Upgrade Support
        private System.ComponentModel.IContainer components;
        #endregion

        #region   Subs
        private void cmdClose_Click(System.Object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                Close();
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        private void frmCopyrights_Load(System.Object eventSender, System.EventArgs eventArgs)
        {
            try
            {
                string Txt = "";
                string s = null;
                // Holds two newlines, so each notice is followed by a blank line.
                string CRLF = Environment.NewLine + Environment.NewLine;
                s = Rr.Translate("340_Portions copyright %1 %2"); //  Do not change this literal
                Txt += Su.Macro2(s, "1999", "xxxxxxxxxxx.");
                Txt += CRLF;
                Txt += Su.Macro2(s, "1999", "xxxxxxxxxxx");
                Txt += CRLF;
                Txt += Su.Macro2(s, "1999", "xxxxxxxxxxx");
                Text1.Text = Txt;

                // Read-only with an empty selection, so the text is shown without being
                // highlighted.
                Text1.ReadOnly = true;
                Text1.SelectionStart = 0;
                Text1.SelectionLength = 0;
                HCenterControl(Text1);
                HCenterControl(cmdClose);
                Rr.LocalizeControls(this);
                HelpHelper.AddHelpRequestedHandlers(this, HandleHelpRequested);
            }
            catch (Exception e)
            {
                GEHandlerModule.GEHandler(e);
            }
        }

        #endregion Subs

        #region  Functions

        /// <summary>
        /// Uses integer division and needs a parent. For example, a 113-wide button in a 304-wide
        /// client area gets Left = (304-113)/2 = 95.
        /// </summary>
        public void HCenterControl(System.Windows.Forms.Control C)
        {
            C.Left = (C.Parent.ClientRectangle.Width - C.Width) / 2;
        }

    #region Implementation of Rr.IZenraraForm

    public ToolTip GetTooltipProvider()
    {
        return ToolTip1;
    }

    #endregion Implementation of Rr.IZenraraForm
    #endregion Functions

    #region help

    /// <summary>
    /// The same prefix is passed to both the F1 key handler and the help-requested handler, so both
    /// open the same help topic.
    /// </summary>
    private const string HelpPrefix = "c1-copyrights-";

    private void Form_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
    {
        HelpHelper.KeyUpHelpGEHandler(this, Formclass_frmCopyrights.HelpPrefix, e);
    }

    private void HandleHelpRequested(object sender, System.Windows.Forms.HelpEventArgs hlpevent)
    {
        HelpHelper.HandleHelpRequestedGEHandler(Formclass_frmCopyrights.HelpPrefix, sender, hlpevent);
    }
    #endregion
    }

    #endregion Friend Class Formclass_frmCopyrights

    #region Public Class CProbability
    public class CProbability
    {
        /// <summary>
        /// 
        /// /// In GammaDensity: ia >= 1
        /// </summary>
        public static double GammaDensity(double x, int ia)
        {
            Trace.Assert(ia >= 1, "In GammaDensity: ia >= 1");
            // Works in logs, exp((ia-1)·ln x − x − LogGamma(ia)), so large powers and gamma values
            // never overflow before they are combined.
            return Math.Exp((ia - 1) * Math.Log(x) - x - MathLib.LogGamma(ia));
        }

        /// <summary>
        /// Gamma variate Algorithms
        /// From Knuth (1981), vol. 2, pp. 129-130.
        /// Algorithm B:
        /// Acceptance/Rejection method for X^a*e^(-X), when a>1.
        /// Generate V1 and V2, uniform (0,1), then set V2=V2^(1/(a-1)).
        /// If V1 <= V2 then accept random variable V2.
        /// Algorithm P:
        /// Acceptance/Rejection method for X^(a-1)*e^(-X), when 0<a<1 (q=2.718281828)
        /// Generate V1 and V2, uniform (0,1). 
        /// Set up 1' = q*V1.
        /// If V1' < 1 then set V2=V1'^(1/a) else set V2=1-ln((q-V1')/a). 
        /// If V2>= 1' then reject V2 and start again.
        /// Acceptance/Rejection method for X^(a-1)*e^(-X), when a=1.
        /// Simply generate random number.
        /// Transform to an exponential variate by X <- -ln(X)
        /// If X< 1e-7 at any point, will consider it as 0.0.
        /// 
        /// Return a Gamma(alpha,beta) variate
        /// alpha -- parameter 1, alpha > 0
        /// beta  -- parameter 2, beta > 0
        /// </summary>
        public static double GammaDeviate(double alpha, double beta, ZenvoNix.CZenraraRanGen aRand)
        {
            // Uniforms within 1e-7 of 0 (and of 1 in the alpha > 1 branch) are redrawn so that
            // log(V1/(1-V1)) and -log(X) stay finite.
            const double SmallNum = 0.0000001;
            double lbeta = 1.0 + Math.Log(4.5);		//1+log(4.5)
            double llbeta = Math.Log(4.0);      //log 4.0

            Trace.Assert(alpha > 0 && beta > 0, "GammaVariate: alpha and beta must be > 0.0");

            double X;
            if (alpha > 1.0)
            {

                //Start of Algorithm B
                double norm = Math.Sqrt(2.0 * alpha - 1.0);
                double alphamln4 = alpha - llbeta;
                double lalphapnorm = alpha + norm;
                double S, Y;
                while (true)
                {
                    double V1;
                    while (true)
                    {
                        V1 = aRand.NextUniform();
                        if (!(V1 <= SmallNum || 1.0 - SmallNum <= V1))
                        {
                            break;
                        }
                    }
                    double V2 = 1.0 - aRand.NextUniform();

                    S = Math.Log(V1 / (1.0 - V1)) / norm;
                    Y = alpha * Math.Exp(S);
                    double Z = V1 * V1 * V2;
                    double W = alphamln4 + lalphapnorm * S - Y;
                    // The first test is a cheap linear bound that accepts most candidates; only
                    // when it fails is the exact comparison against ln Z evaluated.
                    if (W + lbeta - 4.5 * Z >= 0.0 || W >= Math.Log(Z))
                    {
                        break;
                    }
                }
                X = Y;
            }

            else if (alpha == 1.0)
            {					//X^(a-1)*e^(-X)
                //Inverse Gamma
                while (true)
                {
                    X = aRand.NextUniform();
                    if (X > SmallNum)
                    {
                        break;
                    }
                }
                // Gives an exponential variate; since draws at or below 1e-7 are rejected, X stays
                // below ln(1e7) ≈ 16.12.
                X = -Math.Log(X);
            }
            else
            {
                double V;
                //Start of Algorithm P, quite inefficient for a < 1
                const double q = 2.718281828459045;	//Euler's E
                for (; ; )
                {
                    V = aRand.NextUniform();
                    // q1 = 1 + alpha/e; for example, alpha = 0.5 gives q1 ≈ 1.184.
                    double q1 = (q + alpha) / q;
                    double q1V = q1 * V;
                    if (q1V <= 1.0)
                    {
                        // Here X lies in [0,1], and the candidate is accepted with probability
                        // e^-X.
                        X = Math.Pow(q1V, 1.0 / alpha);
                    }
                    else
                    {
                        // Here q1 − q1V < alpha/e, so X > 1, and the candidate is accepted with
                        // probability X^(alpha−1).
                        X = -Math.Log((q1 - q1V) / alpha);
                    }
                    double V2 = aRand.NextUniform();
                    if (q1V <= 1.0 && V2 <= Math.Exp(-X)) break;
                    if (q1V > 1.0 && V2 <= Math.Pow(X, alpha - 1.0)) break;
                }
            } // if a>=1


            // Every branch draws with scale 1, so multiplying by beta applies the scale parameter.
            return X * beta;
        }

        //*******************************************************************************

        /// <summary>
        /// The Dirichlet Density Function
        /// The Dirichlet distribution is a K variate distribution on the
        /// K-simplex.  The simplex is the region X(k) in K-space, where
        /// X(l)+X(2)+...+X(K)=1 and X(k)>=0 for k=1,...,K.  The distribution
        /// is conveniently parameterized by the K shape parameters A(K).
        /// 0         [Sum(k=1,K) X(k)^(A(k)-1)]*Gamma Sum(k=1,K) A(k)]
        /// </summary>
        public static double DirichletDensity(int k, double[] x, double[] a)
        {
            // s1 sums (a−1)·ln x, s2 sums LogGamma(a), and s3 sums a; the result is exp(s1 − s2 +
            // LogGamma(s3)). Both arrays need at least k entries.
            double s1, s2, s3, ret;
            s1 = s2 = s3 = 0.0;
            for (int i = 0; i < k; ++i)
            {
                s1 += (a[i] - 1.0) * Math.Log(x[i]);
                s2 += MathLib.LogGamma(a[i]);
                s3 += a[i];
            }
            double lngamma = MathLib.LogGamma(s3);
            ret = s2 - lngamma;
            return Math.Exp(s1 - ret);
        }

        /// <summary>
        /// Fills the caller's x with k independent Gamma(a[i], 1) draws divided by their sum, so
        /// the entries sum to 1. For example, draws 1 and 3 become 0.25 and 0.75.
        /// </summary>
        public static void DirichletDeviate(int k, double[] a, double[] x, ZenvoNix.CZenraraRanGen aRand)
        {
            double sum = 0.0;

            for (int i = 0; i < k; ++i)
            {
                x[i] = GammaDeviate(a[i], 1.0, aRand);
                sum += x[i];
            }

            for (int i = 0; i < k; ++i)
            {
                x[i] /= sum;
            }
        }
    }
    #endregion // Class CProbability
}
