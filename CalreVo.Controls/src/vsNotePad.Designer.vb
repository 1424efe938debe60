<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VSNotePad
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VSNotePad))
        Me.ts_NotePad = New System.Windows.Forms.ToolStrip
        Me.sep_5 = New System.Windows.Forms.ToolStripSeparator
        Me.btn_Bullet = New System.Windows.Forms.ToolStripButton
        Me.sep_4 = New System.Windows.Forms.ToolStripSeparator
        Me.btn_ForeColor = New VSToolStripColorPickerButton
        Me.btn_BackColor = New VSToolStripColorPickerButton
        Me.sep_3 = New System.Windows.Forms.ToolStripSeparator
        Me.btn_Underline = New System.Windows.Forms.ToolStripButton
        Me.btn_Italic = New System.Windows.Forms.ToolStripButton
        Me.btn_Bold = New System.Windows.Forms.ToolStripButton
        Me.sep_2 = New System.Windows.Forms.ToolStripSeparator
        Me.cbo_Style = New System.Windows.Forms.ToolStripDropDownButton
        Me.item_Style0 = New System.Windows.Forms.ToolStripMenuItem
        Me.item_Style1 = New System.Windows.Forms.ToolStripMenuItem
        Me.item_Style2 = New System.Windows.Forms.ToolStripMenuItem
        Me.sep_1 = New System.Windows.Forms.ToolStripSeparator
        Me.btn_Delete = New System.Windows.Forms.ToolStripButton
        Me.btn_Paste = New System.Windows.Forms.ToolStripButton
        Me.btn_Copy = New System.Windows.Forms.ToolStripButton
        Me.btn_Cut = New System.Windows.Forms.ToolStripButton
        Me.sep_0 = New System.Windows.Forms.ToolStripSeparator
        Me.pan_Box = New System.Windows.Forms.Panel
        Me.VsRichTextBox1 = New VSRichTextBox
        Me.pan_ts = New System.Windows.Forms.Panel
        Me.lbl_ToolBar = New System.Windows.Forms.Label
        Me.btn_InsertLink = New System.Windows.Forms.ToolStripButton
        Me.ts_NotePad.SuspendLayout()
        Me.pan_Box.SuspendLayout()
        Me.pan_ts.SuspendLayout()
        Me.SuspendLayout()
        '
        'ts_NotePad
        '
        Me.ts_NotePad.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ts_NotePad.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btn_InsertLink, Me.sep_5, Me.btn_Bullet, Me.sep_4, Me.btn_ForeColor, Me.btn_BackColor, Me.sep_3, Me.btn_Underline, Me.btn_Italic, Me.btn_Bold, Me.sep_2, Me.cbo_Style, Me.sep_1, Me.btn_Delete, Me.btn_Paste, Me.btn_Copy, Me.btn_Cut, Me.sep_0})
        Me.ts_NotePad.Location = New System.Drawing.Point(0, 0)
        Me.ts_NotePad.Name = "ts_NotePad"
        Me.ts_NotePad.Size = New System.Drawing.Size(457, 25)
        Me.ts_NotePad.TabIndex = 1
        '
        'sep_5
        '
        Me.sep_5.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.sep_5.Name = "sep_5"
        Me.sep_5.Size = New System.Drawing.Size(6, 25)
        '
        'btn_Bullet
        '
        Me.btn_Bullet.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Bullet.AutoToolTip = False
        Me.btn_Bullet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Bullet.Image = CType(resources.GetObject("btn_Bullet.Image"), System.Drawing.Image)
        Me.btn_Bullet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Bullet.Name = "btn_Bullet"
        Me.btn_Bullet.Size = New System.Drawing.Size(23, 22)
        '
        'sep_4
        '
        Me.sep_4.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.sep_4.Name = "sep_4"
        Me.sep_4.Size = New System.Drawing.Size(6, 25)
        '
        'btn_ForeColor
        '
        Me.btn_ForeColor.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_ForeColor.AutoToolTip = False
        Me.btn_ForeColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_ForeColor.Image = CType(resources.GetObject("btn_ForeColor.Image"), System.Drawing.Image)
        Me.btn_ForeColor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_ForeColor.IsHorizontal = True
        Me.btn_ForeColor.Name = "btn_ForeColor"
        Me.btn_ForeColor.RowCount = 2
        Me.btn_ForeColor.Size = New System.Drawing.Size(29, 22)
        '
        'btn_BackColor
        '
        Me.btn_BackColor.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_BackColor.AutoToolTip = False
        Me.btn_BackColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_BackColor.Image = CType(resources.GetObject("btn_BackColor.Image"), System.Drawing.Image)
        Me.btn_BackColor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_BackColor.IsHorizontal = True
        Me.btn_BackColor.Name = "btn_BackColor"
        Me.btn_BackColor.RowCount = 2
        Me.btn_BackColor.Size = New System.Drawing.Size(29, 22)
        '
        'sep_3
        '
        Me.sep_3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.sep_3.Name = "sep_3"
        Me.sep_3.Size = New System.Drawing.Size(6, 25)
        '
        'btn_Underline
        '
        Me.btn_Underline.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Underline.AutoToolTip = False
        Me.btn_Underline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_Underline.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Underline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Underline.Name = "btn_Underline"
        Me.btn_Underline.Size = New System.Drawing.Size(23, 22)
        Me.btn_Underline.Text = "S"
        '
        'btn_Italic
        '
        Me.btn_Italic.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Italic.AutoToolTip = False
        Me.btn_Italic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_Italic.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Italic.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Italic.Name = "btn_Italic"
        Me.btn_Italic.Size = New System.Drawing.Size(23, 22)
        Me.btn_Italic.Text = "I"
        '
        'btn_Bold
        '
        Me.btn_Bold.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Bold.AutoToolTip = False
        Me.btn_Bold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn_Bold.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Bold.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Bold.Name = "btn_Bold"
        Me.btn_Bold.Size = New System.Drawing.Size(24, 22)
        Me.btn_Bold.Text = "G"
        '
        'sep_2
        '
        Me.sep_2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.sep_2.Name = "sep_2"
        Me.sep_2.Size = New System.Drawing.Size(6, 25)
        '
        'cbo_Style
        '
        Me.cbo_Style.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cbo_Style.AutoToolTip = False
        Me.cbo_Style.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cbo_Style.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.item_Style0, Me.item_Style1, Me.item_Style2})
        Me.cbo_Style.Image = CType(resources.GetObject("cbo_Style.Image"), System.Drawing.Image)
        Me.cbo_Style.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cbo_Style.Name = "cbo_Style"
        Me.cbo_Style.Size = New System.Drawing.Size(45, 22)
        Me.cbo_Style.Text = "Style"
        '
        'item_Style0
        '
        Me.item_Style0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.item_Style0.Name = "item_Style0"
        Me.item_Style0.Size = New System.Drawing.Size(127, 24)
        Me.item_Style0.Text = "Normal"
        '
        'item_Style1
        '
        Me.item_Style1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.item_Style1.Name = "item_Style1"
        Me.item_Style1.Size = New System.Drawing.Size(127, 24)
        Me.item_Style1.Text = "Titre 1"
        '
        'item_Style2
        '
        Me.item_Style2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.item_Style2.Name = "item_Style2"
        Me.item_Style2.Size = New System.Drawing.Size(127, 24)
        Me.item_Style2.Text = "Titre 2"
        '
        'sep_1
        '
        Me.sep_1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.sep_1.Name = "sep_1"
        Me.sep_1.Size = New System.Drawing.Size(6, 25)
        '
        'btn_Delete
        '
        Me.btn_Delete.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Delete.AutoToolTip = False
        Me.btn_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Delete.Image = CType(resources.GetObject("btn_Delete.Image"), System.Drawing.Image)
        Me.btn_Delete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Delete.Name = "btn_Delete"
        Me.btn_Delete.Size = New System.Drawing.Size(23, 22)
        '
        'btn_Paste
        '
        Me.btn_Paste.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Paste.AutoToolTip = False
        Me.btn_Paste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Paste.Image = CType(resources.GetObject("btn_Paste.Image"), System.Drawing.Image)
        Me.btn_Paste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Paste.Name = "btn_Paste"
        Me.btn_Paste.Size = New System.Drawing.Size(23, 22)
        '
        'btn_Copy
        '
        Me.btn_Copy.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Copy.AutoToolTip = False
        Me.btn_Copy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Copy.Image = CType(resources.GetObject("btn_Copy.Image"), System.Drawing.Image)
        Me.btn_Copy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Copy.Name = "btn_Copy"
        Me.btn_Copy.Size = New System.Drawing.Size(23, 22)
        '
        'btn_Cut
        '
        Me.btn_Cut.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_Cut.AutoToolTip = False
        Me.btn_Cut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_Cut.Image = CType(resources.GetObject("btn_Cut.Image"), System.Drawing.Image)
        Me.btn_Cut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_Cut.Name = "btn_Cut"
        Me.btn_Cut.Size = New System.Drawing.Size(23, 22)
        '
        'sep_0
        '
        Me.sep_0.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.sep_0.Name = "sep_0"
        Me.sep_0.Size = New System.Drawing.Size(6, 25)
        '
        'pan_Box
        '
        Me.pan_Box.Controls.Add(Me.VsRichTextBox1)
        Me.pan_Box.Controls.Add(Me.pan_ts)
        Me.pan_Box.Location = New System.Drawing.Point(14, 15)
        Me.pan_Box.Margin = New System.Windows.Forms.Padding(0)
        Me.pan_Box.Name = "pan_Box"
        Me.pan_Box.Size = New System.Drawing.Size(457, 180)
        Me.pan_Box.TabIndex = 2
        '
        'VsRichTextBox1
        '
        Me.VsRichTextBox1.AcceptsTab = True
        Me.VsRichTextBox1.AllowDrop = True
        Me.VsRichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VsRichTextBox1.EnableAutoDragDrop = True
        Me.VsRichTextBox1.Location = New System.Drawing.Point(0, 25)
        Me.VsRichTextBox1.Name = "VsRichTextBox1"
        Me.VsRichTextBox1.Size = New System.Drawing.Size(457, 155)
        Me.VsRichTextBox1.TabIndex = 0
        Me.VsRichTextBox1.Text = ""
        '
        'pan_ts
        '
        Me.pan_ts.Controls.Add(Me.lbl_ToolBar)
        Me.pan_ts.Controls.Add(Me.ts_NotePad)
        Me.pan_ts.Dock = System.Windows.Forms.DockStyle.Top
        Me.pan_ts.Location = New System.Drawing.Point(0, 0)
        Me.pan_ts.Name = "pan_ts"
        Me.pan_ts.Size = New System.Drawing.Size(457, 25)
        Me.pan_ts.TabIndex = 2
        '
        'lbl_ToolBar
        '
        Me.lbl_ToolBar.AutoSize = True
        Me.lbl_ToolBar.Location = New System.Drawing.Point(5, 7)
        Me.lbl_ToolBar.Name = "lbl_ToolBar"
        Me.lbl_ToolBar.Size = New System.Drawing.Size(35, 13)
        Me.lbl_ToolBar.TabIndex = 3
        Me.lbl_ToolBar.Text = "Notes"
        '
        'btn_InsertLink
        '
        Me.btn_InsertLink.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btn_InsertLink.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btn_InsertLink.Image = CType(resources.GetObject("btn_InsertLink.Image"), System.Drawing.Image)
        Me.btn_InsertLink.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn_InsertLink.Name = "btn_InsertLink"
        Me.btn_InsertLink.Size = New System.Drawing.Size(23, 22)
        '
        'VSNotePad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pan_Box)
        Me.Name = "VSNotePad"
        Me.Size = New System.Drawing.Size(545, 258)
        Me.ts_NotePad.ResumeLayout(False)
        Me.ts_NotePad.PerformLayout()
        Me.pan_Box.ResumeLayout(False)
        Me.pan_ts.ResumeLayout(False)
        Me.pan_ts.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_Copy As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Paste As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Delete As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep_1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbo_Style As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents sep_2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btn_Bold As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Italic As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_Underline As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep_3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btn_Bullet As System.Windows.Forms.ToolStripButton
    Friend WithEvents sep_4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents item_Style0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents item_Style1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents item_Style2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btn_Cut As System.Windows.Forms.ToolStripButton
    Friend WithEvents btn_ForeColor As VSToolStripColorPickerButton
    Friend WithEvents btn_BackColor As VSToolStripColorPickerButton
    Public WithEvents VsRichTextBox1 As CalreVo.Controls.VSRichTextBox
    Public WithEvents ts_NotePad As System.Windows.Forms.ToolStrip
    Friend WithEvents sep_0 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents pan_Box As System.Windows.Forms.Panel
    Friend WithEvents pan_ts As System.Windows.Forms.Panel
    Friend WithEvents lbl_ToolBar As System.Windows.Forms.Label
    Friend WithEvents sep_5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btn_InsertLink As System.Windows.Forms.ToolStripButton
End Class
