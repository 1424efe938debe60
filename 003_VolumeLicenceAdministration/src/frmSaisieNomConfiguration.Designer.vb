<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSaisieNomConfiguration
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSaisieNomConfiguration))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.MemoTextBox = New CalreVo.Controls.VSTextBox()
        Me.NameTextBox = New CalreVo.Controls.VSTextBox()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(356, 194)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(437, 194)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'MemoTextBox
        '
        Me.MemoTextBox.Autoscaling = True
        Me.MemoTextBox.BackColor = System.Drawing.Color.Transparent
        Me.MemoTextBox.BoxLeft = 150
        Me.MemoTextBox.BoxWidth = 350
        Me.MemoTextBox.LabelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MemoTextBox.LabelText = "VSTextBox1"
        Me.MemoTextBox.Location = New System.Drawing.Point(12, 57)
        Me.MemoTextBox.MinValue = -2147483648
        Me.MemoTextBox.Multiline = True
        Me.MemoTextBox.Name = "MemoTextBox"
        Me.MemoTextBox.ShowTooltipOnText = True
        Me.MemoTextBox.Size = New System.Drawing.Size(509, 119)
        Me.MemoTextBox.TabIndex = 7
        Me.MemoTextBox.ToolTipLButton = ""
        Me.MemoTextBox.ToolTipRButton = ""
        Me.MemoTextBox.ToolTipRButton2 = ""
        '
        'NameTextBox
        '
        Me.NameTextBox.Autoscaling = True
        Me.NameTextBox.BoxLeft = 150
        Me.NameTextBox.BoxWidth = 350
        Me.NameTextBox.LabelFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameTextBox.Location = New System.Drawing.Point(13, 13)
        Me.NameTextBox.Name = "NameTextBox"
        Me.NameTextBox.ShowTooltipOnText = True
        Me.NameTextBox.Size = New System.Drawing.Size(509, 20)
        Me.NameTextBox.TabIndex = 0
        Me.NameTextBox.ToolTipLButton = ""
        Me.NameTextBox.ToolTipRButton = ""
        Me.NameTextBox.ToolTipRButton2 = ""
        '
        'frmSaisieNomConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(524, 229)
        Me.Controls.Add(Me.MemoTextBox)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSaisieNomConfiguration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "REPLACE_ME_"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents NameTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents MemoTextBox As CalreVo.Controls.VSTextBox
End Class
