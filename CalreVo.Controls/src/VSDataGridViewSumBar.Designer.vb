Partial Class VSDataGridViewSumBar
  Inherits UserControl

  Private components As System.ComponentModel.IContainer

  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso (Not Me.components Is Nothing) Then
      Me.components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  <DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    ' Initialisation des propriétés du contrôle
    Me.Name = "VSDataGridSumBar"
    Me.Size = New Size(312, 32)
  End Sub

End Class
