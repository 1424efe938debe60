Partial Public Class VSCheckBox

    ''' <summary>
    ''' Default values of the properties (those of their DefaultValue attributes) and the objects
    ''' the drawing needs, as VSUniteTextBox.InitializeProperties does.
    ''' </summary>
    Private Sub InitializeProperties()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        _LabelFormat = New StringFormat()
        _LabelAlignment = StringAlignment.Near
        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        _LineColor = System.Drawing.SystemColors.Window
        _RoForeColor = System.Drawing.Color.Black
        _CheckBoxHPosition = ContentAlignment.MiddleLeft

        _ColorMan = New VSColorManager()
    End Sub

    ''' <summary>
    ''' Places the right button at the right edge (its image size, or a square of Height - 2
    ''' without image, scaled) and the label between the check box and the button.
    ''' </summary>
    Private Sub f_SetButtonsBounds()
        Dim sz As Size

        f_Init_ScaleFactor()
        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                sz = New Size(Me.Height - 2, Me.Height - 2)
            Else
                sz = _RbtnImage.Size
            End If
            sz.Width = CInt(sz.Width * _XScaleFactor)
            sz.Height = CInt(sz.Height * _YScaleFactor)
            _RbtnBounds = New Rectangle(Me.Width - sz.Width - 2, (Me.Height - sz.Height) \ 2, sz.Width, sz.Height)
        Else
            _RbtnBounds = Rectangle.Empty
        End If

        _LabelBounds.X = CheckBox1.Right + 2
        _LabelBounds.Y = 0
        _LabelBounds.Height = Me.Height - 1
        If _RbtnVisible Then
            _LabelBounds.Width = Math.Max(0, _RbtnBounds.Left - 2 - _LabelBounds.X)
        Else
            _LabelBounds.Width = Math.Max(0, Me.Width - _LabelBounds.X)
        End If
    End Sub

End Class
