''' <summary>
''' One of the two clickable areas of a VSToolStripAreaMenuItem. Draw recomputes all bounds on every
''' paint, so Bounds only holds a usable hit-test rectangle after the item has been painted once.
''' </summary>
Public Class VSToolStripArea
    Private _Parent As VSToolStripAreaMenuItem
    Private _Index As Integer
    Private _Text As String
    Private _Image As Image
    Private _Bounds As Rectangle
    Private _TextBounds As Rectangle
    Private _ImageBounds As Rectangle
    Private _Font As Font
    Private _Format As StringFormat

    ''' <summary>
    ''' Area p_Index of the menu item p_Parent. It takes the item's font, and its text is drawn
    ''' on one line, left aligned and vertically centred.
    ''' </summary>
    Public Sub New(ByVal p_Parent As VSToolStripAreaMenuItem, ByVal p_Index As Integer)
        _Parent = p_Parent
        _Index = p_Index
        _Text = ""
        _Font = p_Parent.Font
        _Format = New StringFormat()
        _Format.Alignment = StringAlignment.Near
        _Format.LineAlignment = StringAlignment.Center
        _Format.FormatFlags = StringFormatFlags.NoWrap
    End Sub

    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal p_value As Image)
            _Image = p_value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal p_value As String)
            _Text = p_value
        End Set
    End Property

    Public Property Bounds() As Rectangle
        Get
            Return _Bounds
        End Get
        Set(ByVal p_value As Rectangle)
            _Bounds = p_value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal p_value As Font)
            _Font = p_value
        End Set
    End Property

    ''' <summary>
    ''' Lays out right to left within p_ItemSize: image first, then text, then the area rectangle.
    ''' Example: size 200x22, no image, MaxTextWidth 50: image 20x20 at (176,1), text X=119 width
    ''' 54, bounds X=117 width 81 height 20.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal p_ItemSize As Size)
        Dim l_TextBrush As New SolidBrush(Color.Black)
        Dim l_FillBrush As SolidBrush
        Dim l_RectPen As Pen = Nothing
        Dim l_ImageSize As Size

        l_FillBrush = Nothing

        ' Without an image, a square two pixels smaller than the item height is reserved and
        ' outlined, so the text still lines up with an area that has an image.
        If _Image Is Nothing Then
            l_ImageSize = New Size(p_ItemSize.Height - 2, p_ItemSize.Height - 2)
        Else
            l_ImageSize = _Image.Size
        End If

        ' Image on the right
        _ImageBounds.X = p_ItemSize.Width - l_ImageSize.Width - 4
        _ImageBounds.Y = (p_ItemSize.Height - l_ImageSize.Height) \ 2
        _ImageBounds.Width = l_ImageSize.Width
        _ImageBounds.Height = l_ImageSize.Height

        ' Text is placed to the left
        _TextBounds.X = _ImageBounds.X - _Parent.MaxTextWidth - 7
        _TextBounds.Y = (p_ItemSize.Height - _Parent.MaxTextHeight) \ 2
        _TextBounds.Width = _Parent.MaxTextWidth + 4
        _TextBounds.Height = _Parent.MaxTextHeight

        ' Define the area rectangle bounds
        _Bounds.X = _TextBounds.X - 2
        _Bounds.Y = 0
        _Bounds.Width = p_ItemSize.Width - _Bounds.X - 2
        _Bounds.Height = p_ItemSize.Height - 2

        ' When checked, the chosen area (AreaIndex) is highlighted and outlined in black. When
        ' unchecked, only the default area gets a tint.
        If _Parent.Checked Then
            If _Index = _Parent.AreaIndex Then
                ' The area fills a part of the rectangle area if it is selected
                l_FillBrush = New SolidBrush(Color.FromArgb(255, 192, 111))
                g.FillRectangle(l_FillBrush, _Bounds)

                l_RectPen = New Pen(Color.Black, 1)
                g.DrawRectangle(l_RectPen, _Bounds)

                l_FillBrush.Dispose()
                l_RectPen.Dispose()
            Else
                l_RectPen = New Pen(Color.LightGray, 1)
                g.DrawRectangle(l_RectPen, _Bounds)
                l_RectPen.Dispose()
            End If
        Else
            If _Index = _Parent.DefaultIndex Then
                ' The area fills a part of the rectangle area if it is the default area
                l_FillBrush = New SolidBrush(Color.Bisque)
                g.FillRectangle(l_FillBrush, _Bounds)
                l_FillBrush.Dispose()
            End If

            ' The area has also a bound
            l_RectPen = New Pen(Color.LightGray, 1)
            g.DrawRectangle(l_RectPen, _Bounds)
            l_RectPen.Dispose()
        End If

        ' Draws the text
        g.DrawString(_Text, _Font, l_TextBrush, _TextBounds, _Format)

        ' Draws the image
        If _Image Is Nothing Then
            l_RectPen = New Pen(Color.Black, 1)
            g.DrawRectangle(l_RectPen, _ImageBounds)
            l_RectPen.Dispose()
        Else
            g.DrawImage(_Image, _ImageBounds)
        End If

        l_TextBrush.Dispose()
    End Sub

End Class
