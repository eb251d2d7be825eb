using System.Diagnostics;
using System.ComponentModel;
using System.Windows.Forms;

namespace Zenrara.NSBayes
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public partial class frmOptions : System.Windows.Forms.Form
    {
        // Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode]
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
        private System.ComponentModel.IContainer components;
        public System.Windows.Forms.ToolTip ToolTip1;
        public System.Windows.Forms.Button cmdClose;
        internal System.Windows.Forms.ErrorProvider errorProvider;
        internal System.Windows.Forms.TabControl TabControl1;
        internal System.Windows.Forms.TabPage TabPage1;
        internal System.Windows.Forms.TabPage TabPage2;
        internal System.Windows.Forms.TabPage TabPage3;
        internal System.Windows.Forms.TextBox mvarShortName;
        public System.Windows.Forms.Button cmdUpdateProposal;
        public System.Windows.Forms.Label Label10;
        internal System.Windows.Forms.TextBox mvarMaxThreads;
        internal System.Windows.Forms.TextBox mvarTreeDepth;
        internal System.Windows.Forms.TextBox mvarKernelSeed;
        internal System.Windows.Forms.TextBox mvarProcessSeed;
        internal System.Windows.Forms.TextBox mvarTestSeed;
        public System.Windows.Forms.Button cmdTest;
        public System.Windows.Forms.Label Label8;
        public System.Windows.Forms.Label Label3;
        public System.Windows.Forms.Label Label1;
        public System.Windows.Forms.Label Label9;
        public System.Windows.Forms.Label Label11;
        public System.Windows.Forms.Label Label12;
        internal System.Windows.Forms.TextBox mvarSleepSeconds;
        internal System.Windows.Forms.TextBox mvarAfter1000;
        public System.Windows.Forms.CheckBox chkAutomaticDiscard;
        internal System.Windows.Forms.TabPage TabPage4;
        public System.Windows.Forms.CheckBox chkStability;
        public System.Windows.Forms.CheckBox chkAdmissibility;
        internal System.Windows.Forms.TabPage TabPage5;
        internal System.Windows.Forms.CheckBox chkManualSnapshotProposalDetails;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.TextBox txtWriteEvery;
        internal System.Windows.Forms.TextBox mvarClearAfter;
        public System.Windows.Forms.RadioButton optionSnapshotRule_Observations;
        public System.Windows.Forms.RadioButton optionSnapshotRule_Seconds;
        public System.Windows.Forms.RadioButton optionSnapshotRule_Manual;
        public System.Windows.Forms.RadioButton optionMetropolisAlgorithm_RandomWalk;
        public System.Windows.Forms.RadioButton optionMetropolisAlgorithm_Independence;
        public System.Windows.Forms.RadioButton optionMetropolisAlgorithm_Langevin;
        public System.Windows.Forms.RadioButton optionMetropolisAlgorithm_SuperLangevin;
        internal System.Windows.Forms.CheckBox chkSummarizeData;
        internal System.Windows.Forms.TextBox mvarTimeLimit;
        internal System.Windows.Forms.Label Label15;
        internal System.Windows.Forms.Label Label16;
        internal System.Windows.Forms.TextBox mvarGlobalAdaption;
        internal System.Windows.Forms.TabPage TabPage6;
        internal System.Windows.Forms.CheckBox mvarOverRelax;
        internal System.Windows.Forms.CheckBox mvarNormalized;
        internal System.Windows.Forms.CheckBox mvarEnhanced;
        internal System.Windows.Forms.CheckBox mvarCompoundParameterMode;
        internal System.Windows.Forms.CheckBox mvarAdvancedNormal;
        internal System.Windows.Forms.CheckBox mvarAdvancedPredictive;
        internal System.Windows.Forms.CheckBox mvarPairwiseNormal;
        internal System.Windows.Forms.CheckBox mvarExchange;
        internal System.Windows.Forms.TextBox mvarPairwiseStride;
        internal System.Windows.Forms.CheckBox mvarPairwise;
        internal System.Windows.Forms.Label Label17;
        internal System.Windows.Forms.TabPage TabPage7;
        internal System.Windows.Forms.CheckBox chkGoldRatio;
        internal System.Windows.Forms.Label Label18;
        internal System.Windows.Forms.TextBox txtBlockSchemeExplicit;
        internal System.Windows.Forms.RadioButton optionBlockScheme_Explicit;
        internal System.Windows.Forms.RadioButton optionBlockScheme_Automatic;
        internal System.Windows.Forms.RadioButton optionBlockScheme_None;
        internal System.Windows.Forms.Label Label19;
        internal System.Windows.Forms.Label Label20;
        internal System.Windows.Forms.TextBox txtGibbsBatches;
        internal System.Windows.Forms.TextBox txtBlockSize;
        internal System.Windows.Forms.TabPage TabPage8;
        public System.Windows.Forms.Label Label14;
        internal System.Windows.Forms.TextBox txtDispatchPath;
        internal System.Windows.Forms.Button cmdNewDispatch;
        // Default instance of class
        private static frmOptions m_vb6FormDefInstance;
        // Set while the default instance is being created
        private static bool m_InitializingDefInstance;
        private bool ckSummarizeData;
        private bool confWriteDrifterDispersions;
        private bool confBetaDispersion;
        private bool confWriteDrifterPropensity;
        private bool confNormalized;
        private bool confEnhanced;
        private bool confCompoundParameterMode;
        private bool confAdvancedNormal;
        private bool confAdvancedPredictive;
        private ClassLibrary1.CTextBoxInteger tbiSnapshotEvery;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiSnapshotEveryObservation")]
        private ClassLibrary1.CTextBoxInteger _tbiSnapshotEveryObservation;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbdSnapshotEverySecond")]
        private ClassLibrary1.CTextBoxDecimal _tbdSnapshotEverySecond;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiBurnIn")]
        private ClassLibrary1.CTextBoxInteger _tbiBurnIn;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiDifficulty")]
        private ClassLibrary1.CTextBoxInteger _tbiDifficulty;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiNBatches")]
        private ClassLibrary1.CTextBoxInteger _tbiNBatches;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiNewMaxRetain")]
        private ClassLibrary1.CTextBoxInteger _tbiNewMaxRetain;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiThinningRatio")]
        private ClassLibrary1.CTextBoxInteger _tbiThinningRatio;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiMetropolisSteps")]
        private ClassLibrary1.CTextBoxInteger _tbiMetropolisSteps;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiHamiltonianSteps")]
        private ClassLibrary1.CTextBoxInteger _tbiHamiltonianSteps;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiGibbsSteps")]
        private ClassLibrary1.CTextBoxInteger _tbiGibbsSteps;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbiSampleSplit")]
        private ClassLibrary1.CTextBoxInteger _tbiSampleSplit;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbdProposalScale")]
        private ClassLibrary1.CTextBoxDecimal _tbdProposalScale;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbdProposalScale2")]
        private ClassLibrary1.CTextBoxDecimal _tbdProposalScale2;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbdHamiltonianEpsilon")]
        private ClassLibrary1.CTextBoxDecimal _tbdHamiltonianEpsilon;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbdConverge1")]
        private ClassLibrary1.CTextBoxDecimal _tbdConverge1;
        [System.Runtime.CompilerServices.AccessedThroughProperty("tbdConfidenceLevel")]
        private ClassLibrary1.CTextBoxDecimal _tbdConfidenceLevel;
        private const string CNAME_OPTION = "ba-op-";
        private bool FSTANDARDIZATION_ResetManual = false;
        public frmOptions()
        {

            if (m_vb6FormDefInstance is null)
            {
                if (m_InitializingDefInstance)
                    m_vb6FormDefInstance = this;
                else
                {
                    try
                    {
                        // For the start-up form, the first instance created is the default instance.

                        var NameOfEntryPoint = System.Reflection.Assembly.GetExecutingAssembly().EntryPoint;
                        var OwningDeclaration = NameOfEntryPoint.DeclaringType;
                        var ThisForm = this.GetType();
                        if (OwningDeclaration == ThisForm)
                            m_vb6FormDefInstance = this;
                    }
                    catch
                    {
                    }
                }
            }

            // This call is required by the Windows Form Designer.
            InitializeComponent();
        }
    }
}
