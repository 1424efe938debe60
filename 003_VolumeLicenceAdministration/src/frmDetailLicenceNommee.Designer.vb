<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDetailLicenceNommee
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDetailLicenceNommee))
        Me.NomTextBox = New CalreVo.Controls.VSTextBox()
        Me.PrenomTextBox = New CalreVo.Controls.VSTextBox()
        Me.WindowsNameTextBox = New CalreVo.Controls.VSTextBox()
        Me.MachineNameTextBox = New CalreVo.Controls.VSTextBox()
        Me.SiteTextBox = New CalreVo.Controls.VSTextBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'NomTextBox
        '
        Me.NomTextBox.Autoscaling = True
        Me.NomTextBox.BoxLeft = 120
        Me.NomTextBox.BoxWidth = 260
        Me.NomTextBox.LabelText = "Nom"
        Me.NomTextBox.Location = New System.Drawing.Point(12, 13)
        Me.NomTextBox.Name = "txtNom"
        Me.NomTextBox.Size = New System.Drawing.Size(385, 20)
        Me.NomTextBox.TabIndex = 0
        Me.NomTextBox.ToolTipLButton = ""
        Me.NomTextBox.ToolTipRButton = ""
        Me.NomTextBox.ToolTipRButton2 = ""
        '
        'PrenomTextBox
        '
        Me.PrenomTextBox.Autoscaling = True
        Me.PrenomTextBox.BoxLeft = 120
        Me.PrenomTextBox.BoxWidth = 260
        Me.PrenomTextBox.LabelText = "Prénom"
        Me.PrenomTextBox.Location = New System.Drawing.Point(12, 39)
        Me.PrenomTextBox.Name = "txtPrenom"
        Me.PrenomTextBox.Size = New System.Drawing.Size(385, 20)
        Me.PrenomTextBox.TabIndex = 1
        Me.PrenomTextBox.ToolTipLButton = ""
        Me.PrenomTextBox.ToolTipRButton = ""
        Me.PrenomTextBox.ToolTipRButton2 = ""
        '
        'WindowsNameTextBox
        '
        Me.WindowsNameTextBox.Autoscaling = True
        Me.WindowsNameTextBox.BoxLeft = 120
        Me.WindowsNameTextBox.BoxWidth = 260
        Me.WindowsNameTextBox.LabelText = "Login Windows"
        Me.WindowsNameTextBox.Location = New System.Drawing.Point(12, 65)
        Me.WindowsNameTextBox.Name = "txtWindowsName"
        Me.WindowsNameTextBox.Size = New System.Drawing.Size(385, 20)
        Me.WindowsNameTextBox.TabIndex = 2
        Me.WindowsNameTextBox.ToolTipLButton = ""
        Me.WindowsNameTextBox.ToolTipRButton = ""
        Me.WindowsNameTextBox.ToolTipRButton2 = ""
        '
        'MachineNameTextBox
        '
        Me.MachineNameTextBox.Autoscaling = True
        Me.MachineNameTextBox.BoxLeft = 120
        Me.MachineNameTextBox.BoxWidth = 260
        Me.MachineNameTextBox.LabelText = "Machine"
        Me.MachineNameTextBox.Location = New System.Drawing.Point(12, 91)
        Me.MachineNameTextBox.Name = "txtMachineName"
        Me.MachineNameTextBox.Size = New System.Drawing.Size(385, 20)
        Me.MachineNameTextBox.TabIndex = 3
        Me.MachineNameTextBox.ToolTipLButton = ""
        Me.MachineNameTextBox.ToolTipRButton = ""
        Me.MachineNameTextBox.ToolTipRButton2 = ""
        '
        'SiteTextBox
        '
        Me.SiteTextBox.Autoscaling = True
        Me.SiteTextBox.BoxLeft = 120
        Me.SiteTextBox.BoxWidth = 260
        Me.SiteTextBox.LabelText = "Site"
        Me.SiteTextBox.Location = New System.Drawing.Point(12, 117)
        Me.SiteTextBox.Name = "txtSite"
        Me.SiteTextBox.Size = New System.Drawing.Size(385, 20)
        Me.SiteTextBox.TabIndex = 4
        Me.SiteTextBox.ToolTipLButton = ""
        Me.SiteTextBox.ToolTipRButton = ""
        Me.SiteTextBox.ToolTipRButton2 = ""
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(241, 150)
        Me.OkButton.Name = "btnOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 5
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.Location = New System.Drawing.Point(322, 150)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 6
        Me.CancelButton.Text = "Annuler"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmDetailLicenceNommee
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 185)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SiteTextBox)
        Me.Controls.Add(Me.MachineNameTextBox)
        Me.Controls.Add(Me.WindowsNameTextBox)
        Me.Controls.Add(Me.PrenomTextBox)
        Me.Controls.Add(Me.NomTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDetailLicenceNommee"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Licence nommée"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NomTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents PrenomTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents WindowsNameTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents MachineNameTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents SiteTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
