Partial Public Class VSTextBox

    ''' <summary>
    ''' Default values of the properties (those of their DefaultValue attributes) and the objects
    ''' the drawing and the parsing need, as VSUniteTextBox.InitializeProperties does.
    ''' </summary>
    Private Sub InitializeProperties()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        _LabelFormat = New StringFormat()
        _LabelAlignment = StringAlignment.Near
        _LabelFont = Me.Font
        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        _BoxBackColor = System.Drawing.SystemColors.Window
        _BoxForeColor = System.Drawing.SystemColors.WindowText
        _BoxRoBackColor = System.Drawing.Color.LemonChiffon
        _BoxRoForeColor = System.Drawing.Color.Black
        _LineColor = System.Drawing.SystemColors.Window

        Me.TextBox1.BackColor = _BoxBackColor
        Me.TextBox1.ForeColor = _BoxForeColor

        _BoxDataType = eTextBoxDataType.String
        _ZeroValue = eTextBoxZero.ZeroYesHide
        _DecimalDigits = 2
        _MinValue = 0
        _MaxValue = Integer.MaxValue

        _ColorMan = New VSColorManager()
        ' The culture's number format is captured once here, as in VSUniteTextBox.
        _NumberInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        _ReadOnly = False
    End Sub

    ''' <summary>
    ''' Sizes the right buttons (their image size, or a square of Height - 2 without image,
    ''' scaled) and places them after the box: box, 3 pixels, first button, SizeBetweenRightButtons,
    ''' second button. The first button's place is kept when KeepRbtnSpace is set.
    ''' </summary>
    Private Sub f_Position_RightButtons()
        Dim sz As Size
        Dim BoxRight As Integer
        Dim RightButtonMargin As Integer = CInt(_SizeBetweenRightButtons * _XScaleFactor)
        Dim RightButtonTotalWidth As Integer

        sz = f_ButtonSize(_RbtnImage)
        _RbtnBounds.Size = sz
        _RbtnBounds.Y = (Me.Height - sz.Height) \ 2
        sz = f_ButtonSize(_Rbtn2Image)
        _Rbtn2Bounds.Size = sz
        _Rbtn2Bounds.Y = (Me.Height - sz.Height) \ 2

        ' Same room as f_Position_TextBox reserves, so the box ends where the buttons start.
        If _Rbtn2Visible Then
            If _RbtnVisible OrElse _KeepRbtnSpace Then
                RightButtonTotalWidth = _RbtnBounds.Width + 3 + _Rbtn2Bounds.Width + RightButtonMargin
            Else
                RightButtonTotalWidth = _Rbtn2Bounds.Width + 3
            End If
        ElseIf _RbtnVisible Then
            RightButtonTotalWidth = _RbtnBounds.Width + 3
        End If
        If _BoxLeft > -1 Then
            BoxRight = CInt(_BoxLeft * _XScaleFactor) + Math.Min(CInt(_BoxWidth * _XScaleFactor), Me.Width - CInt(_BoxLeft * _XScaleFactor) - RightButtonTotalWidth)
        Else
            BoxRight = Me.Width - RightButtonTotalWidth
        End If

        _RbtnBounds.X = BoxRight + 3
        If _RbtnVisible OrElse _KeepRbtnSpace Then
            _Rbtn2Bounds.X = _RbtnBounds.Right + RightButtonMargin
        Else
            _Rbtn2Bounds.X = BoxRight + 3
        End If
    End Sub

    ''' <summary>
    ''' Places the left button just before the box; the label stops 3 pixels before it.
    ''' </summary>
    Private Sub f_Position_LeftButton()
        Dim sz As Size = f_ButtonSize(_LbtnImage)
        _LbtnBounds = New Rectangle(TextBox1.Left - sz.Width - 2, (Me.Height - sz.Height) \ 2, sz.Width, sz.Height)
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
