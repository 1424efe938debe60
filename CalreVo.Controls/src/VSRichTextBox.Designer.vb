Partial Class VSRichTextBox

#Region " Composants "
    Friend WithEvents cms_Edit As System.Windows.Forms.ContextMenuStrip
#End Region

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private Sub InitializeComponent()
        Me.cms_Edit = New System.Windows.Forms.ContextMenuStrip()

        Me.ContextMenuStrip = Me.cms_Edit

        MyBase.AllowDrop = True
    End Sub

End Class
