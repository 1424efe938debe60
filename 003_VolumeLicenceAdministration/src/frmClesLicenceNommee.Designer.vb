<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClesLicenceNommee
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmClesLicenceNommee))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.CopyButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.ServerLabel = New System.Windows.Forms.Label()
        Me.ModeLabel = New System.Windows.Forms.Label()
        Me.ProductNameLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.CrcLabel = New System.Windows.Forms.Label()
        Me.ClientLabel = New System.Windows.Forms.Label()
        Me.ActivationDescriptionLabel = New System.Windows.Forms.Label()
        Me.ActivationStatusLabel = New System.Windows.Forms.Label()
        Me.SerialLabel = New System.Windows.Forms.Label()
        Me.TemporaryStatusLabel = New System.Windows.Forms.Label()
        Me.TemporaryDescriptionLabel = New System.Windows.Forms.Label()
        Me.LegendLabel = New System.Windows.Forms.Label()
        Me.ActivationButton = New System.Windows.Forms.Button()
        Me.TemporaryActivationButton = New System.Windows.Forms.Button()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.ActivationGroup = New System.Windows.Forms.GroupBox()
        Me.PosteKeyPart6 = New System.Windows.Forms.Label()
        Me.PosteKeyPart5 = New System.Windows.Forms.Label()
        Me.PosteKeyPart3 = New System.Windows.Forms.Label()
        Me.PosteKeyPart1 = New System.Windows.Forms.Label()
        Me.PosteKeyPart4 = New System.Windows.Forms.Label()
        Me.PosteKeyPart2 = New System.Windows.Forms.Label()
        Me.SiteLabel = New System.Windows.Forms.Label()
        Me.SitePartLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ActivationGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CancelButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CancelButton.Location = New System.Drawing.Point(398, 341)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(112, 24)
        Me.CancelButton.TabIndex = 25
        Me.CancelButton.Text = ""
        '
        'CopyButton
        '
        Me.CopyButton.Image = CType(resources.GetObject("CopyButton.Image"), System.Drawing.Image)
        Me.CopyButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CopyButton.Location = New System.Drawing.Point(484, 114)
        Me.CopyButton.Name = "CopyButton"
        Me.CopyButton.Size = New System.Drawing.Size(26, 26)
        Me.CopyButton.TabIndex = 26
        '
        'TitleLabel
        '
        Me.TitleLabel.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.TitleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.TitleLabel.Font = New System.Drawing.Font("", 9.75!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.TitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TitleLabel.Location = New System.Drawing.Point(7, 9)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(505, 17)
        Me.TitleLabel.TabIndex = 73
        Me.TitleLabel.Text = ""
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CaptionLabel
        '
        Me.CaptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CaptionLabel.Location = New System.Drawing.Point(14, 122)
        Me.CaptionLabel.Name = "CaptionLabel"
        Me.CaptionLabel.Size = New System.Drawing.Size(118, 18)
        Me.CaptionLabel.TabIndex = 74
        Me.CaptionLabel.Text = ""
        '
        'StatusLabel
        '
        Me.StatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.StatusLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.StatusLabel.Location = New System.Drawing.Point(104, 242)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(406, 83)
        Me.StatusLabel.TabIndex = 82
        Me.StatusLabel.Text = ""
        '
        'NoteLabel
        '
        Me.NoteLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.NoteLabel.Location = New System.Drawing.Point(12, 243)
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Size = New System.Drawing.Size(88, 82)
        Me.NoteLabel.TabIndex = 81
        Me.NoteLabel.Text = ""
        '
        'ServerLabel
        '
        Me.ServerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ServerLabel.Location = New System.Drawing.Point(4, 27)
        Me.ServerLabel.Name = "ServerLabel"
        Me.ServerLabel.Size = New System.Drawing.Size(224, 18)
        Me.ServerLabel.TabIndex = 6
        Me.ServerLabel.Text = ""
        Me.ServerLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ModeLabel
        '
        Me.ModeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ModeLabel.Location = New System.Drawing.Point(14, 38)
        Me.ModeLabel.Name = "ModeLabel"
        Me.ModeLabel.Size = New System.Drawing.Size(118, 18)
        Me.ModeLabel.TabIndex = 83
        Me.ModeLabel.Text = ""
        '
        'ProductNameLabel
        '
        Me.ProductNameLabel.BackColor = System.Drawing.SystemColors.Control
        Me.ProductNameLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ProductNameLabel.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProductNameLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ProductNameLabel.Location = New System.Drawing.Point(113, 34)
        Me.ProductNameLabel.Name = "ProductNameLabel"
        Me.ProductNameLabel.Size = New System.Drawing.Size(141, 22)
        Me.ProductNameLabel.TabIndex = 84
        Me.ProductNameLabel.Text = ""
        Me.ProductNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VersionLabel
        '
        Me.VersionLabel.BackColor = System.Drawing.SystemColors.Control
        Me.VersionLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.VersionLabel.Font = New System.Drawing.Font("", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.VersionLabel.Location = New System.Drawing.Point(372, 33)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(129, 22)
        Me.VersionLabel.TabIndex = 86
        Me.VersionLabel.Text = ""
        Me.VersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HeaderLabel
        '
        Me.HeaderLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.HeaderLabel.Location = New System.Drawing.Point(283, 38)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Size = New System.Drawing.Size(83, 18)
        Me.HeaderLabel.TabIndex = 85
        Me.HeaderLabel.Text = ""
        '
        'CrcLabel
        '
        Me.CrcLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CrcLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CrcLabel.Font = New System.Drawing.Font("", 9.75!)
        Me.CrcLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CrcLabel.Location = New System.Drawing.Point(113, 62)
        Me.CrcLabel.Name = "CrcLabel"
        Me.CrcLabel.Size = New System.Drawing.Size(43, 22)
        Me.CrcLabel.TabIndex = 88
        Me.CrcLabel.Text = ""
        Me.CrcLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ClientLabel
        '
        Me.ClientLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ClientLabel.Location = New System.Drawing.Point(14, 66)
        Me.ClientLabel.Name = "ClientLabel"
        Me.ClientLabel.Size = New System.Drawing.Size(118, 18)
        Me.ClientLabel.TabIndex = 87
        Me.ClientLabel.Text = ""
        '
        'ActivationDescriptionLabel
        '
        Me.ActivationDescriptionLabel.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ActivationDescriptionLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ActivationDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ActivationDescriptionLabel.Location = New System.Drawing.Point(92, 26)
        Me.ActivationDescriptionLabel.Name = "ActivationDescriptionLabel"
        Me.ActivationDescriptionLabel.Size = New System.Drawing.Size(239, 22)
        Me.ActivationDescriptionLabel.TabIndex = 89
        Me.ActivationDescriptionLabel.Text = ""
        Me.ActivationDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ActivationStatusLabel
        '
        Me.ActivationStatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ActivationStatusLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ActivationStatusLabel.Location = New System.Drawing.Point(337, 26)
        Me.ActivationStatusLabel.Name = "ActivationStatusLabel"
        Me.ActivationStatusLabel.Size = New System.Drawing.Size(129, 22)
        Me.ActivationStatusLabel.TabIndex = 90
        Me.ActivationStatusLabel.Text = ""
        Me.ActivationStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SerialLabel
        '
        Me.SerialLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SerialLabel.Location = New System.Drawing.Point(339, 8)
        Me.SerialLabel.Name = "SerialLabel"
        Me.SerialLabel.Size = New System.Drawing.Size(127, 18)
        Me.SerialLabel.TabIndex = 91
        Me.SerialLabel.Text = ""
        Me.SerialLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TemporaryStatusLabel
        '
        Me.TemporaryStatusLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TemporaryStatusLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TemporaryStatusLabel.Location = New System.Drawing.Point(337, 56)
        Me.TemporaryStatusLabel.Name = "TemporaryStatusLabel"
        Me.TemporaryStatusLabel.Size = New System.Drawing.Size(129, 22)
        Me.TemporaryStatusLabel.TabIndex = 94
        Me.TemporaryStatusLabel.Text = ""
        Me.TemporaryStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TemporaryDescriptionLabel
        '
        Me.TemporaryDescriptionLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TemporaryDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TemporaryDescriptionLabel.Location = New System.Drawing.Point(92, 56)
        Me.TemporaryDescriptionLabel.Name = "TemporaryDescriptionLabel"
        Me.TemporaryDescriptionLabel.Size = New System.Drawing.Size(239, 22)
        Me.TemporaryDescriptionLabel.TabIndex = 93
        Me.TemporaryDescriptionLabel.Text = ""
        Me.TemporaryDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LegendLabel
        '
        Me.LegendLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LegendLabel.Location = New System.Drawing.Point(4, 56)
        Me.LegendLabel.Name = "LegendLabel"
        Me.LegendLabel.Size = New System.Drawing.Size(224, 18)
        Me.LegendLabel.TabIndex = 92
        Me.LegendLabel.Text = ""
        Me.LegendLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ActivationButton
        '
        Me.ActivationButton.Image = CType(resources.GetObject("ActivationButton.Image"), System.Drawing.Image)
        Me.ActivationButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ActivationButton.Location = New System.Drawing.Point(472, 22)
        Me.ActivationButton.Name = "ActivationButton"
        Me.ActivationButton.Size = New System.Drawing.Size(26, 26)
        Me.ActivationButton.TabIndex = 95
        '
        'TemporaryActivationButton
        '
        Me.TemporaryActivationButton.Image = CType(resources.GetObject("TemporaryActivationButton.Image"), System.Drawing.Image)
        Me.TemporaryActivationButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TemporaryActivationButton.Location = New System.Drawing.Point(472, 54)
        Me.TemporaryActivationButton.Name = "TemporaryActivationButton"
        Me.TemporaryActivationButton.Size = New System.Drawing.Size(26, 26)
        Me.TemporaryActivationButton.TabIndex = 96
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EditButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.EditButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.EditButton.Location = New System.Drawing.Point(10, 341)
        Me.EditButton.Name = "EditButton"
        Me.EditButton.Size = New System.Drawing.Size(112, 24)
        Me.EditButton.TabIndex = 97
        Me.EditButton.Text = ""
        '
        'NameLabel
        '
        Me.NameLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.NameLabel.Location = New System.Drawing.Point(133, 8)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Size = New System.Drawing.Size(160, 18)
        Me.NameLabel.TabIndex = 98
        Me.NameLabel.Text = ""
        Me.NameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ActivationGroup
        '
        Me.ActivationGroup.Controls.Add(Me.TemporaryDescriptionLabel)
        Me.ActivationGroup.Controls.Add(Me.ActivationDescriptionLabel)
        Me.ActivationGroup.Controls.Add(Me.NameLabel)
        Me.ActivationGroup.Controls.Add(Me.ServerLabel)
        Me.ActivationGroup.Controls.Add(Me.ActivationStatusLabel)
        Me.ActivationGroup.Controls.Add(Me.TemporaryActivationButton)
        Me.ActivationGroup.Controls.Add(Me.SerialLabel)
        Me.ActivationGroup.Controls.Add(Me.ActivationButton)
        Me.ActivationGroup.Controls.Add(Me.LegendLabel)
        Me.ActivationGroup.Controls.Add(Me.TemporaryStatusLabel)
        Me.ActivationGroup.Location = New System.Drawing.Point(10, 146)
        Me.ActivationGroup.Name = "ActivationGroup"
        Me.ActivationGroup.Size = New System.Drawing.Size(504, 85)
        Me.ActivationGroup.TabIndex = 99
        Me.ActivationGroup.TabStop = False
        '
        'PosteKeyPart6
        '
        Me.PosteKeyPart6.BackColor = System.Drawing.SystemColors.Control
        Me.PosteKeyPart6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PosteKeyPart6.Font = New System.Drawing.Font("", 9.75!)
        Me.PosteKeyPart6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PosteKeyPart6.Location = New System.Drawing.Point(333, 116)
        Me.PosteKeyPart6.Name = "PosteKeyPart6"
        Me.PosteKeyPart6.Size = New System.Drawing.Size(43, 22)
        Me.PosteKeyPart6.TabIndex = 142
        Me.PosteKeyPart6.Text = ""
        Me.PosteKeyPart6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PosteKeyPart5
        '
        Me.PosteKeyPart5.BackColor = System.Drawing.SystemColors.Control
        Me.PosteKeyPart5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PosteKeyPart5.Font = New System.Drawing.Font("", 9.75!)
        Me.PosteKeyPart5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PosteKeyPart5.Location = New System.Drawing.Point(284, 116)
        Me.PosteKeyPart5.Name = "PosteKeyPart5"
        Me.PosteKeyPart5.Size = New System.Drawing.Size(43, 22)
        Me.PosteKeyPart5.TabIndex = 141
        Me.PosteKeyPart5.Text = ""
        Me.PosteKeyPart5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PosteKeyPart3
        '
        Me.PosteKeyPart3.BackColor = System.Drawing.SystemColors.Control
        Me.PosteKeyPart3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PosteKeyPart3.Font = New System.Drawing.Font("", 9.75!)
        Me.PosteKeyPart3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PosteKeyPart3.Location = New System.Drawing.Point(186, 117)
        Me.PosteKeyPart3.Name = "PosteKeyPart3"
        Me.PosteKeyPart3.Size = New System.Drawing.Size(43, 22)
        Me.PosteKeyPart3.TabIndex = 139
        Me.PosteKeyPart3.Text = ""
        Me.PosteKeyPart3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PosteKeyPart1
        '
        Me.PosteKeyPart1.BackColor = System.Drawing.SystemColors.Control
        Me.PosteKeyPart1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PosteKeyPart1.Font = New System.Drawing.Font("", 9.75!)
        Me.PosteKeyPart1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PosteKeyPart1.Location = New System.Drawing.Point(113, 117)
        Me.PosteKeyPart1.Name = "PosteKeyPart1"
        Me.PosteKeyPart1.Size = New System.Drawing.Size(19, 22)
        Me.PosteKeyPart1.TabIndex = 137
        Me.PosteKeyPart1.Text = ""
        Me.PosteKeyPart1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PosteKeyPart4
        '
        Me.PosteKeyPart4.BackColor = System.Drawing.SystemColors.Control
        Me.PosteKeyPart4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PosteKeyPart4.Font = New System.Drawing.Font("", 9.75!)
        Me.PosteKeyPart4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PosteKeyPart4.Location = New System.Drawing.Point(235, 116)
        Me.PosteKeyPart4.Name = "PosteKeyPart4"
        Me.PosteKeyPart4.Size = New System.Drawing.Size(43, 22)
        Me.PosteKeyPart4.TabIndex = 140
        Me.PosteKeyPart4.Text = ""
        Me.PosteKeyPart4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PosteKeyPart2
        '
        Me.PosteKeyPart2.BackColor = System.Drawing.SystemColors.Control
        Me.PosteKeyPart2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PosteKeyPart2.Font = New System.Drawing.Font("", 9.75!)
        Me.PosteKeyPart2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PosteKeyPart2.Location = New System.Drawing.Point(138, 117)
        Me.PosteKeyPart2.Name = "PosteKeyPart2"
        Me.PosteKeyPart2.Size = New System.Drawing.Size(43, 22)
        Me.PosteKeyPart2.TabIndex = 138
        Me.PosteKeyPart2.Text = ""
        Me.PosteKeyPart2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SiteLabel
        '
        Me.SiteLabel.BackColor = System.Drawing.SystemColors.Control
        Me.SiteLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SiteLabel.Font = New System.Drawing.Font("", 9.75!)
        Me.SiteLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SiteLabel.Location = New System.Drawing.Point(113, 89)
        Me.SiteLabel.Name = "SiteLabel"
        Me.SiteLabel.Size = New System.Drawing.Size(27, 22)
        Me.SiteLabel.TabIndex = 157
        Me.SiteLabel.Text = ""
        Me.SiteLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SitePartLabel
        '
        Me.SitePartLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SitePartLabel.Location = New System.Drawing.Point(14, 93)
        Me.SitePartLabel.Name = "SitePartLabel"
        Me.SitePartLabel.Size = New System.Drawing.Size(104, 18)
        Me.SitePartLabel.TabIndex = 156
        Me.SitePartLabel.Text = ""
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DescriptionLabel.Location = New System.Drawing.Point(162, 88)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(314, 22)
        Me.DescriptionLabel.TabIndex = 158
        Me.DescriptionLabel.Text = ""
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmClesLicenceNommee
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(522, 375)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.SiteLabel)
        Me.Controls.Add(Me.SitePartLabel)
        Me.Controls.Add(Me.PosteKeyPart6)
        Me.Controls.Add(Me.PosteKeyPart5)
        Me.Controls.Add(Me.PosteKeyPart3)
        Me.Controls.Add(Me.PosteKeyPart1)
        Me.Controls.Add(Me.PosteKeyPart4)
        Me.Controls.Add(Me.PosteKeyPart2)
        Me.Controls.Add(Me.ActivationGroup)
        Me.Controls.Add(Me.EditButton)
        Me.Controls.Add(Me.CrcLabel)
        Me.Controls.Add(Me.ClientLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Controls.Add(Me.ProductNameLabel)
        Me.Controls.Add(Me.ModeLabel)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.CopyButton)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.CaptionLabel)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmClesLicenceNommee"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ""
        Me.ActivationGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents CopyButton As System.Windows.Forms.Button
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents ModeLabel As System.Windows.Forms.Label
    Friend WithEvents ProductNameLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents CrcLabel As System.Windows.Forms.Label
    Friend WithEvents ClientLabel As System.Windows.Forms.Label
    Friend WithEvents ActivationDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ActivationStatusLabel As System.Windows.Forms.Label
    Friend WithEvents SerialLabel As System.Windows.Forms.Label
    Friend WithEvents TemporaryStatusLabel As System.Windows.Forms.Label
    Friend WithEvents TemporaryDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents LegendLabel As System.Windows.Forms.Label
    Friend WithEvents ActivationButton As System.Windows.Forms.Button
    Friend WithEvents TemporaryActivationButton As System.Windows.Forms.Button
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents ActivationGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PosteKeyPart6 As System.Windows.Forms.Label
    Friend WithEvents PosteKeyPart5 As System.Windows.Forms.Label
    Friend WithEvents PosteKeyPart3 As System.Windows.Forms.Label
    Friend WithEvents PosteKeyPart1 As System.Windows.Forms.Label
    Friend WithEvents PosteKeyPart4 As System.Windows.Forms.Label
    Friend WithEvents PosteKeyPart2 As System.Windows.Forms.Label
    Friend WithEvents SiteLabel As System.Windows.Forms.Label
    Friend WithEvents SitePartLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label

End Class
