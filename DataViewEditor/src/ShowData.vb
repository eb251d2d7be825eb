' Form that shows raw and transformed data in two read-only grids. Each grid sits in its own panel
' below a label. Layout, grid behaviour and localization are all set once on Load. IsClosed lets
' other code see that the form has begun closing. The F1 key and help requests use the
' "dataview-showdata-" help prefix.
Imports C1.Win.C1FlexGrid
Imports ClassLibrary1

Public Class ShowData
    ''' <summary>
    ''' Set to True in the Closing handler and never reset.
    ''' </summary>
    Private m_IsClosed As Boolean

    Private Const HelpPrefix As String = "dataview-showdata-"
    Public Sub New()

        Me.InitializeComponent()
        m_IsClosed = False
    End Sub

    Private Sub ShowData_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        m_IsClosed = True

    End Sub
    ReadOnly Property IsClosed() As Boolean
        Get
            Return m_IsClosed
        End Get
    End Property

    Private Sub ShowData_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        LabelRaw.Left = 5
        LabelRaw.Top = 0
        LabelRaw.Width = 1000
        LabelRaw.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        LabelTransformed.Left = 5
        LabelTransformed.Top = 0
        LabelTransformed.Width = 1000
        LabelTransformed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        gridRaw.Left = 0
        ' Each grid starts directly under its label and fills the panel, less the label height and
        ' a 5-pixel bottom margin.
        gridRaw.Top = LabelRaw.Height
        gridRaw.Width = panelRaw.DisplayRectangle.Width
        gridRaw.Height = panelRaw.DisplayRectangle.Height - LabelRaw.Height - 5

        gridTransformed.Left = 0
        gridTransformed.Top = LabelTransformed.Height
        gridTransformed.Width = panelTransformed.DisplayRectangle.Width
        gridTransformed.Height = panelTransformed.DisplayRectangle.Height - LabelTransformed.Height - 5

        ' Panels take the label colour so the area around the grids blends with the header.
        panelRaw.BackColor = LabelRaw.BackColor
        panelTransformed.BackColor = LabelTransformed.BackColor

        ' Editing, sorting and column dragging are turned off, so the grids only display data;
        ' cell-range selection still allows copying blocks.
        gridRaw.AllowEditing = False
        gridTransformed.AllowEditing = False
        gridRaw.AllowSorting = AllowSortingEnum.None
        gridTransformed.AllowSorting = AllowSortingEnum.None

        gridRaw.SelectionMode = SelectionModeEnum.CellRange
        gridTransformed.SelectionMode = SelectionModeEnum.CellRange
        gridRaw.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        gridTransformed.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        gridRaw.Styles.EmptyArea.BackColor = Me.BackColor
        gridTransformed.Styles.EmptyArea.BackColor = Me.BackColor

        ' The named right-aligned style is added only to the raw grid.
        gridRaw.Styles.Add("rightalign").TextAlign = TextAlignEnum.RightCenter

        Me.Text = Rr.Xr("12104_Data")
        Rr.LocalizeControls(Me)
        ClassLibrary1.HelpHelper.AddHelpRequestedHandlers(Me, AddressOf HandleHelpRequested)
    End Sub

    Private Sub ShowData_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ClassLibrary1.HelpHelper.KeyUpHelpGEHandler(Me, HelpPrefix, eventArgs)
    End Sub

    Private Sub HandleHelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        HelpHelper.HandleHelpRequestedGEHandler(HelpPrefix, sender, hlpevent)
    End Sub
End Class
