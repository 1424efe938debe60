''' <summary>
''' Draws one palette entry as a fixed 24 by 24 item that shows no text or image. Painting replaces
''' the base drawing entirely and fills a square inset by 2 pixels on each side (20 by 20) with
''' ItemColor. The button reads ItemColor when the item is clicked.
''' </summary>
Public Class VSToolStripColorPickerItem
    Inherits System.Windows.Forms.ToolStripMenuItem

        Private _ItemColor As Color

        Public Property ItemColor() As Color
            Get
                Return _ItemColor
            End Get
            Set(ByVal value As Color)
                _ItemColor = value
            End Set
        End Property

        Public Sub New(ByVal p_color As Color)
            Me.ItemColor = p_color
            Me.Width = 24
            Me.Height = 24
            Me.AutoSize = False
            Me.DisplayStyle = ToolStripItemDisplayStyle.None
        End Sub

        Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
            Dim l_brush As New SolidBrush(_ItemColor)
            pe.Graphics.FillRectangle(l_brush, New Rectangle(2, 2, Me.Width - 4, Me.Height - 4))
            l_brush.Dispose()
        End Sub

End Class
