<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.ListMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigureMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MailMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListMenuSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.QuitMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.UserGuideMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.ErrorLabel = New System.Windows.Forms.Label()
        Me.PathTextBox = New CalreVo.Controls.VSTextBox()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.btn_Fermer = New System.Windows.Forms.Button()
        Me.ts_bar_Liste = New System.Windows.Forms.ToolStrip()
        Me.ModifyButton = New System.Windows.Forms.ToolStripButton()
        Me.ts_btn_Liste_Nouveau = New System.Windows.Forms.ToolStripButton()
        Me.HelpButton = New System.Windows.Forms.ToolStripButton()
        Me.MailInfoButton = New System.Windows.Forms.ToolStripButton()
        Me.LicenceGrid = New CalreVo.Controls.VSDataGrid()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusMessageLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.VersionLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MainMenu.SuspendLayout()
        Me.TopPanel.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.ts_bar_Liste.SuspendLayout()
        CType(Me.LicenceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListMenu, Me.SettingsMenu, Me.HelpMenu})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "mnuPrincipal"
        Me.MainMenu.Size = New System.Drawing.Size(835, 24)
        Me.MainMenu.TabIndex = 0
        '
        'ListMenu
        '
        Me.ListMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfigureMenuItem, Me.MailMenuItem, Me.ListMenuSeparator, Me.QuitMenuItem})
        Me.ListMenu.MergeIndex = 0
        Me.ListMenu.Name = "mnuFichier"
        Me.ListMenu.Size = New System.Drawing.Size(72, 20)
        Me.ListMenu.Text = "Fichier"
        '
        'ConfigureMenuItem
        '
        Me.ConfigureMenuItem.Name = "mnu_fichier_modifier_config"
        Me.ConfigureMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.ConfigureMenuItem.Text = "Modifier Configuration"
        '
        'MailMenuItem
        '
        Me.MailMenuItem.Name = "mnu_envoyer_licence_Client"
        Me.MailMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.MailMenuItem.Text = "Envoyer licence Client"
        '
        'ListMenuSeparator
        '
        Me.ListMenuSeparator.MergeIndex = 200
        Me.ListMenuSeparator.Name = "ToolStripSeparator1"
        Me.ListMenuSeparator.Size = New System.Drawing.Size(159, 6)
        '
        'QuitMenuItem
        '
        Me.QuitMenuItem.MergeIndex = 201
        Me.QuitMenuItem.Name = "mnu_fichier_fermer"
        Me.QuitMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.QuitMenuItem.Text = ""
        '
        'SettingsMenu
        '
        Me.SettingsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsItem})
        Me.SettingsMenu.MergeIndex = 9
        Me.SettingsMenu.Name = "mnuOutils"
        Me.SettingsMenu.Size = New System.Drawing.Size(88, 20)
        Me.SettingsMenu.Text = "Fichiers Outil"
        '
        'SettingsItem
        '
        Me.SettingsItem.Name = "mnu_Creer_Fichier_Licence_Outil"
        Me.SettingsItem.Size = New System.Drawing.Size(180, 22)
        Me.SettingsItem.Text = "Créer Fichier Licence Outil"
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UserGuideMenuItem, Me.HelpSeparator, Me.AboutMenuItem})
        Me.HelpMenu.MergeIndex = 10
        Me.HelpMenu.Name = "mnuAide"
        Me.HelpMenu.Size = New System.Drawing.Size(24, 20)
        Me.HelpMenu.Text = "?"
        '
        'UserGuideMenuItem
        '
        Me.UserGuideMenuItem.MergeIndex = 0
        Me.UserGuideMenuItem.Name = "mnu_fichier_aide_produit"
        Me.UserGuideMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.UserGuideMenuItem.Text = "Aide Produit..."
        '
        'HelpSeparator
        '
        Me.HelpSeparator.Name = "ToolStripSeparator2"
        Me.HelpSeparator.Size = New System.Drawing.Size(184, 6)
        Me.HelpSeparator.Visible = False
        '
        'AboutMenuItem
        '
        Me.AboutMenuItem.MergeIndex = 3
        Me.AboutMenuItem.Name = "mnu_fichier_a_propos_de"
        Me.AboutMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.AboutMenuItem.Text = "A propos de..."
        '
        'TopPanel
        '
        Me.TopPanel.Controls.Add(Me.ErrorLabel)
        Me.TopPanel.Controls.Add(Me.PathTextBox)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 24)
        Me.TopPanel.Name = "pan_Haut"
        Me.TopPanel.Size = New System.Drawing.Size(835, 76)
        Me.TopPanel.TabIndex = 1
        '
        'ErrorLabel
        '
        Me.ErrorLabel.AutoSize = True
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorLabel.Location = New System.Drawing.Point(12, 54)
        Me.ErrorLabel.Name = "lblInfobulle"
        Me.ErrorLabel.Size = New System.Drawing.Size(27, 13)
        Me.ErrorLabel.TabIndex = 15
        Me.ErrorLabel.Text = "info"
        '
        'PathTextBox
        '
        Me.PathTextBox.Autoscaling = True
        Me.PathTextBox.BoxWidth = 395
        Me.PathTextBox.LabelFont = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PathTextBox.LbtnImage = CType(resources.GetObject("uc_Controle_Saisie_Repertoire_Licences.LbtnImage"), System.Drawing.Image)
        Me.PathTextBox.LbtnVisible = True
        Me.PathTextBox.Location = New System.Drawing.Point(12, 22)
        Me.PathTextBox.Name = "uc_Controle_Saisie_Repertoire_Licences"
        Me.PathTextBox.RbtnImage = CType(resources.GetObject("uc_Controle_Saisie_Repertoire_Licences.RbtnImage"), System.Drawing.Image)
        Me.PathTextBox.RbtnVisible = True
        Me.PathTextBox.ShowTooltipOnText = True
        Me.PathTextBox.Size = New System.Drawing.Size(642, 20)
        Me.PathTextBox.TabIndex = 14
        Me.PathTextBox.ToolTipLButton = ""
        Me.PathTextBox.ToolTipRButton = ""
        Me.PathTextBox.ToolTipRButton2 = ""
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.btn_Fermer)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 444)
        Me.BottomPanel.Name = "pan_Bas"
        Me.BottomPanel.Size = New System.Drawing.Size(835, 36)
        Me.BottomPanel.TabIndex = 4
        '
        'btn_Fermer
        '
        Me.btn_Fermer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Fermer.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_Fermer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btn_Fermer.Location = New System.Drawing.Point(750, 7)
        Me.btn_Fermer.Name = "btn_Fermer"
        Me.btn_Fermer.Size = New System.Drawing.Size(75, 23)
        Me.btn_Fermer.TabIndex = 6
        Me.btn_Fermer.Text = "Fermer"
        '
        'ts_bar_Liste
        '
        Me.ts_bar_Liste.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ts_bar_Liste.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModifyButton, Me.ts_btn_Liste_Nouveau, Me.HelpButton, Me.MailInfoButton})
        Me.ts_bar_Liste.Location = New System.Drawing.Point(0, 100)
        Me.ts_bar_Liste.Name = "ts_bar_Liste"
        Me.ts_bar_Liste.Size = New System.Drawing.Size(835, 25)
        Me.ts_bar_Liste.TabIndex = 2
        '
        'ModifyButton
        '
        Me.ModifyButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ModifyButton.Image = CType(resources.GetObject("ts_btn_Liste_Modifier.Image"), System.Drawing.Image)
        Me.ModifyButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ModifyButton.Name = "ts_btn_Liste_Modifier"
        Me.ModifyButton.Size = New System.Drawing.Size(42, 22)
        Me.ModifyButton.Text = "Modif"
        '
        'ts_btn_Liste_Nouveau
        '
        Me.ts_btn_Liste_Nouveau.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ts_btn_Liste_Nouveau.Image = CType(resources.GetObject("ts_btn_Liste_Nouveau.Image"), System.Drawing.Image)
        Me.ts_btn_Liste_Nouveau.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ts_btn_Liste_Nouveau.Name = "ts_btn_Liste_Nouveau"
        Me.ts_btn_Liste_Nouveau.Size = New System.Drawing.Size(42, 22)
        Me.ts_btn_Liste_Nouveau.Text = "new"
        '
        'HelpButton
        '
        Me.HelpButton.Image = CType(resources.GetObject("ts_btn_Toutes_Licences.Image"), System.Drawing.Image)
        Me.HelpButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpButton.Name = "ts_btn_Toutes_Licences"
        Me.HelpButton.Size = New System.Drawing.Size(42, 22)
        Me.HelpButton.Text = "all"
        '
        'MailInfoButton
        '
        Me.MailInfoButton.Image = CType(resources.GetObject(""), System.Drawing.Image)
        Me.MailInfoButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MailInfoButton.Name = "btn_liste_statuts"
        Me.MailInfoButton.Size = New System.Drawing.Size(42, 22)
        Me.MailInfoButton.Text = "statuts"
        '
        'LicenceGrid
        '
        Me.LicenceGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.LicenceGrid.CaptionVisible = False
        Me.LicenceGrid.DataMember = ""
        Me.LicenceGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LicenceGrid.ExportColumnHeaders = True
        Me.LicenceGrid.ExportLinesStepMessage = "Write line: {0}Lines"
        Me.LicenceGrid.ExportStartStepMessage = "Start export"
        Me.LicenceGrid.ExportWriteStepMessage = "Write data"
        Me.LicenceGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.LicenceGrid.Location = New System.Drawing.Point(0, 125)
        Me.LicenceGrid.Name = "vsg_Liste"
        Me.LicenceGrid.PreferredColumnWidth = 50
        Me.LicenceGrid.PreferredRowHeight = 15
        Me.LicenceGrid.ReadOnly = True
        Me.LicenceGrid.RowHeadersVisible = False
        Me.LicenceGrid.RowSelectionEnabled = False
        Me.LicenceGrid.Size = New System.Drawing.Size(835, 377)
        Me.LicenceGrid.TabIndex = 3
        '
        'StatusBar
        '
        Me.StatusBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.StatusMessageLabel, Me.VersionLabel})
        Me.StatusBar.Location = New System.Drawing.Point(0, 480)
        Me.StatusBar.Name = "ssb_Mode_Travail"
        Me.StatusBar.Size = New System.Drawing.Size(835, 22)
        Me.StatusBar.TabIndex = 5
        '
        'StatusLabel
        '
        Me.StatusLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.StatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.StatusLabel.MergeAction = System.Windows.Forms.MergeAction.Remove
        Me.StatusLabel.Name = "pic_Maj"
        Me.StatusLabel.Size = New System.Drawing.Size(789, 17)
        Me.StatusLabel.Spring = True
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusMessageLabel
        '
        Me.StatusMessageLabel.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.StatusMessageLabel.Name = "lblInfos_Base_Licences_Path"
        Me.StatusMessageLabel.Size = New System.Drawing.Size(0, 17)
        '
        'VersionLabel
        '
        Me.VersionLabel.Name = "lblVersion"
        Me.VersionLabel.Size = New System.Drawing.Size(0, 17)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(835, 502)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.LicenceGrid)
        Me.Controls.Add(Me.ts_bar_Liste)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.MainMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Volume Licence Admin"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        Me.BottomPanel.ResumeLayout(False)
        Me.ts_bar_Liste.ResumeLayout(False)
        Me.ts_bar_Liste.PerformLayout()
        CType(Me.LicenceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Friend WithEvents ListMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents QuitMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserGuideMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Protected WithEvents BottomPanel As System.Windows.Forms.Panel
    Protected WithEvents btn_Fermer As System.Windows.Forms.Button
    Protected WithEvents ts_bar_Liste As System.Windows.Forms.ToolStrip
    Friend WithEvents ModifyButton As System.Windows.Forms.ToolStripButton
    Protected WithEvents ts_btn_Liste_Nouveau As System.Windows.Forms.ToolStripButton
    Friend WithEvents LicenceGrid As CalreVo.Controls.VSDataGrid
    Friend WithEvents PathTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents ConfigureMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents MailMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MailInfoButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusMessageLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents VersionLabel As System.Windows.Forms.ToolStripStatusLabel

End Class
