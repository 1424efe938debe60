Imports System.ComponentModel
Partial Class VSDataGridViewFilterBar
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As IContainer

    Friend WithEvents btn_Raz As System.Windows.Forms.Button

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(VSDataGridFilterBar))
        Me.btn_Raz = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btn_Raz
        '
        Me.btn_Raz.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btn_Raz.BackColor = System.Drawing.Color.Gold
        Me.btn_Raz.Image = CType(resources.GetObject("btn_Raz.Image"), System.Drawing.Image)
        Me.btn_Raz.Location = New System.Drawing.Point(280, 2)
        Me.btn_Raz.Name = "btn_Raz"
        Me.btn_Raz.Size = New System.Drawing.Size(19, 19)
        Me.btn_Raz.TabIndex = 0
        '
        'VSDataGridViewFilterBar
        '
        Me.Controls.Add(Me.btn_Raz)
        Me.Name = "VSDataGridViewFilterBar"
        Me.Size = New System.Drawing.Size(312, 32)
        Me.ResumeLayout(False)

    End Sub
End Class
