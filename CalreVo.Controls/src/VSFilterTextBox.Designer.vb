Partial Class VSFilterTextBox
    Inherits CalreVo.Controls.VSTextBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        '-- Clean up any resources being used.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
