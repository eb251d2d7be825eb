Namespace CyveTia
Partial Class FrmScript
    Inherits System.Windows.Forms.Form


    Friend WithEvents MenuItemFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemEditCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemHelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_Edit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_DoNotUse As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_SelectEstimand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_DisplayFullPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusLabelEstimandToEstimate As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuItemNewUserDefinedEstimandCS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemNewUserDefinedEstimandVB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ComboParameterNames As System.Windows.Forms.ComboBox
    Friend WithEvents ComboVariableNames As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MenuItemNewSimpleUserDefinedEstimand As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabPageLogging As System.Windows.Forms.TabPage
    Friend WithEvents TextBoxLogging As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripButtonRunAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonRunSelection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonCheckSyntax As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripComboBoxLanguage As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents RunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemRunAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemRunSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemCheckSyntax As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents MenuItemNewBayesEstimandCS As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemNewBayesEstimandVB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuItemUseThisPlugin As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
