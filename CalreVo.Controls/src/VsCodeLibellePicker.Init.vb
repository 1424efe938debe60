Partial Public Class VsCodeLibellePicker

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' InitializeComponent runs first, because InitializeProperties then sets the colours of
        ' the txt_Code child box.
        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Default values of the properties (those of their DefaultValue attributes), empty texts for
    ''' the code, label, table and filters, and the objects the drawing, the parsing and the picker
    ''' options need, as VSTextBox.InitializeProperties does.
    ''' </summary>
    Private Sub InitializeProperties()
        ' Together these three flags make the control paint only itself, inside WM_PAINT, through
        ' an off-screen buffer, which reduces flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        _LabelFormat = New StringFormat()
        _LabelAlignment = StringAlignment.Near
        _LabelUnderline = True
        _LabelText = ""
        ' The label is drawn on one line, centred vertically, and cut with an ellipsis when it is
        ' wider than its room.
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
        ' Stores the control's BackColor as it is at this point of construction.
        _clrBackColor = Me.BackColor
        Me.txt_Code.BackColor = _BoxBackColor
        Me.txt_Code.ForeColor = _BoxForeColor

        ' A value of -1 tells f_Position_RightButtons that no box position is fixed, so the label
        ' box runs up to the right buttons; from 0 up, the code box starts at _BoxLeft, then comes
        ' a 12-pixel gap, then the label box.
        _BoxLeft = -1
        _BoxWidth = 100
        _LibBoxWidth = 150
        _BoxText = ""
        _LibBoxText = ""
        _strAncienCode = ""
        _LeftUnit = ""
        _RightUnit = ""
        _BoxDataType = eTextBoxDataType.String
        _ZeroValue = eTextBoxZero.ZeroYesHide
        _DecimalDigits = 2
        _MinValue = 0
        _MaxValue = Integer.MaxValue
        _LbtnEnabled = True
        _RbtnEnabled = True
        ' The first right button keeps its room even when hidden. Example: Height 22, no images,
        ' scale 1 gives two 20-pixel buttons and 20 + 3 + 20 + 6 = 49 pixels reserved.
        _KeepRbtnSpace = True
        _SizeBetweenRightButtons = 6
        _DataEntryValidated = True
        _blnSelectionValide = True

        _strTableSource = ""
        _strColonneCode = ""
        _strColonneLibelle = ""
        _strNomColonneCouleur = ""
        _strCodeLocalisation = "_#0000"
        _strTitrePicker = ""
        _strFiltrePermanent = ""
        ' Options and filters are kept ordered by their integer key.
        _tabOptions = New SortedList(Of Integer, sOptionPicker)
        _tabFiltre = New SortedList(Of Integer, sFiltrePicker)

        _ColorMan = New VSColorManager()
        ' The culture's number format is captured once here, as in VSTextBox.
        _NumberInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat
    End Sub

End Class
