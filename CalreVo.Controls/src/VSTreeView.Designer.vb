Imports System.Collections.Generic

Partial Class VSTreeView

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        _SelectedNodesList = New System.Collections.Generic.List(Of System.Windows.Forms.TreeNode)
        _SelectedNodesColor = New Dictionary(Of String, Color)
        _EnableMultiSelection = False
    End Sub

End Class
