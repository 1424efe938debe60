Partial Class VSUniteTextBox
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        f_Liberer_Ressources()
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txt_Texte = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txt_Texte
        '
        Me.txt_Texte.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_Texte.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Texte.Location = New System.Drawing.Point(96, 8)
        Me.txt_Texte.Name = "txt_Texte"
        Me.txt_Texte.Size = New System.Drawing.Size(200, 20)
        Me.txt_Texte.TabIndex = 0
        '
        'VSUniteTextBox
        '
        Me.Controls.Add(Me.txt_Texte)
        Me.Name = "VSUniteTextBox"
        Me.Size = New System.Drawing.Size(393, 40)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents txt_Texte As System.Windows.Forms.TextBox

End Class
