Partial Public Class VsCodeLibellePicker

    ''' <summary>
    ''' Sizes the right buttons (their image size, or a square of Height - 2 without image,
    ''' scaled) and places them after the label box: box, 3 pixels, first button,
    ''' SizeBetweenRightButtons, second area (selection arrow or colour swatch). The room is the
    ''' one f_Position_TextBox reserves.
    ''' </summary>
    Private Sub f_Position_RightButtons()
        Dim sz As Size
        Dim intSpace As Integer = CInt(_SizeBetweenRightButtons * _XScaleFactor)
        Dim intRight As Integer
        Dim intLibLeft As Integer
        Dim intBoxRight As Integer

        sz = f_ButtonSize(_RbtnImage)
        _RbtnBounds.Size = sz
        _RbtnBounds.Y = (Me.Height - sz.Height) \ 2
        sz = f_ButtonSize(_Image_Selection)
        _Rbtn2Bounds.Size = sz
        _Rbtn2Bounds.Y = (Me.Height - sz.Height) \ 2

        If _blnAfficheCouleur OrElse _blnSelectionnable Then
            If _RbtnVisible OrElse _KeepRbtnSpace Then
                intRight = _RbtnBounds.Width + 3 + _Rbtn2Bounds.Width + intSpace
            Else
                intRight = _Rbtn2Bounds.Width + 3
            End If
        ElseIf _RbtnVisible Then
            intRight = _RbtnBounds.Width + 3
        End If

        If _BoxLeft > -1 Then
            intLibLeft = CInt(_BoxLeft * _XScaleFactor) + CInt(_BoxWidth * _XScaleFactor) + CInt(12 * _XScaleFactor)
            intBoxRight = intLibLeft + Math.Min(CInt(_LibBoxWidth * _XScaleFactor), Me.Width - intLibLeft - intRight)
        Else
            intBoxRight = Me.Width - intRight
        End If

        _RbtnBounds.X = intBoxRight + 3
        If _RbtnVisible OrElse _KeepRbtnSpace Then
            _Rbtn2Bounds.X = _RbtnBounds.Right + intSpace
        Else
            _Rbtn2Bounds.X = intBoxRight + 3
        End If
    End Sub

    ''' <summary>
    ''' Places the left button just before the code box; the label stops 3 pixels before it.
    ''' </summary>
    Private Sub f_Position_LeftButton()
        Dim sz As Size = f_ButtonSize(_LbtnImage)
        _LbtnBounds = New Rectangle(txt_Code.Left - sz.Width - 2, (Me.Height - sz.Height) \ 2, sz.Width, sz.Height)
    End Sub

    Private Function f_ButtonSize(ByVal p_Image As Image) As Size
        Dim sz As Size
        If p_Image Is Nothing Then
            sz = New Size(Me.Height - 2, Me.Height - 2)
        Else
            sz = p_Image.Size
        End If
        Return New Size(CInt(sz.Width * _XScaleFactor), CInt(sz.Height * _YScaleFactor))
    End Function

End Class
