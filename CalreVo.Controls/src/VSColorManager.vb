Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

''' <summary>
''' Paints the states of the small buttons drawn inside the boxes: the pushed highlight under a
''' button image, and a greyed image for a disabled button. Each box owns one and disposes it.
''' </summary>
Public Class VSColorManager
    Implements IDisposable

    Public Enum HighlightMode
        Pushed
    End Enum

    Private _PushedBrush As Brush
    Private _CheckedBrush As Brush
    Private _BorderPen As Pen
    Private _DisabledAttributes As ImageAttributes

    Public Sub New()
        _PushedBrush = New SolidBrush(ProfessionalColors.ButtonPressedHighlight)
        _CheckedBrush = New SolidBrush(ProfessionalColors.ButtonCheckedHighlight)
        _BorderPen = New Pen(ProfessionalColors.ButtonPressedHighlightBorder)

        ' Grey levels with the usual luminance weights, at half opacity.
        Dim matrix As New ColorMatrix(New Single()() { _
            New Single() {0.3F, 0.3F, 0.3F, 0, 0}, _
            New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
            New Single() {0.11F, 0.11F, 0.11F, 0, 0}, _
            New Single() {0, 0, 0, 0.5F, 0}, _
            New Single() {0, 0, 0, 0, 1}})
        _DisabledAttributes = New ImageAttributes()
        _DisabledAttributes.SetColorMatrix(matrix)
    End Sub

    ''' <summary>
    ''' Fills the button bounds with the highlight of the given mode and outlines them. With
    ''' p_Checked the checked colour is used instead of the pushed one.
    ''' </summary>
    Public Sub DrawButtonHighlight(ByVal g As Graphics, ByVal p_Bounds As Rectangle, ByVal p_Checked As Boolean, ByVal p_Mode As HighlightMode)
        Dim rect As Rectangle = p_Bounds
        Select Case p_Mode
            Case HighlightMode.Pushed
                If p_Checked Then
                    g.FillRectangle(_CheckedBrush, rect)
                Else
                    g.FillRectangle(_PushedBrush, rect)
                End If
        End Select
        rect.Width -= 1
        rect.Height -= 1
        g.DrawRectangle(_BorderPen, rect)
    End Sub

    ''' <summary>
    ''' Draws the image greyed and faded into the bounds, over the given background colour.
    ''' </summary>
    Public Sub DrawImageDisabled(ByVal g As Graphics, ByVal p_Image As Image, ByVal p_Bounds As Rectangle, ByVal p_BackColor As Color)
        If p_Image Is Nothing Then Exit Sub
        Using backBrush As New SolidBrush(p_BackColor)
            g.FillRectangle(backBrush, p_Bounds)
        End Using
        g.DrawImage(p_Image, p_Bounds, 0, 0, p_Image.Width, p_Image.Height, GraphicsUnit.Pixel, _DisabledAttributes)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _PushedBrush IsNot Nothing Then _PushedBrush.Dispose()
        If _CheckedBrush IsNot Nothing Then _CheckedBrush.Dispose()
        If _BorderPen IsNot Nothing Then _BorderPen.Dispose()
        If _DisabledAttributes IsNot Nothing Then _DisabledAttributes.Dispose()
        _PushedBrush = Nothing
        _CheckedBrush = Nothing
        _BorderPen = Nothing
        _DisabledAttributes = Nothing
    End Sub

End Class
