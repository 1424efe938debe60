<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPopUp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPopUp))
        Me.MessageLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.MessageGroup = New System.Windows.Forms.GroupBox()
        Me.CloseIcon = New System.Windows.Forms.PictureBox()
        Me.WarningIcon = New System.Windows.Forms.PictureBox()
        Me.IconImages = New System.Windows.Forms.ImageList(Me.components)
        Me.MessageGroup.SuspendLayout()
        CType(Me.CloseIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WarningIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MessageLabel
        '
        Me.MessageLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MessageLabel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MessageLabel.Location = New System.Drawing.Point(12, 19)
        Me.MessageLabel.Name = "lblTitre"
        Me.MessageLabel.Size = New System.Drawing.Size(517, 14)
        Me.MessageLabel.TabIndex = 12
        Me.MessageLabel.Text = ""
        Me.MessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TitleLabel
        '
        Me.TitleLabel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TitleLabel.Font = New System.Drawing.Font("Arial", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(27, 4)
        Me.TitleLabel.Name = "lblVersion"
        Me.TitleLabel.Size = New System.Drawing.Size(505, 18)
        Me.TitleLabel.TabIndex = 11
        Me.TitleLabel.Text = ""
        Me.TitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MessageGroup
        '
        Me.MessageGroup.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.MessageGroup.Controls.Add(Me.MessageLabel)
        Me.MessageGroup.Location = New System.Drawing.Point(9, 25)
        Me.MessageGroup.Name = "gprPopUp"
        Me.MessageGroup.Padding = New System.Windows.Forms.Padding(12, 6, 12, 12)
        Me.MessageGroup.Size = New System.Drawing.Size(541, 45)
        Me.MessageGroup.TabIndex = 14
        Me.MessageGroup.TabStop = False
        '
        'CloseIcon
        '
        Me.CloseIcon.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.CloseIcon.Image = CType(resources.GetObject("pic16_x.Image"), System.Drawing.Image)
        Me.CloseIcon.Location = New System.Drawing.Point(542, 5)
        Me.CloseIcon.Name = "pic16_x"
        Me.CloseIcon.Size = New System.Drawing.Size(16, 16)
        Me.CloseIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.CloseIcon.TabIndex = 15
        Me.CloseIcon.TabStop = False
        '
        'WarningIcon
        '
        Me.WarningIcon.Image = CType(resources.GetObject("picClose.Image"), System.Drawing.Image)
        Me.WarningIcon.Location = New System.Drawing.Point(5, 5)
        Me.WarningIcon.Name = "picClose"
        Me.WarningIcon.Size = New System.Drawing.Size(16, 16)
        Me.WarningIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.WarningIcon.TabIndex = 16
        Me.WarningIcon.TabStop = False
        '
        'IconImages
        '
        Me.IconImages.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconImages.TransparentColor = System.Drawing.Color.Transparent
        Me.IconImages.Images.SetKeyName(0, "ID.ico")
        Me.IconImages.Images.SetKeyName(1, "dialog.gif")
        '
        'frmPopUp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LemonChiffon
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(562, 78)
        Me.ControlBox = False
        Me.Controls.Add(Me.WarningIcon)
        Me.Controls.Add(Me.CloseIcon)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.MessageGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPopUp"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.MessageGroup.ResumeLayout(False)
        CType(Me.CloseIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WarningIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents MessageGroup As System.Windows.Forms.GroupBox
    Friend WithEvents CloseIcon As System.Windows.Forms.PictureBox
    Friend WithEvents WarningIcon As System.Windows.Forms.PictureBox
    Friend WithEvents IconImages As System.Windows.Forms.ImageList
End Class
