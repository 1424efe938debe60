Partial Class frmLicenceNommee
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicenceNommee))
        Dim VsDataGridViewRow1 As CalreVo.Controls.VSDataGridViewRow = New CalreVo.Controls.VSDataGridViewRow()
        Dim VsDataGridViewRowHeaderCell1 As CalreVo.Controls.VSDataGridViewRowHeaderCell = New CalreVo.Controls.VSDataGridViewRowHeaderCell()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ts_bar_Liste = New System.Windows.Forms.ToolStrip()
        Me.OptionsDropDown = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ListToolButton = New System.Windows.Forms.ToolStripButton()
        Me.ts_btn_Liste_Nouveau = New System.Windows.Forms.ToolStripButton()
        Me.RefreshToolButton = New System.Windows.Forms.ToolStripButton()
        Me.CountToolLabel = New System.Windows.Forms.ToolStripLabel()
        Me.PrintSplitButton = New System.Windows.Forms.ToolStripSplitButton()
        Me.pan_Bas = New System.Windows.Forms.Panel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.EditButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.btn_Fermer = New System.Windows.Forms.Button()
        Me.SummaryPanel = New System.Windows.Forms.Panel()
        Me.ArchiveButton = New System.Windows.Forms.Button()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.SearchTextBox = New CalreVo.Controls.VSTextBox()
        Me.ReportButton = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ValidateButton = New System.Windows.Forms.Button()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.AddButton = New System.Windows.Forms.Button()
        Me.RemoveButton = New System.Windows.Forms.Button()
        Me.ProductTextBox = New CalreVo.Controls.VSTextBox()
        Me.QuantityTextBox = New CalreVo.Controls.VSTextBox()
        Me.DateTextBox = New CalreVo.Controls.VSTextBox()
        Me.NumberTextBox = New CalreVo.Controls.VSTextBox()
        Me.LicenceNameTextBox = New CalreVo.Controls.VSTextBox()
        Me.CustomerTextBox = New CalreVo.Controls.VSTextBox()
        Me.PrintButton = New System.Windows.Forms.Button()
        Me.OptionsButton = New System.Windows.Forms.Button()
        Me.ResultsGrid = New CalreVo.Controls.VSDataGridView()
        Me.SumBar = New CalreVo.Controls.VSDataGridViewSumBar()
        Me.ts_bar_Liste.SuspendLayout()
        Me.pan_Bas.SuspendLayout()
        Me.SummaryPanel.SuspendLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ts_bar_Liste
        '
        Me.ts_bar_Liste.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ts_bar_Liste.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsDropDown, Me.MenuSeparator, Me.SaveToolButton, Me.ListToolButton, Me.ts_btn_Liste_Nouveau, Me.RefreshToolButton, Me.CountToolLabel, Me.PrintSplitButton})
        Me.ts_bar_Liste.Location = New System.Drawing.Point(0, 142)
        Me.ts_bar_Liste.Name = "ts_bar_Liste"
        Me.ts_bar_Liste.Size = New System.Drawing.Size(1028, 25)
        Me.ts_bar_Liste.TabIndex = 1
        '
        'OptionsDropDown
        '
        Me.OptionsDropDown.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.OptionsDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportMenuItem, Me.HelpMenuItem})
        Me.OptionsDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OptionsDropDown.Name = "ts_btn_Liste_Export"
        Me.OptionsDropDown.Size = New System.Drawing.Size(88, 22)
        Me.OptionsDropDown.Text = "Exporter"
        Me.OptionsDropDown.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.Image = My.Resources.Resources.BitmapResource
        Me.ExportMenuItem.Name = "ts_btn_Liste_Export_Excel"
        Me.ExportMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.ExportMenuItem.Text = "Excel ..."
        '
        'HelpMenuItem
        '
        Me.HelpMenuItem.Image = My.Resources.Resources.BitmapResource
        Me.HelpMenuItem.Name = "ts_btn_Liste_Export_CSV"
        Me.HelpMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.HelpMenuItem.Text = "Fichier CSV ..."
        '
        'MenuSeparator
        '
        Me.MenuSeparator.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MenuSeparator.Name = "ts_spt_btn_Liste_Capture"
        Me.MenuSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'SaveToolButton
        '
        Me.SaveToolButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.SaveToolButton.Image = CType(resources.GetObject("ts_btn_Liste_Supprimer_Ligne.Image"), System.Drawing.Image)
        Me.SaveToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolButton.Name = "ts_btn_Liste_Supprimer_Ligne"
        Me.SaveToolButton.Size = New System.Drawing.Size(45, 22)
        Me.SaveToolButton.Text = "Coll."
        '
        'ListToolButton
        '
        Me.ListToolButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ListToolButton.Image = CType(resources.GetObject("ts_btn_Liste_Modifier_Ligne.Image"), System.Drawing.Image)
        Me.ListToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListToolButton.Name = "ts_btn_Liste_Modifier_Ligne"
        Me.ListToolButton.Size = New System.Drawing.Size(45, 22)
        Me.ListToolButton.Text = "Coll."
        '
        'ts_btn_Liste_Nouveau
        '
        Me.ts_btn_Liste_Nouveau.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ts_btn_Liste_Nouveau.Image = CType(resources.GetObject("ts_btn_Liste_Nouveau.Image"), System.Drawing.Image)
        Me.ts_btn_Liste_Nouveau.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ts_btn_Liste_Nouveau.Name = "ts_btn_Liste_Nouveau"
        Me.ts_btn_Liste_Nouveau.Size = New System.Drawing.Size(45, 22)
        Me.ts_btn_Liste_Nouveau.Text = "Coll."
        '
        'RefreshToolButton
        '
        Me.RefreshToolButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.RefreshToolButton.Image = My.Resources.Images.BitmapResource11
        Me.RefreshToolButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RefreshToolButton.Name = "ts_btn_Liste_Nouvelle_Fenetre"
        Me.RefreshToolButton.Size = New System.Drawing.Size(45, 22)
        Me.RefreshToolButton.Text = "Coll."
        '
        'CountToolLabel
        '
        Me.CountToolLabel.Name = "ts_lbl_Liste_Imprimante"
        Me.CountToolLabel.Size = New System.Drawing.Size(87, 22)
        Me.CountToolLabel.Text = "Imprimante : "
        '
        'PrintSplitButton
        '
        Me.PrintSplitButton.Image = CType(resources.GetObject("ts_btn_Liste_PrintTo.Image"), System.Drawing.Image)
        Me.PrintSplitButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintSplitButton.Name = "ts_btn_Liste_PrintTo"
        Me.PrintSplitButton.Size = New System.Drawing.Size(60, 22)
        Me.PrintSplitButton.Text = "Imprimer"
        '
        'pan_Bas
        '
        Me.pan_Bas.Controls.Add(Me.StatusLabel)
        Me.pan_Bas.Controls.Add(Me.EditButton)
        Me.pan_Bas.Controls.Add(Me.DeleteButton)
        Me.pan_Bas.Controls.Add(Me.btn_Fermer)
        Me.pan_Bas.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pan_Bas.Location = New System.Drawing.Point(0, 568)
        Me.pan_Bas.Name = "pan_Bas"
        Me.pan_Bas.Size = New System.Drawing.Size(1028, 36)
        Me.pan_Bas.TabIndex = 4
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.ForeColor = System.Drawing.Color.Red
        Me.StatusLabel.Location = New System.Drawing.Point(198, 12)
        Me.StatusLabel.Name = "lbl_LibErrP2"
        Me.StatusLabel.Size = New System.Drawing.Size(39, 13)
        Me.StatusLabel.TabIndex = 9
        Me.StatusLabel.Text = "Label1"
        '
        'EditButton
        '
        Me.EditButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EditButton.Location = New System.Drawing.Point(12, 6)
        Me.EditButton.Name = "btn_Valider"
        Me.EditButton.Size = New System.Drawing.Size(180, 23)
        Me.EditButton.TabIndex = 0
        Me.EditButton.Text = "Sauvegarder et fermer"
        Me.EditButton.UseVisualStyleBackColor = True
        '
        'DeleteButton
        '
        Me.DeleteButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteButton.Location = New System.Drawing.Point(743, 7)
        Me.DeleteButton.Name = "btn_Fermer"
        Me.DeleteButton.Size = New System.Drawing.Size(194, 23)
        Me.DeleteButton.TabIndex = 1
        Me.DeleteButton.Text = "Fermer sans sauvegarder"
        Me.DeleteButton.UseVisualStyleBackColor = True
        '
        'btn_Fermer
        '
        Me.btn_Fermer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Fermer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Fermer.Location = New System.Drawing.Point(943, 7)
        Me.btn_Fermer.Name = StringDecryptor.Decrypt("", 59300)
        Me.btn_Fermer.Size = New System.Drawing.Size(75, 23)
        Me.btn_Fermer.TabIndex = 2
        Me.btn_Fermer.Text = StringDecryptor.Decrypt("", 58431)
        '
        'SummaryPanel
        '
        Me.SummaryPanel.Controls.Add(Me.ArchiveButton)
        Me.SummaryPanel.Controls.Add(Me.ResetButton)
        Me.SummaryPanel.Controls.Add(Me.SearchTextBox)
        Me.SummaryPanel.Controls.Add(Me.ReportButton)
        Me.SummaryPanel.Controls.Add(Me.InfoLabel)
        Me.SummaryPanel.Controls.Add(Me.ValidateButton)
        Me.SummaryPanel.Controls.Add(Me.ImportButton)
        Me.SummaryPanel.Controls.Add(Me.TitleLabel)
        Me.SummaryPanel.Controls.Add(Me.CancelButton)
        Me.SummaryPanel.Controls.Add(Me.AddButton)
        Me.SummaryPanel.Controls.Add(Me.RemoveButton)
        Me.SummaryPanel.Controls.Add(Me.ProductTextBox)
        Me.SummaryPanel.Controls.Add(Me.QuantityTextBox)
        Me.SummaryPanel.Controls.Add(Me.DateTextBox)
        Me.SummaryPanel.Controls.Add(Me.NumberTextBox)
        Me.SummaryPanel.Controls.Add(Me.LicenceNameTextBox)
        Me.SummaryPanel.Controls.Add(Me.CustomerTextBox)
        Me.SummaryPanel.Controls.Add(Me.PrintButton)
        Me.SummaryPanel.Controls.Add(Me.OptionsButton)
        Me.SummaryPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SummaryPanel.Location = New System.Drawing.Point(0, 0)
        Me.SummaryPanel.Name = "pan_Haut"
        Me.SummaryPanel.Size = New System.Drawing.Size(1028, 142)
        Me.SummaryPanel.TabIndex = 0
        '
        'ArchiveButton
        '
        Me.ArchiveButton.BackgroundImage = CType(resources.GetObject("btn_Valider2.BackgroundImage"), System.Drawing.Image)
        Me.ArchiveButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ArchiveButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ArchiveButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ArchiveButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ArchiveButton.Location = New System.Drawing.Point(298, 116)
        Me.ArchiveButton.Name = "btn_Valider2"
        Me.ArchiveButton.Size = New System.Drawing.Size(20, 20)
        Me.ArchiveButton.TabIndex = 24
        '
        'ResetButton
        '
        Me.ResetButton.BackgroundImage = CType(resources.GetObject(StringDecryptor.Decrypt("", 58131)), System.Drawing.Image)
        Me.ResetButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ResetButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.ResetButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ResetButton.Location = New System.Drawing.Point(274, 116)
        Me.ResetButton.Name = "btn_Valider1"
        Me.ResetButton.Size = New System.Drawing.Size(20, 20)
        Me.ResetButton.TabIndex = 23
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Autoscaling = True
        Me.SearchTextBox.BoxWidth = 150
        Me.SearchTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchTextBox.LabelText = "Nombre de licences"
        Me.SearchTextBox.Location = New System.Drawing.Point(12, 116)
        Me.SearchTextBox.MinValue = Integer.MinValue
        Me.SearchTextBox.Name = "vst_L20"
        Me.SearchTextBox.ShowTooltipOnText = True
        Me.SearchTextBox.Size = New System.Drawing.Size(256, 20)
        Me.SearchTextBox.TabIndex = 22
        Me.SearchTextBox.ToolTipLButton = ""
        Me.SearchTextBox.ToolTipRButton = ""
        Me.SearchTextBox.ToolTipRButton2 = ""
        '
        'ReportButton
        '
        Me.ReportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportButton.Image = My.Resources.Images.BitmapResource11
        Me.ReportButton.Location = New System.Drawing.Point(836, 87)
        Me.ReportButton.Name = "btn_Ajout_Cle"
        Me.ReportButton.Size = New System.Drawing.Size(180, 23)
        Me.ReportButton.TabIndex = 21
        Me.ReportButton.Text = " Ajouter une clé de licence"
        Me.ReportButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ReportButton.UseVisualStyleBackColor = True
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoLabel.ForeColor = System.Drawing.Color.Blue
        Me.InfoLabel.Location = New System.Drawing.Point(348, 120)
        Me.InfoLabel.Name = "Prolonger"
        Me.InfoLabel.Size = New System.Drawing.Size(59, 13)
        Me.InfoLabel.TabIndex = 20
        Me.InfoLabel.Text = "Prolonger"
        '
        'ValidateButton
        '
        Me.ValidateButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValidateButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ValidateButton.Location = New System.Drawing.Point(836, 60)
        Me.ValidateButton.Name = "btn_Avances"
        Me.ValidateButton.Size = New System.Drawing.Size(180, 23)
        Me.ValidateButton.TabIndex = 12
        Me.ValidateButton.Text = "Editer les informations avancées"
        Me.ValidateButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ValidateButton.UseVisualStyleBackColor = True
        '
        'ImportButton
        '
        Me.ImportButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ImportButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ImportButton.Location = New System.Drawing.Point(706, 34)
        Me.ImportButton.Name = "btn_View_LicencePossedee"
        Me.ImportButton.Size = New System.Drawing.Size(124, 24)
        Me.ImportButton.TabIndex = 6
        Me.ImportButton.Text = "Afficher / Masquer"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(586, 93)
        Me.TitleLabel.Name = "lbl_Lib_Volume"
        Me.TitleLabel.Size = New System.Drawing.Size(39, 13)
        Me.TitleLabel.TabIndex = 11
        Me.TitleLabel.Text = "Label1"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CancelButton.Location = New System.Drawing.Point(836, 9)
        Me.CancelButton.Name = "btn_CopieVersLicencePossedee"
        Me.CancelButton.Size = New System.Drawing.Size(180, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Copier la cle vers une Licence possedee"
        Me.CancelButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddButton.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.AddButton.Location = New System.Drawing.Point(836, 34)
        Me.AddButton.Name = StringDecryptor.Decrypt("", 60745)
        Me.AddButton.Size = New System.Drawing.Size(180, 23)
        Me.AddButton.TabIndex = 7
        Me.AddButton.Text = StringDecryptor.Decrypt("", 63516)
        Me.AddButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'RemoveButton
        '
        Me.RemoveButton.Location = New System.Drawing.Point(579, 9)
        Me.RemoveButton.Name = "btn_Constructeur"
        Me.RemoveButton.Size = New System.Drawing.Size(124, 23)
        Me.RemoveButton.TabIndex = 2
        Me.RemoveButton.Text = "Constructeur"
        Me.RemoveButton.UseVisualStyleBackColor = True
        '
        'ProductTextBox
        '
        Me.ProductTextBox.Autoscaling = True
        Me.ProductTextBox.BoxLeft = 70
        Me.ProductTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProductTextBox.Location = New System.Drawing.Point(403, 90)
        Me.ProductTextBox.Name = "vst_L17"
        Me.ProductTextBox.ReadOnly = True
        Me.ProductTextBox.ShowTooltipOnText = True
        Me.ProductTextBox.Size = New System.Drawing.Size(197, 20)
        Me.ProductTextBox.TabIndex = 10
        Me.ProductTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ProductTextBox.ToolTipLButton = ""
        Me.ProductTextBox.ToolTipRButton = ""
        Me.ProductTextBox.ToolTipRButton2 = ""
        '
        'QuantityTextBox
        '
        Me.QuantityTextBox.Autoscaling = True
        Me.QuantityTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuantityTextBox.Location = New System.Drawing.Point(12, 90)
        Me.QuantityTextBox.Name = StringDecryptor.Decrypt("", 58237)
        Me.QuantityTextBox.ReadOnly = True
        Me.QuantityTextBox.ShowTooltipOnText = True
        Me.QuantityTextBox.Size = New System.Drawing.Size(306, 20)
        Me.QuantityTextBox.TabIndex = 9
        Me.QuantityTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.QuantityTextBox.ToolTipLButton = ""
        Me.QuantityTextBox.ToolTipRButton = ""
        Me.QuantityTextBox.ToolTipRButton2 = ""
        '
        'DateTextBox
        '
        Me.DateTextBox.Autoscaling = True
        Me.DateTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTextBox.Location = New System.Drawing.Point(12, 64)
        Me.DateTextBox.Name = "vst_L16"
        Me.DateTextBox.ReadOnly = True
        Me.DateTextBox.ShowTooltipOnText = True
        Me.DateTextBox.Size = New System.Drawing.Size(306, 20)
        Me.DateTextBox.TabIndex = 8
        Me.DateTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.DateTextBox.ToolTipLButton = ""
        Me.DateTextBox.ToolTipRButton = ""
        Me.DateTextBox.ToolTipRButton2 = ""
        '
        'NumberTextBox
        '
        Me.NumberTextBox.Autoscaling = True
        Me.NumberTextBox.BoxWidth = 355
        Me.NumberTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumberTextBox.Location = New System.Drawing.Point(12, 38)
        Me.NumberTextBox.Name = StringDecryptor.Decrypt("", 60081)
        Me.NumberTextBox.ReadOnly = True
        Me.NumberTextBox.ShowTooltipOnText = True
        Me.NumberTextBox.Size = New System.Drawing.Size(561, 20)
        Me.NumberTextBox.TabIndex = 4
        Me.NumberTextBox.ToolTipLButton = ""
        Me.NumberTextBox.ToolTipRButton = ""
        Me.NumberTextBox.ToolTipRButton2 = ""
        '
        'LicenceNameTextBox
        '
        Me.LicenceNameTextBox.Autoscaling = True
        Me.LicenceNameTextBox.BoxWidth = 298
        Me.LicenceNameTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenceNameTextBox.Location = New System.Drawing.Point(274, 12)
        Me.LicenceNameTextBox.Name = "vst_L19"
        Me.LicenceNameTextBox.ReadOnly = True
        Me.LicenceNameTextBox.ShowTooltipOnText = True
        Me.LicenceNameTextBox.Size = New System.Drawing.Size(299, 20)
        Me.LicenceNameTextBox.TabIndex = 1
        Me.LicenceNameTextBox.ToolTipLButton = ""
        Me.LicenceNameTextBox.ToolTipRButton = ""
        Me.LicenceNameTextBox.ToolTipRButton2 = ""
        '
        'CustomerTextBox
        '
        Me.CustomerTextBox.Autoscaling = True
        Me.CustomerTextBox.BoxWidth = 50
        Me.CustomerTextBox.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CustomerTextBox.Location = New System.Drawing.Point(12, 12)
        Me.CustomerTextBox.Name = "vst_L18"
        Me.CustomerTextBox.ReadOnly = True
        Me.CustomerTextBox.ShowTooltipOnText = True
        Me.CustomerTextBox.Size = New System.Drawing.Size(256, 20)
        Me.CustomerTextBox.TabIndex = 0
        Me.CustomerTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.CustomerTextBox.ToolTipLButton = ""
        Me.CustomerTextBox.ToolTipRButton = ""
        Me.CustomerTextBox.ToolTipRButton2 = ""
        '
        'PrintButton
        '
        Me.PrintButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.PrintButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.PrintButton.Location = New System.Drawing.Point(579, 34)
        Me.PrintButton.Name = "btn_Nouveau"
        Me.PrintButton.Size = New System.Drawing.Size(124, 24)
        Me.PrintButton.TabIndex = 5
        Me.PrintButton.Text = "Nouvelle licence"
        '
        'OptionsButton
        '
        Me.OptionsButton.Location = New System.Drawing.Point(706, 9)
        Me.OptionsButton.Name = "btn_Options"
        Me.OptionsButton.Size = New System.Drawing.Size(124, 23)
        Me.OptionsButton.TabIndex = 25
        Me.OptionsButton.Text = "Options"
        Me.OptionsButton.UseVisualStyleBackColor = True
        '
        'ResultsGrid
        '
        Me.ResultsGrid.ActivateColumnSelectionOnClick = False
        Me.ResultsGrid.ActivateEnhancedCopyMode = False
        Me.ResultsGrid.AllowGridManageCopyPasteCut = False
        Me.ResultsGrid.AllowUserToAddRows = False
        Me.ResultsGrid.AllowUserToChangeEditionMode = False
        Me.ResultsGrid.AllowUserToDeleteRows = False
        Me.ResultsGrid.AllowUserToOrderColumns = True
        Me.ResultsGrid.AllowUserToResizeRows = False
        Me.ResultsGrid.AutomaticSelectionOnRightClick = False
        Me.ResultsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ResultsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ResultsGrid.BreakSumPrinted = False
        Me.ResultsGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.ResultsGrid.ColumnHeadersHeight = 30
        Me.ResultsGrid.DataGridViewSumBar = Me.SumBar
        Me.ResultsGrid.Datasource = Nothing
        Me.ResultsGrid.DisplayCopyOriginCell = False
        Me.ResultsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResultsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.ResultsGrid.Export_Sum_Values = False
        Me.ResultsGrid.FilterBar = Nothing
        Me.ResultsGrid.Location = New System.Drawing.Point(0, 167)
        Me.ResultsGrid.Name = "vst_L14"
        Me.ResultsGrid.PermanentFilter = ""
        Me.ResultsGrid.PrintRowHeaders = True
        Me.ResultsGrid.ReadOnly = True
        Me.ResultsGrid.ReportSumPrinted = False
        Me.ResultsGrid.RowHeadersWidth = 80
        Me.ResultsGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        VsDataGridViewRow1.Copied = False
        VsDataGridViewRowHeaderCell1.ErrorText = ""
        VsDataGridViewRowHeaderCell1.Style = DataGridViewCellStyle1
        VsDataGridViewRowHeaderCell1.Value = Nothing
        VsDataGridViewRowHeaderCell1.ValueType = GetType(Object)
        VsDataGridViewRow1.HeaderCell = VsDataGridViewRowHeaderCell1
        Me.ResultsGrid.RowTemplate = VsDataGridViewRow1
        Me.ResultsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ResultsGrid.Size = New System.Drawing.Size(1028, 378)
        Me.ResultsGrid.SortString = ""
        Me.ResultsGrid.TabIndex = 2
        Me.ResultsGrid.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'SumBar
        '
        Me.SumBar.DataGridView = Me.ResultsGrid
        Me.SumBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SumBar.Filter = Nothing
        Me.SumBar.Location = New System.Drawing.Point(0, 545)
        Me.SumBar.Name = "dataGridView_Sum_Bar1"
        Me.SumBar.Size = New System.Drawing.Size(1028, 23)
        Me.SumBar.SumErrorBackColor = System.Drawing.Color.Empty
        Me.SumBar.TabIndex = 3
        '
        'frmLicenceNommee
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1028, 604)
        Me.Controls.Add(Me.ResultsGrid)
        Me.Controls.Add(Me.SumBar)
        Me.Controls.Add(Me.ts_bar_Liste)
        Me.Controls.Add(Me.pan_Bas)
        Me.Controls.Add(Me.SummaryPanel)
        Me.Icon = CType(resources.GetObject(StringDecryptor.Decrypt("", 60586)), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1044, 400)
        Me.Name = StringDecryptor.Decrypt("", 59805)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = StringDecryptor.Decrypt("", 62947)
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ts_bar_Liste.ResumeLayout(False)
        Me.ts_bar_Liste.PerformLayout()
        Me.pan_Bas.ResumeLayout(False)
        Me.pan_Bas.PerformLayout()
        Me.SummaryPanel.ResumeLayout(False)
        Me.SummaryPanel.PerformLayout()
        CType(Me.ResultsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
