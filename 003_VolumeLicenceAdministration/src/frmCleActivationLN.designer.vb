Partial Class frmCleActivationLN
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur de formulaires Windows
    'Elle peut être modifiée à l'aide du Concepteur de formulaires Windows.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCleActivationLN))
        Me.InstructionLabel = New System.Windows.Forms.Label
        Me.KeyPart1Box = New System.Windows.Forms.TextBox
        Me.KeyPart2Box = New System.Windows.Forms.TextBox
        Me.KeyPart3Box = New System.Windows.Forms.TextBox
        Me.KeyPart4Box = New System.Windows.Forms.TextBox
        Me.KeyPart5Box = New System.Windows.Forms.TextBox
        Me.KeyPart6Box = New System.Windows.Forms.TextBox
        Me.KeyPart7Box = New System.Windows.Forms.TextBox
        Me.KeyPart8Box = New System.Windows.Forms.TextBox
        Me.KeyPart9Box = New System.Windows.Forms.TextBox
        Me.ActivateButton = New System.Windows.Forms.Button
        Me.KeyPart10Box = New System.Windows.Forms.TextBox
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.NextButton = New System.Windows.Forms.Button
        Me.KeyPart1TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart2TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart3TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart1Label = New System.Windows.Forms.Label
        Me.KeyPart4TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart2Label = New System.Windows.Forms.Label
        Me.KeyPart5TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart6TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart7TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart3Label = New System.Windows.Forms.Label
        Me.KeyPart8TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart4Label = New System.Windows.Forms.Label
        Me.KeyPart9TextBox = New System.Windows.Forms.TextBox
        Me.PrimaryButton = New System.Windows.Forms.Button
        Me.KeyPart10TextBox = New System.Windows.Forms.TextBox
        Me.KeyPart5Label = New System.Windows.Forms.Label
        Me.SecondaryButton = New System.Windows.Forms.Button
        Me.KeyPart6Label = New System.Windows.Forms.Label
        Me.KeyTextBox = New System.Windows.Forms.TextBox
        Me.PartThreeLabel = New System.Windows.Forms.Label
        Me.PartOneLabel = New System.Windows.Forms.Label
        Me.PartFourLabel = New System.Windows.Forms.Label
        Me.PartTwoLabel = New System.Windows.Forms.Label
        Me.ApplicationLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.PartSixLabel = New System.Windows.Forms.Label
        Me.DescriptionBox = New System.Windows.Forms.TextBox
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.StatusLabel2 = New System.Windows.Forms.Label
        Me.HintLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'InstructionLabel
        '
        Me.InstructionLabel.AutoSize = True
        Me.InstructionLabel.Location = New System.Drawing.Point(297, 144)
        Me.InstructionLabel.Name = "txt_debut_mlic_Servi_cons"
        Me.InstructionLabel.Size = New System.Drawing.Size(29, 13)
        Me.InstructionLabel.TabIndex = 22
        Me.InstructionLabel.Text = "-"
        '
        'KeyPart1Box
        '
        Me.KeyPart1Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart1Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart1Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart1Box.Location = New System.Drawing.Point(283, 163)
        Me.KeyPart1Box.MaxLength = 4
        Me.KeyPart1Box.Name = "txtCle5"
        Me.KeyPart1Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart1Box.TabIndex = 30
        '
        'KeyPart2Box
        '
        Me.KeyPart2Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart2Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart2Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart2Box.Location = New System.Drawing.Point(430, 163)
        Me.KeyPart2Box.MaxLength = 4
        Me.KeyPart2Box.Name = "txtCle13"
        Me.KeyPart2Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart2Box.TabIndex = 33
        '
        'KeyPart3Box
        '
        Me.KeyPart3Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart3Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart3Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart3Box.Location = New System.Drawing.Point(381, 163)
        Me.KeyPart3Box.MaxLength = 4
        Me.KeyPart3Box.Name = "txt_test_niveau"
        Me.KeyPart3Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart3Box.TabIndex = 32
        '
        'KeyPart4Box
        '
        Me.KeyPart4Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart4Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart4Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart4Box.Location = New System.Drawing.Point(15, 163)
        Me.KeyPart4Box.MaxLength = 1
        Me.KeyPart4Box.Name = "txt_prod_cle_c"
        Me.KeyPart4Box.Size = New System.Drawing.Size(16, 22)
        Me.KeyPart4Box.TabIndex = 23
        '
        'KeyPart5Box
        '
        Me.KeyPart5Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart5Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart5Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart5Box.Location = New System.Drawing.Point(332, 163)
        Me.KeyPart5Box.MaxLength = 4
        Me.KeyPart5Box.Name = "txtCle12"
        Me.KeyPart5Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart5Box.TabIndex = 31
        '
        'KeyPart6Box
        '
        Me.KeyPart6Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart6Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart6Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart6Box.Location = New System.Drawing.Point(234, 163)
        Me.KeyPart6Box.MaxLength = 4
        Me.KeyPart6Box.Name = "txtCle4"
        Me.KeyPart6Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart6Box.TabIndex = 29
        '
        'KeyPart7Box
        '
        Me.KeyPart7Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart7Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart7Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart7Box.Location = New System.Drawing.Point(185, 163)
        Me.KeyPart7Box.MaxLength = 4
        Me.KeyPart7Box.Name = "txtCle3"
        Me.KeyPart7Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart7Box.TabIndex = 28
        '
        'KeyPart8Box
        '
        Me.KeyPart8Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart8Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart8Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart8Box.Location = New System.Drawing.Point(136, 163)
        Me.KeyPart8Box.MaxLength = 4
        Me.KeyPart8Box.Name = "txtCle2"
        Me.KeyPart8Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart8Box.TabIndex = 27
        '
        'KeyPart9Box
        '
        Me.KeyPart9Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart9Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart9Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart9Box.Location = New System.Drawing.Point(87, 163)
        Me.KeyPart9Box.MaxLength = 4
        Me.KeyPart9Box.Name = "txtCle1"
        Me.KeyPart9Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart9Box.TabIndex = 26
        '
        'ActivateButton
        '
        Me.ActivateButton.Image = CType(resources.GetObject("cmd_edit_clea.Image"), System.Drawing.Image)
        Me.ActivateButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ActivateButton.Location = New System.Drawing.Point(479, 160)
        Me.ActivateButton.Name = "cmd_edit_clea"
        Me.ActivateButton.Size = New System.Drawing.Size(26, 26)
        Me.ActivateButton.TabIndex = 34
        '
        'KeyPart10Box
        '
        Me.KeyPart10Box.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart10Box.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart10Box.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart10Box.Location = New System.Drawing.Point(37, 163)
        Me.KeyPart10Box.MaxLength = 4
        Me.KeyPart10Box.Name = "txtCle6"
        Me.KeyPart10Box.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart10Box.TabIndex = 24
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(297, 92)
        Me.StatusLabel.Name = "txt_debut_cle2"
        Me.StatusLabel.Size = New System.Drawing.Size(29, 13)
        Me.StatusLabel.TabIndex = 10
        Me.StatusLabel.Text = "Fin"
        '
        'NextButton
        '
        Me.NextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NextButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.NextButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.NextButton.Location = New System.Drawing.Point(10, 434)
        Me.NextButton.Name = "cmdOK2"
        Me.NextButton.Size = New System.Drawing.Size(112, 24)
        Me.NextButton.TabIndex = 41
        Me.NextButton.Text = "Paste"
        '
        'KeyPart1TextBox
        '
        Me.KeyPart1TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart1TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart1TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart1TextBox.Location = New System.Drawing.Point(283, 112)
        Me.KeyPart1TextBox.MaxLength = 4
        Me.KeyPart1TextBox.Name = "txtCle34"
        Me.KeyPart1TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart1TextBox.TabIndex = 17
        '
        'KeyPart2TextBox
        '
        Me.KeyPart2TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart2TextBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPart2TextBox.Location = New System.Drawing.Point(136, 237)
        Me.KeyPart2TextBox.Name = "txt_test_noident"
        Me.KeyPart2TextBox.Size = New System.Drawing.Size(369, 20)
        Me.KeyPart2TextBox.TabIndex = 38
        '
        'KeyPart3TextBox
        '
        Me.KeyPart3TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart3TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart3TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart3TextBox.Location = New System.Drawing.Point(430, 112)
        Me.KeyPart3TextBox.MaxLength = 4
        Me.KeyPart3TextBox.Name = "txtCle8"
        Me.KeyPart3TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart3TextBox.TabIndex = 20
        '
        'KeyPart1Label
        '
        Me.KeyPart1Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.KeyPart1Label.Location = New System.Drawing.Point(11, 236)
        Me.KeyPart1Label.Name = "txt_serveur_l"
        Me.KeyPart1Label.Size = New System.Drawing.Size(224, 18)
        Me.KeyPart1Label.TabIndex = 37
        Me.KeyPart1Label.Text = "Serveur"
        Me.KeyPart1Label.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'KeyPart4TextBox
        '
        Me.KeyPart4TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart4TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart4TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart4TextBox.Location = New System.Drawing.Point(381, 112)
        Me.KeyPart4TextBox.MaxLength = 4
        Me.KeyPart4TextBox.Name = "txtCle9"
        Me.KeyPart4TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart4TextBox.TabIndex = 19
        '
        'KeyPart2Label
        '
        Me.KeyPart2Label.AutoSize = True
        Me.KeyPart2Label.Location = New System.Drawing.Point(14, 92)
        Me.KeyPart2Label.Name = "txt_debut_cle1"
        Me.KeyPart2Label.Size = New System.Drawing.Size(37, 13)
        Me.KeyPart2Label.TabIndex = 9
        Me.KeyPart2Label.Text = "txt_debut_cle1"
        '
        'KeyPart5TextBox
        '
        Me.KeyPart5TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart5TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart5TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart5TextBox.Location = New System.Drawing.Point(15, 112)
        Me.KeyPart5TextBox.MaxLength = 1
        Me.KeyPart5TextBox.Name = "txt_test_produit"
        Me.KeyPart5TextBox.Size = New System.Drawing.Size(16, 22)
        Me.KeyPart5TextBox.TabIndex = 11
        '
        'KeyPart6TextBox
        '
        Me.KeyPart6TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart6TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart6TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart6TextBox.Location = New System.Drawing.Point(332, 112)
        Me.KeyPart6TextBox.MaxLength = 4
        Me.KeyPart6TextBox.Name = "txtCle10"
        Me.KeyPart6TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart6TextBox.TabIndex = 18
        '
        'KeyPart7TextBox
        '
        Me.KeyPart7TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart7TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart7TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart7TextBox.Location = New System.Drawing.Point(234, 112)
        Me.KeyPart7TextBox.MaxLength = 4
        Me.KeyPart7TextBox.Name = "txtCle18"
        Me.KeyPart7TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart7TextBox.TabIndex = 16
        '
        'KeyPart3Label
        '
        Me.KeyPart3Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.KeyPart3Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.KeyPart3Label.Location = New System.Drawing.Point(136, 352)
        Me.KeyPart3Label.Name = "txt_test_niveau_l"
        Me.KeyPart3Label.Size = New System.Drawing.Size(369, 67)
        Me.KeyPart3Label.TabIndex = 40
        '
        'KeyPart8TextBox
        '
        Me.KeyPart8TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart8TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart8TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart8TextBox.Location = New System.Drawing.Point(185, 112)
        Me.KeyPart8TextBox.MaxLength = 4
        Me.KeyPart8TextBox.Name = "txt_mess_err_cle"
        Me.KeyPart8TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart8TextBox.TabIndex = 15
        '
        'KeyPart4Label
        '
        Me.KeyPart4Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.KeyPart4Label.Location = New System.Drawing.Point(12, 353)
        Me.KeyPart4Label.Name = "txt_mels"
        Me.KeyPart4Label.Size = New System.Drawing.Size(88, 16)
        Me.KeyPart4Label.TabIndex = 39
        Me.KeyPart4Label.Text = "Mels"
        '
        'KeyPart9TextBox
        '
        Me.KeyPart9TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart9TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart9TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart9TextBox.Location = New System.Drawing.Point(136, 112)
        Me.KeyPart9TextBox.MaxLength = 4
        Me.KeyPart9TextBox.Name = "Cle131415"
        Me.KeyPart9TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart9TextBox.TabIndex = 14
        '
        'PrimaryButton
        '
        Me.PrimaryButton.Image = CType(resources.GetObject("cmd_val_global.Image"), System.Drawing.Image)
        Me.PrimaryButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PrimaryButton.Location = New System.Drawing.Point(479, 43)
        Me.PrimaryButton.Name = "cmd_val_global"
        Me.PrimaryButton.Size = New System.Drawing.Size(26, 26)
        Me.PrimaryButton.TabIndex = 8
        '
        'KeyPart10TextBox
        '
        Me.KeyPart10TextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyPart10TextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyPart10TextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart10TextBox.Location = New System.Drawing.Point(87, 112)
        Me.KeyPart10TextBox.MaxLength = 4
        Me.KeyPart10TextBox.Name = "txtCle20"
        Me.KeyPart10TextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart10TextBox.TabIndex = 13
        '
        'KeyPart5Label
        '
        Me.KeyPart5Label.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.KeyPart5Label.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.KeyPart5Label.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.KeyPart5Label.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.KeyPart5Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.KeyPart5Label.Location = New System.Drawing.Point(7, 8)
        Me.KeyPart5Label.Name = "lbl_edit_produit"
        Me.KeyPart5Label.Size = New System.Drawing.Size(505, 16)
        Me.KeyPart5Label.TabIndex = 0
        Me.KeyPart5Label.Text = "Saisie de la clé du produit"
        Me.KeyPart5Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SecondaryButton
        '
        Me.SecondaryButton.Image = CType(resources.GetObject("cmd_edit_produit.Image"), System.Drawing.Image)
        Me.SecondaryButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SecondaryButton.Location = New System.Drawing.Point(479, 109)
        Me.SecondaryButton.Name = "cmd_edit_produit"
        Me.SecondaryButton.Size = New System.Drawing.Size(26, 26)
        Me.SecondaryButton.TabIndex = 21
        '
        'KeyPart6Label
        '
        Me.KeyPart6Label.BackColor = System.Drawing.SystemColors.Control
        Me.KeyPart6Label.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.KeyPart6Label.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyPart6Label.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.KeyPart6Label.Location = New System.Drawing.Point(315, 46)
        Me.KeyPart6Label.Name = "Txt_date_heure"
        Me.KeyPart6Label.Size = New System.Drawing.Size(43, 22)
        Me.KeyPart6Label.TabIndex = 6
        Me.KeyPart6Label.Text = "0000"
        Me.KeyPart6Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'KeyTextBox
        '
        Me.KeyTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.KeyTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.KeyTextBox.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.KeyTextBox.Location = New System.Drawing.Point(37, 112)
        Me.KeyTextBox.MaxLength = 4
        Me.KeyTextBox.Name = "txt_serveur_ag"
        Me.KeyTextBox.Size = New System.Drawing.Size(43, 22)
        Me.KeyTextBox.TabIndex = 12
        '
        'PartThreeLabel
        '
        Me.PartThreeLabel.BackColor = System.Drawing.SystemColors.Control
        Me.PartThreeLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PartThreeLabel.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.PartThreeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PartThreeLabel.Location = New System.Drawing.Point(217, 46)
        Me.PartThreeLabel.Name = "Txt_nbre_serv"
        Me.PartThreeLabel.Size = New System.Drawing.Size(43, 22)
        Me.PartThreeLabel.TabIndex = 4
        Me.PartThreeLabel.Text = "0000"
        Me.PartThreeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PartOneLabel
        '
        Me.PartOneLabel.BackColor = System.Drawing.SystemColors.Control
        Me.PartOneLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PartOneLabel.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.PartOneLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PartOneLabel.Location = New System.Drawing.Point(142, 46)
        Me.PartOneLabel.Name = "txt_debut_cle"
        Me.PartOneLabel.Size = New System.Drawing.Size(19, 22)
        Me.PartOneLabel.TabIndex = 2
        Me.PartOneLabel.Text = "WT-"
        Me.PartOneLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PartFourLabel
        '
        Me.PartFourLabel.BackColor = System.Drawing.SystemColors.Control
        Me.PartFourLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PartFourLabel.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.PartFourLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PartFourLabel.Location = New System.Drawing.Point(266, 46)
        Me.PartFourLabel.Name = "lbl_points"
        Me.PartFourLabel.Size = New System.Drawing.Size(43, 22)
        Me.PartFourLabel.TabIndex = 5
        Me.PartFourLabel.Text = "0000"
        Me.PartFourLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PartTwoLabel
        '
        Me.PartTwoLabel.BackColor = System.Drawing.SystemColors.Control
        Me.PartTwoLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PartTwoLabel.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.PartTwoLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PartTwoLabel.Location = New System.Drawing.Point(168, 46)
        Me.PartTwoLabel.Name = "lbl_prod_cle_ag"
        Me.PartTwoLabel.Size = New System.Drawing.Size(43, 22)
        Me.PartTwoLabel.TabIndex = 3
        Me.PartTwoLabel.Text = "0000"
        Me.PartTwoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ApplicationLabel
        '
        Me.ApplicationLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ApplicationLabel.Location = New System.Drawing.Point(14, 50)
        Me.ApplicationLabel.Name = "txt_test_produit_ag"
        Me.ApplicationLabel.Size = New System.Drawing.Size(118, 18)
        Me.ApplicationLabel.TabIndex = 1
        Me.ApplicationLabel.Text = "Produit"
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OkButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.OkButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.OkButton.Location = New System.Drawing.Point(393, 434)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(112, 24)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CancelButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CancelButton.Location = New System.Drawing.Point(263, 434)
        Me.CancelButton.Name = "lbl_debut_cle4"
        Me.CancelButton.Size = New System.Drawing.Size(112, 24)
        Me.CancelButton.TabIndex = 42
        Me.CancelButton.Text = "Annuler"
        '
        'PartSixLabel
        '
        Me.PartSixLabel.BackColor = System.Drawing.SystemColors.Control
        Me.PartSixLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PartSixLabel.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.PartSixLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PartSixLabel.Location = New System.Drawing.Point(364, 46)
        Me.PartSixLabel.Name = "lbl_nbre_serv_c"
        Me.PartSixLabel.Size = New System.Drawing.Size(43, 22)
        Me.PartSixLabel.TabIndex = 7
        Me.PartSixLabel.Text = "0000"
        Me.PartSixLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DescriptionBox
        '
        Me.DescriptionBox.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionBox.Location = New System.Drawing.Point(136, 203)
        Me.DescriptionBox.Name = "txtCle7"
        Me.DescriptionBox.Size = New System.Drawing.Size(369, 20)
        Me.DescriptionBox.TabIndex = 36
        '
        'MessageLabel
        '
        Me.MessageLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.MessageLabel.Location = New System.Drawing.Point(11, 202)
        Me.MessageLabel.Name = "txt_nombre_l"
        Me.MessageLabel.Size = New System.Drawing.Size(224, 18)
        Me.MessageLabel.TabIndex = 35
        Me.MessageLabel.Text = "Nombre de licences"
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'StatusLabel2
        '
        Me.StatusLabel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.StatusLabel2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.StatusLabel2.Location = New System.Drawing.Point(136, 271)
        Me.StatusLabel2.Name = "txt_type_licence_l"
        Me.StatusLabel2.Size = New System.Drawing.Size(369, 67)
        Me.StatusLabel2.TabIndex = 44
        '
        'HintLabel
        '
        Me.HintLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.HintLabel.Location = New System.Drawing.Point(12, 272)
        Me.HintLabel.Name = "txt_type_licence_c"
        Me.HintLabel.Size = New System.Drawing.Size(88, 16)
        Me.HintLabel.TabIndex = 43
        Me.HintLabel.Text = "Type de licence"
        '
        'frmCleActivationLN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(522, 469)
        Me.Controls.Add(Me.StatusLabel2)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.DescriptionBox)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.PartSixLabel)
        Me.Controls.Add(Me.InstructionLabel)
        Me.Controls.Add(Me.KeyPart1Box)
        Me.Controls.Add(Me.KeyPart2Box)
        Me.Controls.Add(Me.KeyPart3Box)
        Me.Controls.Add(Me.KeyPart4Box)
        Me.Controls.Add(Me.KeyPart5Box)
        Me.Controls.Add(Me.KeyPart6Box)
        Me.Controls.Add(Me.KeyPart7Box)
        Me.Controls.Add(Me.KeyPart8Box)
        Me.Controls.Add(Me.KeyPart9Box)
        Me.Controls.Add(Me.ActivateButton)
        Me.Controls.Add(Me.KeyPart10Box)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.NextButton)
        Me.Controls.Add(Me.KeyPart1TextBox)
        Me.Controls.Add(Me.KeyPart2TextBox)
        Me.Controls.Add(Me.KeyPart3TextBox)
        Me.Controls.Add(Me.KeyPart1Label)
        Me.Controls.Add(Me.KeyPart4TextBox)
        Me.Controls.Add(Me.KeyPart2Label)
        Me.Controls.Add(Me.KeyPart5TextBox)
        Me.Controls.Add(Me.KeyPart6TextBox)
        Me.Controls.Add(Me.KeyPart7TextBox)
        Me.Controls.Add(Me.KeyPart3Label)
        Me.Controls.Add(Me.KeyPart8TextBox)
        Me.Controls.Add(Me.KeyPart4Label)
        Me.Controls.Add(Me.KeyPart9TextBox)
        Me.Controls.Add(Me.PrimaryButton)
        Me.Controls.Add(Me.KeyPart10TextBox)
        Me.Controls.Add(Me.KeyPart5Label)
        Me.Controls.Add(Me.SecondaryButton)
        Me.Controls.Add(Me.KeyPart6Label)
        Me.Controls.Add(Me.KeyTextBox)
        Me.Controls.Add(Me.PartThreeLabel)
        Me.Controls.Add(Me.PartOneLabel)
        Me.Controls.Add(Me.PartFourLabel)
        Me.Controls.Add(Me.PartTwoLabel)
        Me.Controls.Add(Me.ApplicationLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCleActivationLN"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmCleActivationLN"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Friend WithEvents KeyPart1Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart2Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart3Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart4Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart5Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart6Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart7Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart8Box As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart9Box As System.Windows.Forms.TextBox
    Friend WithEvents ActivateButton As System.Windows.Forms.Button
    Friend WithEvents KeyPart10Box As System.Windows.Forms.TextBox
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents NextButton As System.Windows.Forms.Button
    Friend WithEvents KeyPart1TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart2TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart1Label As System.Windows.Forms.Label
    Friend WithEvents KeyPart4TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart2Label As System.Windows.Forms.Label
    Friend WithEvents KeyPart5TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart6TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart7TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart3Label As System.Windows.Forms.Label
    Friend WithEvents KeyPart8TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart4Label As System.Windows.Forms.Label
    Friend WithEvents KeyPart9TextBox As System.Windows.Forms.TextBox
    Friend WithEvents PrimaryButton As System.Windows.Forms.Button
    Friend WithEvents KeyPart10TextBox As System.Windows.Forms.TextBox
    Friend WithEvents KeyPart5Label As System.Windows.Forms.Label
    Friend WithEvents SecondaryButton As System.Windows.Forms.Button
    Friend WithEvents KeyPart6Label As System.Windows.Forms.Label
    Friend WithEvents KeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PartThreeLabel As System.Windows.Forms.Label
    Friend WithEvents PartOneLabel As System.Windows.Forms.Label
    Friend WithEvents PartFourLabel As System.Windows.Forms.Label
    Friend WithEvents PartTwoLabel As System.Windows.Forms.Label
    Friend WithEvents ApplicationLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents PartSixLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel2 As System.Windows.Forms.Label
    Friend WithEvents HintLabel As System.Windows.Forms.Label
End Class
