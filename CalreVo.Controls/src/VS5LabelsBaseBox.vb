''' <summary>
''' A framed box holding up to five text lines (Item(0) to Item(4)), drawn on a Graphics. It is
''' the base of the diagram boxes and serves as the label box of the diagram links.
''' </summary>
Public Class VS5LabelsBaseBox

    ''' <summary>
    ''' Five slots, indexed 0 to 4. The constructor and the Item setter put "" in place of Nothing,
    ''' so Draw never passes Nothing to DrawString.
    ''' </summary>
    Private _Label(4) As String
    ''' <summary>
    ''' X, Y, Width and Height edit this field's members in place, which works because _Rect is a
    ''' field and not a property copy.
    ''' </summary>
    Private _Rect As Rectangle
    Private _Selected As Boolean
    Private _BackColor As Color = SystemColors.Window
    Private _BorderColor As Color = Color.Black
    Private _ForeColor As Color = SystemColors.WindowText
    Private _ContainerBackColor As Color = SystemColors.Control
    Private _Font As Font = SystemFonts.DefaultFont
    ''' <summary>
    ''' Draw clamps this to 0 through 5, so out-of-range values are allowed here.
    ''' </summary>
    Private _TextLines As Integer = 1
    Private _TextAlignment As StringAlignment = StringAlignment.Near
    Private _LeftMargin As Integer = 2

    Public Sub New()
        For i As Integer = 0 To _Label.Length - 1
            _Label(i) = ""
        Next
    End Sub

    ''' <summary>
    ''' Text of line index (0 to 4).
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As String
        Get
            Return _Label(index)
        End Get
        Set(ByVal Value As String)
            ' An index outside 0 to 4 throws IndexOutOfRangeException from the array.
            If Value Is Nothing Then Value = ""
            _Label(index) = Value
        End Set
    End Property

    Public Property Rect() As Rectangle
        Get
            Return _Rect
        End Get
        Set(ByVal Value As Rectangle)
            _Rect = Value
        End Set
    End Property

    Public Property X() As Integer
        Get
            Return _Rect.X
        End Get
        Set(ByVal Value As Integer)
            _Rect.X = Value
        End Set
    End Property

    Public Property Y() As Integer
        Get
            Return _Rect.Y
        End Get
        Set(ByVal Value As Integer)
            _Rect.Y = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return _Rect.Width
        End Get
        Set(ByVal Value As Integer)
            _Rect.Width = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return _Rect.Height
        End Get
        Set(ByVal Value As Integer)
            _Rect.Height = Value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal Value As Boolean)
            _Selected = Value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal Value As Color)
            _BackColor = Value
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return _ForeColor
        End Get
        Set(ByVal Value As Color)
            _ForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Colour of the surface the box is drawn on; it fills the rounded corners.
    ''' </summary>
    Public Property ContainerBackColor() As Color
        Get
            Return _ContainerBackColor
        End Get
        Set(ByVal Value As Color)
            _ContainerBackColor = Value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            _Font = Value
        End Set
    End Property

    ''' <summary>
    ''' Number of lines drawn, from Item(0); at most 5.
    ''' </summary>
    Public Property TextLines() As Integer
        Get
            Return _TextLines
        End Get
        Set(ByVal Value As Integer)
            _TextLines = Value
        End Set
    End Property

    Public Property TextAlignment() As StringAlignment
        Get
            Return _TextAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _TextAlignment = Value
        End Set
    End Property

    Public Property LeftMargin() As Integer
        Get
            Return _LeftMargin
        End Get
        Set(ByVal Value As Integer)
            _LeftMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Draws the box: rounded frame filled with BackColor (Highlight when selected), then one
    ''' text line per label, each Font.Height + 2 pixels high.
    ''' </summary>
    Public Overridable Sub Draw(ByVal g As Graphics)
        ' A zero or negative size draws nothing, not even the container fill.
        If _Rect.Width <= 0 OrElse _Rect.Height <= 0 Then Exit Sub

        Dim backColor As Color = _BackColor
        Dim foreColor As Color = _ForeColor
        ' Selection swaps the fill and text to the system highlight colours; the border keeps
        ' _BorderColor.
        If _Selected Then
            backColor = SystemColors.Highlight
            foreColor = SystemColors.HighlightText
        End If

        ' The whole rectangle is painted first so the corners left outside the rounded path show
        ' the surface colour rather than whatever was drawn there before.
        Using containerBrush As New SolidBrush(_ContainerBackColor)
            g.FillRectangle(containerBrush, _Rect)
        End Using

        ' One pixel narrower and shorter, so the outline's right and bottom edges stay inside
        ' _Rect. A 100x40 box gives a 99x39 frame.
        Dim frame As New Rectangle(_Rect.X, _Rect.Y, _Rect.Width - 1, _Rect.Height - 1)
        Using path As Drawing2D.GraphicsPath = f_RoundedPath(frame, 3)
            Using backBrush As New SolidBrush(backColor)
                g.FillPath(backBrush, path)
            End Using
            Using borderPen As New Pen(_BorderColor)
                g.DrawPath(borderPen, path)
            End Using
        End Using

        Dim lineHeight As Integer = _Font.Height + 2
        ' Clamps the count: TextLines 7 draws 5 lines and -1 draws none.
        Dim lines As Integer = Math.Min(Math.Max(_TextLines, 0), _Label.Length)
        Using textFormat As New StringFormat()
            textFormat.Alignment = _TextAlignment
            textFormat.LineAlignment = StringAlignment.Center
            ' Together with NoWrap, long text stays on one line and ends in an ellipsis.
            textFormat.Trimming = StringTrimming.EllipsisCharacter
            textFormat.FormatFlags = StringFormatFlags.NoWrap
            Using textBrush As New SolidBrush(foreColor)
                For i As Integer = 0 To lines - 1
                    ' The text area is the box width minus the left margin and a 2-pixel right
                    ' gap, centred vertically within its line slot.
                    Dim lineRect As New RectangleF(_Rect.X + _LeftMargin, _Rect.Y + 2 + i * lineHeight, _
                                                   _Rect.Width - _LeftMargin - 2, lineHeight)
                    g.DrawString(_Label(i), _Font, textBrush, lineRect, textFormat)
                Next
            End Using
        End Using
    End Sub

    Private Function f_RoundedPath(ByVal r As Rectangle, ByVal radius As Integer) As Drawing2D.GraphicsPath
        Dim path As New Drawing2D.GraphicsPath()
        Dim d As Integer = radius * 2
        ' With radius 3, d is 6, so a frame 6 pixels or less in either dimension gets square
        ' corners.
        If r.Width <= d OrElse r.Height <= d Then
            path.AddRectangle(r)
            Return path
        End If
        ' The four corner arcs start at 180, 270, 0 and 90 degrees, each sweeping 90, going
        ' clockwise from top-left. GraphicsPath joins consecutive arcs with straight edges, and
        ' CloseFigure adds the left edge.
        path.AddArc(r.X, r.Y, d, d, 180, 90)
        path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
        path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
        path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
        path.CloseFigure()
        Return path
    End Function

End Class
