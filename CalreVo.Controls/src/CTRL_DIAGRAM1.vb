' Models the boxes and links of a diagram drawn by a VSDiagram1, plus the event data raised when
' one of them is clicked. A VSDiagramBox counts its attached links; when drawn, it compares those
' counts with its link limits and, if slots remain free, adds dotted arrow stubs above or below
' itself. A VSDiagramLink holds end anchors, break points and an inner label box; its Draw paints
' the line, then the label and an optional image over it, and Contains hit-tests click areas and
' the label. Both read layout settings such as label size, arrow height, image list and stack mode
' from the owning diagram.
Option Explicit On
Imports System.Math
Imports System.Windows.Forms

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Public Class VSDiagramBox
    Inherits VS5LabelsBaseBox

    ''' <summary>
    ''' Key, Id_Box and Level are fixed by the constructor, while Id_Box_StackHeader starts at 0 and
    ''' is set later through its property.
    ''' </summary>
    Private _Key As String

    Private _Id_Box As Integer
    Private _Id_Box_StackHeader As Integer
    Private _Level As Integer

    ''' <summary>
    ''' Only the sign of _Symetry is used in this file: below zero puts the stubs near the left
    ''' edge, zero or above near the right edge.
    ''' </summary>
    Private _Symetry As Integer
    Private _LinkBreakHeight As Integer

    Private _AnchorSpacingIn As Integer
    Private _AnchorSpacingOut As Integer

    Private _LinkAnchorIn As Integer
    Private _LinkAnchorOut As Integer

    ''' <summary>
    ''' The link counters start at 0 and only grow through the Inc methods; together with the stack
    ''' counters they are subtracted from the Max values to find free link slots.
    ''' </summary>
    Private _NbLinksIn As Integer
    Private _NbLinksOut As Integer

    Private _NbStackLinksIn As Integer
    Private _NbStackLinksOut As Integer

    ''' <summary>
    ''' Upper limits for incoming and outgoing links; with the starting value 0 no slot is free, so
    ''' no stub is drawn until these are raised.
    ''' </summary>
    Private _MaxLinksIn As Integer
    Private _MaxLinksOut As Integer

    Private _LinkExternColor As Color

    Private _NbBoxesStack As Integer

    ''' <summary>
    ''' Owning diagram, asked at draw time whether a stack exists.
    ''' </summary>
    Private _Diagram As VSDiagram1

    ''' <summary>
    ''' The link counters and limits all start at 0, so a new box shows no stubs until MaxLinksIn or
    ''' MaxLinksOut is set above its counts.
    ''' </summary>
    Public Sub New(ByRef p_Diagram As VSDiagram1, ByVal p_Key As String, _
                    ByVal p_Level As Integer, ByVal p_Id_Box As Integer)
        _Diagram = p_Diagram
        _Key = p_Key
        _Id_Box = p_Id_Box
        _Id_Box_StackHeader = 0
        _Level = p_Level

        _Symetry = 0
        _LinkBreakHeight = 0
        _LinkAnchorIn = 0
        _LinkAnchorOut = 0

        _NbLinksIn = 0
        _NbLinksOut = 0
        _NbStackLinksIn = 0
        _NbStackLinksOut = 0
        _MaxLinksIn = 0
        _MaxLinksOut = 0

        _LinkExternColor = Color.Black
        _NbBoxesStack = 0
    End Sub


    Public ReadOnly Property Key() As String
        Get
            Return _Key
        End Get
    End Property

    Public ReadOnly Property Id_Box() As Integer
        Get
            Return _Id_Box
        End Get
    End Property

    Public Property Id_Box_StackHeader() As Integer
        Get
            Return _Id_Box_StackHeader
        End Get
        Set(ByVal Value As Integer)
            _Id_Box_StackHeader = Value
        End Set
    End Property


    Public ReadOnly Property NbLinksIn() As Integer
        Get
            Return _NbLinksIn
        End Get
    End Property
    Public ReadOnly Property NbLinksOut() As Integer
        Get
            Return _NbLinksOut
        End Get
    End Property

    Public ReadOnly Property NbStackLinksIn() As Integer
        Get
            Return _NbStackLinksIn
        End Get
    End Property
    Public ReadOnly Property NbStackLinksOut() As Integer
        Get
            Return _NbStackLinksOut
        End Get
    End Property

    Public ReadOnly Property NbBoxesStack() As Integer
        Get
            Return _NbBoxesStack
        End Get
    End Property

    Public Property MaxLinksIn() As Integer
        Get
            Return _MaxLinksIn
        End Get
        Set(ByVal Value As Integer)
            _MaxLinksIn = Value
        End Set
    End Property

    Public Property MaxLinksOut() As Integer
        Get
            Return _MaxLinksOut
        End Get
        Set(ByVal Value As Integer)
            _MaxLinksOut = Value
        End Set
    End Property


    Public Property Symetry() As Integer
        Get
            Return _Symetry
        End Get
        Set(ByVal Value As Integer)
            _Symetry = Value
        End Set
    End Property

    Public Property LinkBreakHeight() As Integer
        Get
            Return _LinkBreakHeight
        End Get
        Set(ByVal Value As Integer)
            _LinkBreakHeight = Value
        End Set
    End Property

    Public Property AnchorSpacingIn() As Integer
        Get
            Return _AnchorSpacingIn
        End Get
        Set(ByVal Value As Integer)
            _AnchorSpacingIn = Value
        End Set
    End Property

    Public Property AnchorSpacingOut() As Integer
        Get
            Return _AnchorSpacingOut
        End Get
        Set(ByVal Value As Integer)
            _AnchorSpacingOut = Value
        End Set
    End Property

    Public Property LinkAnchorIn() As Integer
        Get
            Return _LinkAnchorIn
        End Get
        Set(ByVal Value As Integer)
            _LinkAnchorIn = Value
        End Set
    End Property

    Public Property LinkAnchorOut() As Integer
        Get
            Return _LinkAnchorOut
        End Get
        Set(ByVal Value As Integer)
            _LinkAnchorOut = Value
        End Set
    End Property

    Public ReadOnly Property Level() As Integer
        Get
            Return _Level
        End Get
    End Property

    Public Property LinkExternColor() As color
        Get
            Return _LinkExternColor
        End Get
        Set(ByVal Value As color)
            _LinkExternColor = Value
        End Set
    End Property


    ''' <summary>
    ''' Draws up to two dotted, arrowed stubs 20 pixels long: an incoming one ending on the top edge
    ''' and an outgoing one starting at the bottom edge, each only when its direction has a free
    ''' slot.
    ''' </summary>
    Private Sub f_DrawLinkExtern_1Box(ByVal g As Graphics)
        Dim l_ArrowCap As AdjustableArrowCap
        l_ArrowCap = New AdjustableArrowCap(4, 5)

        Dim l_LinkSpaceIn As Integer
        Dim l_LinkSpaceOut As Integer
        Dim pl_NbLinkDispoIn As Integer
        Dim pl_NbLinkDispoOut As Integer

        ' Free slots are the limit minus direct links minus stack links; e.g. MaxLinksIn 3 with
        ' one link and one stack link leaves 1, so the incoming stub is drawn.
        pl_NbLinkDispoIn = _MaxLinksIn - _NbLinksIn - _NbStackLinksIn
        pl_NbLinkDispoOut = _MaxLinksOut - _NbLinksOut - _NbStackLinksOut

        ' No free slot in either direction means there is nothing to draw.
        If pl_NbLinkDispoIn < 1 And _
           pl_NbLinkDispoOut < 1 Then
            Exit Sub
        End If

        Dim penLine As Pen = New Pen(_LinkExternColor, 1)
        ' The custom end cap puts the arrowhead at the second point of each DrawLine, so the
        ' incoming stub points down into the box and the outgoing one points down away from it.
        penLine.CustomEndCap = l_ArrowCap
        penLine.DashStyle = Drawing2D.DashStyle.Dot

        If pl_NbLinkDispoIn > 0 Then
            ' The integer divisions run left to right: Width 120 with 2 incoming links gives 120 \
            ' 3 = 40, then 40 \ 2 = 20 pixels from the chosen edge.
            l_LinkSpaceIn = Width \ (_NbLinksIn + 1) \ 2
        End If
        If pl_NbLinkDispoOut > 0 Then
            l_LinkSpaceOut = Width \ (_NbLinksOut + 1) \ 2
            ' When both stubs are drawn they share the smaller offset, so they sit on the same X.
            If pl_NbLinkDispoIn > 0 Then
                l_LinkSpaceIn = Min(l_LinkSpaceIn, l_LinkSpaceOut)
                l_LinkSpaceOut = l_LinkSpaceIn
            End If
        End If

        Dim p1, p2 As Point

        If pl_NbLinkDispoIn > 0 Then
            ' A negative Symetry measures the offset from the left edge, otherwise from the right
            ' edge, e.g. X + Width - 20.
            If _Symetry < 0 Then
                p1 = New Point(X + l_LinkSpaceIn, Y - 20)
                p2 = New Point(X + l_LinkSpaceIn, Y)
            Else
                p1 = New Point(X + Width - l_LinkSpaceIn, Y - 20)
                p2 = New Point(X + Width - l_LinkSpaceIn, Y)
            End If
            g.DrawLine(penLine, p1, p2)
        End If

        If pl_NbLinkDispoOut > 0 Then
            If _Symetry < 0 Then
                p1 = New Point(X + l_LinkSpaceOut, Y + Height)
                p2 = New Point(X + l_LinkSpaceOut, Y + Height + 20)
            Else
                p1 = New Point(X + Width - l_LinkSpaceOut, Y + Height)
                p2 = New Point(X + Width - l_LinkSpaceOut, Y + Height + 20)
            End If
            g.DrawLine(penLine, p1, p2)
        End If

        ' The pen and arrow cap are GDI+ objects and are released once the stubs are drawn.
        penLine.Dispose()
        l_ArrowCap.Dispose()
    End Sub


    ''' <summary>
    ''' Draws the box through the base class, then its stubs; a level 1 box never gets stubs, and
    ''' the stack variant is used whenever the diagram reports a stack.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics)
        MyBase.Draw(g)

        If _Level = 1 Then Exit Sub

        If _Diagram.StackExists Then
            f_DrawLinkExtern_Stack(g)
        Else
            f_DrawLinkExtern_1Box(g)
        End If
    End Sub

    ''' <summary>
    ''' No member of this class decrements or resets these counters, so each link must be counted
    ''' exactly once.
    ''' </summary>
    Public Sub IncLinksIn()
        _NbLinksIn += 1
    End Sub

    Public Sub IncLinksOut()
        _NbLinksOut += 1
    End Sub

    Public Sub IncStackLinksIn()
        _NbStackLinksIn += 1
    End Sub

    Public Sub IncStackLinksOut()
        _NbStackLinksOut += 1
    End Sub

    Public Sub IncBoxesStack()
        _NbBoxesStack += 1
    End Sub
End Class

Partial Public Class VSDiagramLink

    Private _Key As String

    Private _Id_Link As Integer

    Private _Id_Box1 As Integer
    Private _Id_Box2 As Integer
    Private _Key_Box1 As String
    Private _Key_Box2 As String

    ''' <summary>
    ''' Anchors are the points where the link meets its boxes; Break1 and Break2 bound the
    ''' horizontal segment the label is centred on when the link is not vertical. All start as
    ''' Point.Empty.
    ''' </summary>
    Private _Anchor1 As Point
    Private _Anchor2 As Point

    Private _Break1 As Point
    Private _Break2 As Point

    Private _Selectable As Boolean
    Private _Selected As Boolean

    Private _LabelVisible As Boolean
    Private _LabelImageIndex As Integer
    Private _LabelWidth As Integer
    Private _IsTopLink As Boolean

    Private _Level As Integer

    Private _Label As VS5LabelsBaseBox

    Private _LinkColor As Color

    Private _LabelOnArrow As Boolean

    Private _Reverse As Boolean

    ''' <summary>
    ''' Three click areas tested by Contains; set to Nothing, each is an empty Rectangle that
    ''' contains no point.
    ''' </summary>
    Private _RectClic(2) As Rectangle

    Private _Diagram As VSDiagram1

    Private _Image As Image

    ''' <summary>
    ''' Selectability, label placement mode, font and label colours are read once from the diagram;
    ''' setting the link's own properties afterwards changes them for this link only.
    ''' </summary>
    Public Sub New(ByRef p_Diagram As VSDiagram1, ByVal p_Key As String, _
                   ByVal p_Id_Link As Integer)
        _Diagram = p_Diagram
        _Key = p_Key
        _Id_Link = p_Id_Link

        _IsTopLink = False

        _Anchor1 = System.Drawing.Point.Empty
        _Anchor2 = System.Drawing.Point.Empty

        _Break1 = System.Drawing.Point.Empty
        _Break2 = System.Drawing.Point.Empty

        _Selectable = p_Diagram.LinkSelectable
        _Selected = False
        _Reverse = False

        _LinkColor = Color.Black
        _LabelVisible = True
        _LabelImageIndex = -1
        _LabelWidth = 0
        _LabelOnArrow = p_Diagram.LinkLabelOnArrow
        ' The label is a single-line, centred box that this link resizes and repositions every
        ' time it draws.
        _Label = New VS5LabelsBaseBox

        _Label.TextLines = 1
        _Label.Font = p_Diagram.Font
        _Label.BackColor = p_Diagram.LinkLabelBackColor
        _Label.BorderColor = p_Diagram.LinkLabelBorderColor

        _Label.ForeColor = p_Diagram.LinkLabelForeColor

        _Label.ContainerBackColor = p_Diagram.BackColor

        _Label.TextAlignment = StringAlignment.Center

        _Image = Nothing

        _RectClic(0) = Nothing
        _RectClic(1) = Nothing
        _RectClic(2) = Nothing
    End Sub


    Public ReadOnly Property Key() As String
        Get
            Return _Key
        End Get
    End Property

    Public ReadOnly Property Id_Link() As Integer
        Get
            Return _Id_Link
        End Get
    End Property

    Public ReadOnly Property Level() As Integer
        Get
            Return _Level
        End Get
    End Property

    Public Property Id_Box1() As Integer
        Get
            Return _Id_Box1
        End Get
        Set(ByVal Value As Integer)
            _Id_Box1 = Value
        End Set
    End Property

    Public Property Id_Box2() As Integer
        Get
            Return _Id_Box2
        End Get
        Set(ByVal Value As Integer)
            _Id_Box2 = Value
        End Set
    End Property
    Public Property Key_Box1() As String
        Get
            Return _Key_Box1
        End Get
        Set(ByVal Value As String)
            _Key_Box1 = Value
        End Set
    End Property

    Public Property Key_Box2() As String
        Get
            Return _Key_Box2
        End Get
        Set(ByVal Value As String)
            _Key_Box2 = Value
        End Set
    End Property


    Public Property Anchor1() As Point
        Get
            Return _Anchor1
        End Get
        Set(ByVal value As Point)
            _Anchor1 = value
        End Set
    End Property

    Public Property Anchor2() As Point
        Get
            Return _Anchor2
        End Get
        Set(ByVal value As Point)
            _Anchor2 = value
        End Set
    End Property

    Public Property Break1() As Point
        Get
            Return _Break1
        End Get
        Set(ByVal value As Point)
            _Break1 = value
        End Set
    End Property

    Public Property Break2() As Point
        Get
            Return _Break2
        End Get
        Set(ByVal value As Point)
            _Break2 = value
        End Set
    End Property

    Public Property Selectable() As Boolean
        Get
            Return _Selectable
        End Get
        Set(ByVal Value As Boolean)
            _Selectable = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting Selected also marks the label, so the label shows the selected state together with
    ''' the link.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal Value As Boolean)
            _Selected = Value
            _Label.Selected = Value
        End Set
    End Property

    Public Property Reverse() As Boolean
        Get
            Return _Reverse
        End Get
        Set(ByVal value As Boolean)
            _Reverse = value
        End Set
    End Property

    ''' <summary>
    ''' The text is the first line of the label, reached through the label's default indexed
    ''' property; TextLines is set to 1 in the constructor.
    ''' </summary>
    Public Property LabelText() As String
        Get
            Return _Label(0)
        End Get
        Set(ByVal Value As String)
            _Label(0) = Value
        End Set
    End Property

    Public Property LinkColor() As Color
        Get
            Return _LinkColor
        End Get
        Set(ByVal Value As Color)
            _LinkColor = Value
        End Set
    End Property

    Public Property ContainerBackColor() As Color
        Get
            Return _Label.ContainerBackColor
        End Get
        Set(ByVal Value As Color)
            _Label.ContainerBackColor = Value
        End Set
    End Property

    Public Property LabelBackColor() As Color
        Get
            Return _Label.BackColor
        End Get
        Set(ByVal Value As Color)
            _Label.BackColor = Value
        End Set
    End Property

    Public Property LabelForeColor() As Color
        Get
            Return _Label.ForeColor
        End Get
        Set(ByVal Value As Color)
            _Label.ForeColor = Value
        End Set
    End Property

    Public Property LabelBorderColor() As Color
        Get
            Return _Label.BorderColor
        End Get
        Set(ByVal Value As Color)
            _Label.BorderColor = Value
        End Set
    End Property

    Public Property LabelVisible() As Boolean
        Get
            Return _LabelVisible
        End Get
        Set(ByVal Value As Boolean)
            _LabelVisible = Value
        End Set
    End Property

    Public Property LabelOnArrow() As Boolean
        Get
            Return _LabelOnArrow
        End Get
        Set(ByVal Value As Boolean)
            _LabelOnArrow = Value
        End Set
    End Property


    Public Property IsTopLink() As Boolean
        Get
            Return _IsTopLink
        End Get
        Set(ByVal Value As Boolean)
            _IsTopLink = Value
        End Set
    End Property

    Public Property LabelImageIndex() As Integer
        Get
            Return _LabelImageIndex
        End Get
        Set(ByVal Value As Integer)
            _LabelImageIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Custom label width; 0 or less falls back to a diagram default, which differs between the two
    ''' label placements.
    ''' </summary>
    Public Property LabelWith() As Integer
        Get
            Return _LabelWidth
        End Get
        Set(ByVal Value As Integer)
            _LabelWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Places the label on the link: for a vertical link (both anchors on one X) it is centred on
    ''' that X and midway between the anchors, e.g. anchors at Y 100 and 180 with height 20 give Y =
    ''' 100 + (80 - 20) \ 2 = 130; otherwise it is centred horizontally between the break points
    ''' with its middle on Break1.Y.
    ''' </summary>
    Private Sub f_DrawLabel_OnBreakLine(ByVal g As Graphics)

        With _Label
            .Height = _Diagram.LinkLabelHeight
            If _LabelWidth > 0 Then
                .Width = _LabelWidth
            Else
                .Width = _Diagram.LinkLabelWidth
            End If
            If _Anchor1.X = _Anchor2.X Then
                .X = _Anchor1.X - (.Width \ 2)
                .Y = _Anchor1.Y + ((_Anchor2.Y - _Anchor1.Y) - .Height) \ 2
            Else
                .X = _Break1.X + ((_Break2.X - _Break1.X) - .Width) \ 2
                .Y = _Break1.Y - .Height \ 2
            End If

            .Draw(g)

        End With

    End Sub

    ''' <summary>
    ''' Places the label at an arrow end: a top link has its bottom edge ArrowHeight below Anchor1,
    ''' any other link starts ArrowHeight above Anchor2, e.g. Anchor2.Y 300 and ArrowHeight 15 give
    ''' Y = 285; both cases centre it on the anchor's X.
    ''' </summary>
    Private Sub f_DrawLabel_OnArrow(ByVal g As Graphics)

        With _Label
            .Height = _Diagram.LinkLabelHeight
            If _LabelWidth > 0 Then
                .Width = _LabelWidth
            Else
                ' Without a custom width the label takes the diagram's box width.
                .Width = _Diagram.BoxWidth
            End If


            If _IsTopLink Then
                .X = _Anchor1.X - (.Width \ 2)
                .Y = _Anchor1.Y + _Diagram.ArrowHeight - .Height
            Else
                .X = _Anchor2.X - (.Width \ 2)
                .Y = _Anchor2.Y - _Diagram.ArrowHeight
            End If

            .Draw(g)

        End With

    End Sub


    ''' <summary>
    ''' Draws the label's image inside the label rectangle with the same inset from the left and
    ''' top, chosen to centre it vertically: a 24-pixel label with 16-pixel images gives an inset of
    ''' 4.
    ''' </summary>
    Private Sub f_DrawImage(ByVal g As Graphics)
        Dim pp_Emplacement As System.Drawing.Point
        Dim pl_Espace As Integer

        pl_Espace = (_Label.Rect.Height - _Diagram.ImageList.ImageSize.Height) \ 2
        pp_Emplacement = New Point(_Label.Rect.Location.X + pl_Espace, _
                                   _Label.Rect.Location.Y + pl_Espace)
        ' An index past the end of the image list draws no image, but the label keeps the left
        ' margin reserved for it.
        If _LabelImageIndex < _Diagram.ImageList.Images.Count Then
            g.DrawImage(_Diagram.ImageList.Images(_LabelImageIndex), pp_Emplacement)
        End If

    End Sub

    ''' <summary>
    ''' The line is painted first so the label covers it, and the image is drawn last, after the
    ''' label has been positioned, so it uses the label's current rectangle and sits on top.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics)

        f_DrawLink(g)
        ' With an image, text is left-aligned after a margin of image width + 2 pixels so it does
        ' not run under the image; without one it is centred. Alignment is reset on every draw
        ' because the same label object is reused.
        If _LabelImageIndex > -1 AndAlso _
           Not _Diagram.ImageList Is Nothing Then
            _Label.TextAlignment = StringAlignment.Near
            _Label.LeftMargin = _Diagram.ImageList.ImageSize.Width + 2
        Else
            _Label.TextAlignment = StringAlignment.Center
        End If

        If _LabelVisible Then
            If _LabelOnArrow Then
                f_DrawLabel_OnArrow(g)
            Else
                f_DrawLabel_OnBreakLine(g)
            End If
        End If

        If _LabelVisible AndAlso _LabelImageIndex > -1 AndAlso _
           Not _Diagram.ImageList Is Nothing Then
            f_DrawImage(g)
        End If

    End Sub

    ''' <summary>
    ''' Hit test for clicks: true if the point lies in any of the three click rectangles or in the
    ''' label rectangle left by the last draw.
    ''' </summary>
    Public Function Contains(X As Integer, Y As Integer) As Boolean
        Dim i As Integer

        For i = 0 To 2
            If _RectClic(i).Contains(X, Y) Then
                Return True
            End If
        Next
        Return _Label.Rect.Contains(X, Y)

    End Function

