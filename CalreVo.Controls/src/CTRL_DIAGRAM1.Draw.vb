Imports System.Drawing.Drawing2D

Partial Public Class VSDiagramBox

    ''' <summary>
    ''' Stub arrows for the free link slots when the diagram has stacks. A stacked box sits inside
    ''' its pile and gets none; a header box gets none on the side its pile covers (above it on
    ''' level 0, below it on the other levels).
    ''' </summary>
    Private Sub f_DrawLinkExtern_Stack(ByVal g As Graphics)
        If _Id_Box_StackHeader <> 0 Then Exit Sub

        Dim pl_NbLinkDispoIn As Integer = _MaxLinksIn - _NbLinksIn - _NbStackLinksIn
        Dim pl_NbLinkDispoOut As Integer = _MaxLinksOut - _NbLinksOut - _NbStackLinksOut
        If _NbBoxesStack > 0 Then
            If _Level = 0 Then
                pl_NbLinkDispoIn = 0
            Else
                pl_NbLinkDispoOut = 0
            End If
        End If
        If pl_NbLinkDispoIn < 1 And pl_NbLinkDispoOut < 1 Then Exit Sub

        Dim penLine As Pen = New Pen(_LinkExternColor, 1)
        penLine.CustomEndCap = New AdjustableArrowCap(4, 5)
        penLine.DashStyle = Drawing2D.DashStyle.Dot

        Dim l_LinkSpaceIn As Integer = Width \ (_NbLinksIn + _NbStackLinksIn + 1) \ 2
        Dim l_LinkSpaceOut As Integer = Width \ (_NbLinksOut + _NbStackLinksOut + 1) \ 2
        Dim l_X As Integer

        If pl_NbLinkDispoIn > 0 Then
            If _Symetry < 0 Then l_X = X + l_LinkSpaceIn Else l_X = X + Width - l_LinkSpaceIn
            g.DrawLine(penLine, l_X, Y - 20, l_X, Y)
        End If
        If pl_NbLinkDispoOut > 0 Then
            If _Symetry < 0 Then l_X = X + l_LinkSpaceOut Else l_X = X + Width - l_LinkSpaceOut
            g.DrawLine(penLine, l_X, Y + Height, l_X, Y + Height + 20)
        End If
        penLine.Dispose()
    End Sub

End Class

Partial Public Class VSDiagramLink

    ''' <summary>
    ''' Draws the link Anchor1 - Break1 - Break2 - Anchor2 with an arrow on Anchor2 (on Anchor1
    ''' when Reverse), and keeps one click rectangle per segment.
    ''' </summary>
    Private Sub f_DrawLink(ByVal g As Graphics)
        Dim l_Points() As Point = {_Anchor1, _Break1, _Break2, _Anchor2}
        Dim l_Color As Color = _LinkColor
        Dim l_Width As Single = 1
        If _Selected Then
            l_Color = SystemColors.Highlight
            l_Width = 2
        End If

        Using penLine As New Pen(l_Color, l_Width)
            Dim l_ArrowCap As New AdjustableArrowCap(4, 5)
            If _Reverse Then
                penLine.CustomStartCap = l_ArrowCap
            Else
                penLine.CustomEndCap = l_ArrowCap
            End If
            g.DrawLines(penLine, l_Points)
        End Using

        For i As Integer = 0 To 2
            Dim p1 As Point = l_Points(i)
            Dim p2 As Point = l_Points(i + 1)
            _RectClic(i) = Rectangle.FromLTRB(Math.Min(p1.X, p2.X), Math.Min(p1.Y, p2.Y), Math.Max(p1.X, p2.X), Math.Max(p1.Y, p2.Y))
            _RectClic(i).Inflate(3, 3)
        Next
    End Sub

End Class
