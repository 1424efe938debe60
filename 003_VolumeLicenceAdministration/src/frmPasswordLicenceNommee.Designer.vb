<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPasswordLicenceNommee
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPasswordLicenceNommee))
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ConfirmTextBox = New CalreVo.Controls.VSTextBox()
        Me.PasswordTextBox = New CalreVo.Controls.VSTextBox()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(241, 68)
        Me.OkButton.Name = "Button2"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "Button2"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(322, 68)
        Me.CancelButton.Name = "Button3"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Button3"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'ConfirmTextBox
        '
        Me.ConfirmTextBox.Autoscaling = True
        Me.ConfirmTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConfirmTextBox.Location = New System.Drawing.Point(12, 38)
        Me.ConfirmTextBox.Name = "htmlPassword2"
        Me.ConfirmTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ConfirmTextBox.ShowTooltipOnText = True
        Me.ConfirmTextBox.Size = New System.Drawing.Size(385, 20)
        Me.ConfirmTextBox.TabIndex = 1
        Me.ConfirmTextBox.ToolTipLButton = ""
        Me.ConfirmTextBox.ToolTipRButton = ""
        Me.ConfirmTextBox.ToolTipRButton2 = ""
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Autoscaling = True
        Me.PasswordTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PasswordTextBox.Location = New System.Drawing.Point(12, 12)
        Me.PasswordTextBox.Name = "htmlPassword"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.ShowTooltipOnText = True
        Me.PasswordTextBox.Size = New System.Drawing.Size(385, 20)
        Me.PasswordTextBox.TabIndex = 0
        Me.PasswordTextBox.ToolTipLButton = ""
        Me.PasswordTextBox.ToolTipRButton = ""
        Me.PasswordTextBox.ToolTipRButton2 = ""
        '
        'frmPasswordLicenceNommee
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 103)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ConfirmTextBox)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPasswordLicenceNommee"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmPasswordLicenceNommee"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PasswordTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents ConfirmTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