End Class

''' <summary>
''' Event data for a click on a diagram box: the box, the mouse button and the click point, with X
''' and Y as shortcuts into Location.
''' </summary>
Public Class VSDiagramBoxClicEventArgs
    Inherits EventArgs

    Private _Box As VSDiagramBox
    Private _MouseButton As System.Windows.Forms.MouseButtons
    Private _Location As Point

    Public Sub New(ByVal Box As VSDiagramBox, ByVal MouseButton As System.Windows.Forms.MouseButtons, _
                   ByVal Location As Point)
        _Box = Box
        _MouseButton = MouseButton
        _Location = Location
    End Sub

    Public ReadOnly Property Box() As VSDiagramBox
        Get
            Box = _Box
        End Get
    End Property

    Public ReadOnly Property MouseButton() As System.Windows.Forms.MouseButtons
        Get
            MouseButton = _MouseButton
        End Get
    End Property

    Public ReadOnly Property Location() As Point
        Get
            Location = _Location
        End Get
    End Property

    Public ReadOnly Property X() As Integer
        Get
            X = _Location.X
        End Get
    End Property

    Public ReadOnly Property Y() As Integer
        Get
            Y = _Location.Y
        End Get
    End Property

End Class

''' <summary>
''' Same shape as the box click data, carrying the clicked link instead.
''' </summary>
Public Class VSDiagramLinkClicEventArgs
    Inherits EventArgs

    Private _Link As VSDiagramLink
    Private _MouseButton As System.Windows.Forms.MouseButtons
    Private _Location As Point

    Public Sub New(ByVal Link As VSDiagramLink, ByVal MouseButton As System.Windows.Forms.MouseButtons, _
                   ByVal Location As Point)
        _Link = Link
        _MouseButton = MouseButton
        _Location = Location
    End Sub

    Public ReadOnly Property Link() As VSDiagramLink
        Get
            Link = _Link
        End Get
    End Property

    Public ReadOnly Property MouseButton() As System.Windows.Forms.MouseButtons
        Get
            MouseButton = _MouseButton
        End Get
    End Property

    Public ReadOnly Property Location() As Point
        Get
            Location = _Location
        End Get
    End Property

    Public ReadOnly Property X() As Integer
        Get
            X = _Location.X
        End Get
    End Property

    Public ReadOnly Property Y() As Integer
        Get
            Y = _Location.Y
        End Get
    End Property

End Class
