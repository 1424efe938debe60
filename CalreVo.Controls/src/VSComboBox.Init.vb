Partial Public Class VSComboBox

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

        Me.ComboBox1.BackColor = _BoxBackColor
        Me.ComboBox1.ForeColor = _BoxForeColor

        _ColorMan = New VSColorManager()
    End Sub

    ''' <summary>
    ''' Sizes the buttons (their image size, or a square of Height - 2 without image, scaled) and
    ''' places the left one just before the box and the right one just after it.
    ''' </summary>
    Private Sub f_SetButtonsBounds()
        Dim sz As Size

        If _LbtnImage Is Nothing Then
            sz = New Size(Me.Height - 2, Me.Height - 2)
        Else
            sz = _LbtnImage.Size
        End If
        sz.Width = CInt(sz.Width * _XScaleFactor)
        sz.Height = CInt(sz.Height * _YScaleFactor)
        _LbtnBounds = New Rectangle(ComboBox1.Left - sz.Width - 2, (Me.Height - sz.Height) \ 2, sz.Width, sz.Height)

        If _RbtnImage Is Nothing Then
            sz = New Size(Me.Height - 2, Me.Height - 2)
        Else
            sz = _RbtnImage.Size
        End If
        sz.Width = CInt(sz.Width * _XScaleFactor)
        sz.Height = CInt(sz.Height * _YScaleFactor)
        _RbtnBounds = New Rectangle(ComboBox1.Right + 2, (Me.Height - sz.Height) \ 2, sz.Width, sz.Height)
    End Sub

End Class
