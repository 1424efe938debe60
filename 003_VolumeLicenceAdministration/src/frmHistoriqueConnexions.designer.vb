Imports CalreVo
Imports CalreVo.Controls
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmHistoriqueConnexions
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHistoriqueConnexions))
        Me.HistoryGrid = New CalreVo.Controls.VSDataGrid()
        Me.FilterBar = New CalreVo.Controls.VSDataGridFilterBar()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.CountLabel = New System.Windows.Forms.Label()
        Me.PurgeButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.HeaderPanel = New System.Windows.Forms.Panel()
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.ExportButton = New System.Windows.Forms.Button()
        CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.HeaderPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'HistoryGrid
        '
        Me.HistoryGrid.ExportStartStepMessage = "Initialisation de l’export..."
        Me.HistoryGrid.ExportWriteStepMessage = "Ecriture de la ligne [{0}/{1}]..."
        Me.HistoryGrid.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.HistoryGrid.Location = New System.Drawing.Point(0, 61)
        Me.HistoryGrid.Name = "vsdgrdHistoriqueConnexions"
        Me.HistoryGrid.BackgroundColor = System.Drawing.Color.White
        Me.HistoryGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.HistoryGrid.CaptionVisible = False
        Me.HistoryGrid.DataMember = ""
        Me.HistoryGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HistoryGrid.ExportColumnHeaders = True
        Me.HistoryGrid.ExportLinesStepMessage = "Ecriture des lignes..."
        Me.HistoryGrid.PreferredColumnWidth = 50
        Me.HistoryGrid.PreferredRowHeight = 15
        Me.HistoryGrid.ReadOnly = True
        Me.HistoryGrid.Size = New System.Drawing.Size(814, 225)
        Me.HistoryGrid.TabIndex = 17
        '
        'FilterBar
        '
        Me.FilterBar.BackColor = System.Drawing.Color.LightSkyBlue
        Me.FilterBar.BtnBackColor = System.Drawing.Color.LightSkyBlue
        Me.FilterBar.BtnVisible = False
        Me.FilterBar.Cursor = System.Windows.Forms.Cursors.Default
        Me.FilterBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterBar.ImeMode = System.Windows.Forms.ImeMode.[NoControl]
        Me.FilterBar.Location = New System.Drawing.Point(0, 31)
        Me.FilterBar.Name = "vsdfltrbarHistoriqueConnexions"
        Me.FilterBar.Size = New System.Drawing.Size(814, 30)
        Me.FilterBar.TabIndex = 19
        '
        'BottomPanel
        '
        Me.BottomPanel.Controls.Add(Me.CountLabel)
        Me.BottomPanel.Controls.Add(Me.PurgeButton)
        Me.BottomPanel.Controls.Add(Me.CloseButton)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 286)
        Me.BottomPanel.Name = "pnlPied"
        Me.BottomPanel.Size = New System.Drawing.Size(814, 32)
        Me.BottomPanel.TabIndex = 20
        '
        'CountLabel
        '
        Me.CountLabel.AutoSize = True
        Me.CountLabel.Location = New System.Drawing.Point(10, 9)
        Me.CountLabel.Name = "lblNombre_Lignes"
        Me.CountLabel.Size = New System.Drawing.Size(22, 13)
        Me.CountLabel.TabIndex = 12
        Me.CountLabel.Text = "({0})"
        '
        'PurgeButton
        '
        Me.PurgeButton.Location = New System.Drawing.Point(113, 4)
        Me.PurgeButton.Name = "btnPurger_Fichier"
        Me.PurgeButton.Size = New System.Drawing.Size(137, 23)
        Me.PurgeButton.TabIndex = 11
        Me.PurgeButton.Text = "Purger le fichier"
        Me.PurgeButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(727, 4)
        Me.CloseButton.Name = "btnFermer"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 0
        Me.CloseButton.Text = "Fermer"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Controls.Add(Me.CaptionLabel)
        Me.HeaderPanel.Controls.Add(Me.ExportButton)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.Name = "pnlEntete"
        Me.HeaderPanel.Size = New System.Drawing.Size(814, 31)
        Me.HeaderPanel.TabIndex = 21
        '
        'CaptionLabel
        '
        Me.CaptionLabel.AutoSize = True
        Me.CaptionLabel.Location = New System.Drawing.Point(8, 10)
        Me.CaptionLabel.Name = "lblDescriptif"
        Me.CaptionLabel.Size = New System.Drawing.Size(39, 13)
        Me.CaptionLabel.TabIndex = 17
        Me.CaptionLabel.Text = "Label1"
        '
        'ExportButton
        '
        Me.ExportButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExportButton.Image = CType(resources.GetObject("btnExporter.Image"), System.Drawing.Image)
        Me.ExportButton.Location = New System.Drawing.Point(770, 3)
        Me.ExportButton.Name = "btnExporter"
        Me.ExportButton.Size = New System.Drawing.Size(32, 24)
        Me.ExportButton.TabIndex = 16
        Me.ExportButton.UseVisualStyleBackColor = True
        '
        'frmHistoriqueConnexions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(814, 318)
        Me.Controls.Add(Me.HistoryGrid)
        Me.Controls.Add(Me.FilterBar)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "frmHistoriqueConnexions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmHistoriqueConnexions"
        CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.BottomPanel.PerformLayout()
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HistoryGrid As CalreVo.Controls.VSDataGrid
    Friend WithEvents FilterBar As CalreVo.Controls.VSDataGridFilterBar
    Friend WithEvents BottomPanel As System.Windows.Forms.Panel
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents HeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents ExportButton As System.Windows.Forms.Button
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents CountLabel As System.Windows.Forms.Label
    Friend WithEvents PurgeButton As System.Windows.Forms.Button
End Class
