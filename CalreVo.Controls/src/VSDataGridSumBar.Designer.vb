Partial Public Class VSDataGridSumBar
    Inherits System.Windows.Forms.UserControl

#Region "Code generer par le concepteur de composants"

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    ' Elle peut êtes modifiée à l'aide du concepteur Windows Form. 
    ' Ne la modifiez pas à l'aide de l'éditeur de code.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Name = "VSDataGridSumBar"
        Me.Size = New System.Drawing.Size(312, 32)
    End Sub

#End Region

End Class
