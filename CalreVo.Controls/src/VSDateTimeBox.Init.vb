Partial Public Class VSDateTimeBox

    ''' <summary>
    ''' Default values of the properties (those of their DefaultValue attributes) and the objects
    ''' the drawing and the parsing need, as VSUniteTextBox.InitializeProperties does. The box
    ''' starts empty (the null date).
    ''' </summary>
    Private Sub InitializeProperties()
        ' Together these styles make the control draw itself entirely in its own paint code,
        ' buffered off screen so redraws do not flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        ' Label text stays on one line, centred vertically, and is cut with an ellipsis when it is
        ' wider than its area.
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
        _LeftTextForeColor = System.Drawing.Color.RoyalBlue
        _CalBackColor = System.Drawing.Color.LemonChiffon
        _CalForeColor = System.Drawing.Color.Black
        _CalTitleBackColor = System.Drawing.Color.Gold
        _CalTitleForeColor = System.Drawing.Color.Black
        _CalTrailingForeColor = System.Drawing.Color.PaleGoldenrod

        ' The inner text box gets the normal colours at once, since setting the fields alone does
        ' not recolour it.
        Me.TextBox1.BackColor = _BoxBackColor
        Me.TextBox1.ForeColor = _BoxForeColor

        ' Date names and patterns follow the culture that is current when the control is built.
        _DateTimeInfo = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat
        _BoxDataType = eDateTimeBoxDataType.Date
        _MinDate = INTERNAL_NULLDATE
        _MaxDate = #12/31/2999#
        _BoxDate = INTERNAL_NULLDATE
        ' Runs after the culture, data type and date range are set.
        f_Init_BoxFormat()

        _ColorMan = New VSColorManager()
    End Sub

End Class
