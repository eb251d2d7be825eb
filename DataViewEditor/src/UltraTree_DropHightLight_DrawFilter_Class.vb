''' <summary>
''' The drop-highlight filter that Form1 attaches to UltraTree1.DrawFilter. The tree draws its own
''' nodes and the form has no drag and drop handlers, so the filter only holds the drop state and
''' the events the form handles: QueryStateAllowedForNode asks which drop positions a node takes,
''' Invalidate asks the tree to redraw.
''' </summary>
Public Class UltraTree_DropHightLight_DrawFilter_Class
    Public Event Invalidate(ByVal sender As Object, ByVal e As EventArgs)
    Public Event QueryStateAllowedForNode(ByVal sender As Object, ByVal e As QueryStateAllowedForNodeEventArgs)

    ''' <summary>Height in pixels of the zones at a node's top and bottom edges that mean above or below.</summary>
    Public Property EdgeSensitivity As Integer

    Public Class QueryStateAllowedForNodeEventArgs
        Inherits EventArgs
        Public Property Node As Infragistics.Win.UltraWinTree.UltraTreeNode
        Public Property StatesAllowed As DropLinePositionEnum = DropLinePositionEnum.All
    End Class
End Class
