Partial Class VSComboBox
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()

            End If
        End If
        f_Liberer_Ressources()
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ComboBox1 As VSImageComboBox
    Private components As System.ComponentModel.IContainer

#Region " Composants créés par le concepteur "


    'REMARQUE : la procédure suivante est requise par le concepteur Windows Form
    'Elle peut être modifiée à l'aide du concepteur Windows Form. 
    'Ne la modifiez pas à l'aide de l'éditeur de code.


    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ComboBox1 = New VSImageComboBox()
        Me.SuspendLayout()
        '
        'ComboBox1
        '
        Me.ComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.ImageList = Nothing
        Me.ComboBox1.Item0ForeColor = System.Drawing.Color.Blue
        Me.ComboBox1.Item0Text = ""
        Me.ComboBox1.Location = New System.Drawing.Point(145, 3)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 1
        '
        'VSDataComboBox
        '
        Me.Controls.Add(Me.ComboBox1)
        Me.Name = "VSDataComboBox"
        Me.Size = New System.Drawing.Size(300, 32)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
