<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class  frmOptionsLicenceNommee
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionsLicenceNommee))
        Me.HeaderLine = New CalreVo.Controls.VSLine()
        Me.SelectAllCheckBox = New CalreVo.Controls.VSCheckBox()
        Me.SeparatorLine = New CalreVo.Controls.VSLine()
        Me.SiteTextBox = New CalreVo.Controls.VSTextBox()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'HeaderLine
        '
        Me.HeaderLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HeaderLine.ForeColor = System.Drawing.SystemColors.Highlight
        Me.HeaderLine.Location = New System.Drawing.Point(13, 13)
        Me.HeaderLine.Name = "VSLine1"
        Me.HeaderLine.Size = New System.Drawing.Size(556, 21)
        Me.HeaderLine.Style = CalreVo.Controls.VSLine.VSLine_STYLE.VSLine_BOLD
        Me.HeaderLine.TabIndex = 0
        Me.HeaderLine.TabStop = False
        Me.HeaderLine.Text = "VSLine1"
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.Check_FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SelectAllCheckBox.Check_Position = System.Drawing.ContentAlignment.BottomLeft
        Me.SelectAllCheckBox.ImageList = Nothing
        Me.SelectAllCheckBox.LabelAutoSize = False
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(13, 41)
        Me.SelectAllCheckBox.Name = "VSCheckBox1"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(556, 20)
        Me.SelectAllCheckBox.TabIndex = 1
        '
        'SeparatorLine
        '
        Me.SeparatorLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SeparatorLine.ForeColor = System.Drawing.SystemColors.Highlight
        Me.SeparatorLine.Location = New System.Drawing.Point(13, 67)
        Me.SeparatorLine.Name = "VSLine2"
        Me.SeparatorLine.Size = New System.Drawing.Size(556, 21)
        Me.SeparatorLine.Style = CalreVo.Controls.VSLine.VSLine_STYLE.VSLine_BOLD
        Me.SeparatorLine.TabIndex = 2
        Me.SeparatorLine.TabStop = False
        Me.SeparatorLine.Text = ""
        '
        'SiteTextBox
        '
        Me.SiteTextBox.Autoscaling = True
        Me.SiteTextBox.LabelFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SiteTextBox.Location = New System.Drawing.Point(16, 94)
        Me.SiteTextBox.Name = "VSTextBox1"
        Me.SiteTextBox.ShowTooltipOnText = True
        Me.SiteTextBox.Size = New System.Drawing.Size(300, 20)
        Me.SiteTextBox.TabIndex = 3
        Me.SiteTextBox.ToolTipLButton = ""
        Me.SiteTextBox.ToolTipRButton = ""
        Me.SiteTextBox.ToolTipRButton2 = ""
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(494, 129)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 5
        Me.CancelButton.Text = ""
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(413, 129)
        Me.OkButton.Name = "btnAccept"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = ""
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'frmOptionsLicenceNommee
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(581, 164)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.SiteTextBox)
        Me.Controls.Add(Me.SeparatorLine)
        Me.Controls.Add(Me.SelectAllCheckBox)
        Me.Controls.Add(Me.HeaderLine)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptionsLicenceNommee"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmOptionsLicenceNommee"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HeaderLine As CalreVo.Controls.VSLine
    Friend WithEvents SelectAllCheckBox As CalreVo.Controls.VSCheckBox
    Friend WithEvents SeparatorLine As CalreVo.Controls.VSLine
    Friend WithEvents SiteTextBox As CalreVo.Controls.VSTextBox
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
End Class
