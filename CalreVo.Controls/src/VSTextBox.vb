' Provides a labelled input box as a UserControl: it paints a caption and optional underline on
' its own surface, hosts TextBox1 for editing and draws up to three image buttons beside it. The
' committed value sits in _BoxText in storage form (plain digits, "." decimals, no grouping or
' units) while TextBox1 shows it formatted; f_Afficher_Valeur pushes the stored value to the
' screen and f_ModifierBoxText brings edited text back. Keystrokes are filtered per type, entries
' are checked in Validating and committed in Validated or before a button event. Each repaint
' recomputes scaling, icons, format and layout.
Imports System.ComponentModel
Imports System.Resources
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public Class VSTextBox
    Inherits UserControl

#Region "Declaration des variables"

    ''' <summary>
    ''' Draws the pushed-button highlights and the greyed images of disabled buttons;
    ''' f_Liberer_Ressources disposes it.
    ''' </summary>
    Private _ColorMan As VSColorManager
    ''' <summary>
    ''' Culture symbols read by the key filter and the number conversions: its negative sign,
    ''' decimal and group separators decide which typed characters pass, and how the "." in _BoxText
    ''' is turned back into a parsable number.
    ''' </summary>
    Private _NumberInfo As NumberFormatInfo

    ''' <summary>
    ''' -1 right-aligns the box against the right buttons; any value from 0 up is an unscaled left
    ''' offset that f_Position_TextBox multiplies by _XScaleFactor.
    ''' </summary>
    Private _BoxLeft As Integer = -1
    Private _BoxWidth As Integer = 100
    ''' <summary>
    ''' Custom numeric format built by f_Init_BoxFormat for Integer and Decimal display, e.g.
    ''' "#,0.00 " with thousands and two digits; it also formats MinValue and MaxValue in the range
    ''' message.
    ''' </summary>
    Private _BoxFormat As String = ""
    ''' <summary>
    ''' Set only for MinTimeSpan, where it splits text such as "1d2h30" into day, hour and minute
    ''' groups.
    ''' </summary>
    Private _BoxRegex As Regex

    ''' <summary>
    ''' False from the start of TextBox1 validation until Validated runs, so callers can tell
    ''' whether the shown text has been accepted.
    ''' </summary>
    Private _DataEntryValidated As Boolean = True
    ''' <summary>
    ''' Text of the last entry that f_Valider_Saisie refused; Validating cancels at once while
    ''' TextBox1 still holds exactly this text, and ProcessCmdKey clears it on the next key.
    ''' </summary>
    Private _Refused As String
    ''' <summary>
    ''' Committed value in storage form: integers as plain digits, decimals with "." and no
    ''' grouping, strings as typed; empty text may stand for zero under ZeroEmptyYes.
    ''' </summary>
    Protected _BoxText As String = ""
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font

    Private _BoxBackColor As Color
    Private _BoxForeColor As Color
    Private _BoxRoBackColor As Color
    Private _BoxRoForeColor As Color
    Private _LineColor As Color

    ''' <summary>
    ''' Unit text wrapped as a quoted literal into _BoxFormat and stripped again by f_FilterString
    ''' before parsing.
    ''' </summary>
    Private _LeftUnit As String = ""
    Private _RightUnit As String = ""

    ''' <summary>
    ''' False makes the next OnPaint run f_LoadIcons; every button property setter resets it.
    ''' </summary>
    Private _ImageLoaded As Boolean = False
    Private _LbtnImage As Image = Nothing
    Private _RbtnImage As Image = Nothing
    Private _LbtnVisible As Boolean = False
    Private _RbtnVisible As Boolean = False
    Private _LbtnEnabled As Boolean = True
    Private _RbtnEnabled As Boolean = True
    ''' <summary>
    ''' Button rectangles in control coordinates, used for drawing, for hit tests in the mouse
    ''' handlers and for popup placement.
    ''' </summary>
    Private _LbtnBounds As Rectangle
    Private _RbtnBounds As Rectangle
    ''' <summary>
    ''' Set on mouse down over an enabled visible button and cleared on mouse up, which then runs
    ''' that button's action; while set, the button paints pushed.
    ''' </summary>
    Private _LbtnClic As Boolean = False
    Private _RbtnClic As Boolean = False

    Private _BoxDataType As eTextBoxDataType
    Private _DecimalDigits As Integer
    ''' <summary>
    ''' Reset whenever DecimalDigits, ThousandsVisible or a unit changes, so _BoxFormat is rebuilt
    ''' lazily at the next paint or display.
    ''' </summary>
    Private _FormatLoaded As Boolean = False

    ''' <summary>
    ''' Bounds for Integer and Decimal values; a value of zero is never compared with them, either
    ''' in validation or in SetValue.
    ''' </summary>
    Private _MinValue As Integer
    Private _MaxValue As Integer
    ''' <summary>
    ''' Zero handling: ZeroNo refuses zero on entry, ZeroYesHide shows zero as an empty box,
    ''' ZeroEmptyYes keeps an empty entry as empty text instead of "0".
    ''' </summary>
    Private _ZeroValue As eTextBoxZero
    Private _ThousandsVisible As Boolean = False

    Private _ToolTip As ToolTip
    ''' <summary>
    ''' Set by KeyDown for the keypad decimal key so that the KeyPress which follows can turn its
    ''' character into the culture decimal separator.
    ''' </summary>
    Private _KeyDecimalPress As Boolean = False

    Private _AutoScaling As Boolean = True

    ''' <summary>
    ''' _ReadOnly is the user's setting; _Overflow is forced by f_afficher_String for over-long
    ''' text. Either one gives the read-only look, blocks typing and sends button clicks straight to
    ''' their events.
    ''' </summary>
    Private _ReadOnly As Boolean = False
    Private _Overflow As Boolean = False

    ''' <summary>
    ''' Created by BindData with DataSourceUpdateMode.Never, so the only write to the source is the
    ''' explicit WriteValue in the BoxText setter.
    ''' </summary>
    Private _BindData As Binding

    Private _Rbtn2Bounds As Rectangle
    Private _Rbtn2Image As Image
    Private _Rbtn2Visible As Boolean = False
    Private _Rbtn2Enabled As Boolean = True
    Private _Rbtn2Clic As Boolean = False
    ''' <summary>
    ''' Unscaled gap between the two right buttons, added to the reserved width only when both right
    ''' slots are kept.
    ''' </summary>
    Private _SizeBetweenRightButtons As Integer = 6
    ''' <summary>
    ''' With the second right button shown, True reserves the first right button's slot, and loads
    ''' its image, even when RbtnVisible is False.
    ''' </summary>
    Private _KeepRbtnSpace As Boolean = True
    Private _SelectOnFocus As Boolean = False

    ''' <summary>
    ''' Ratios of the parent form's current autoscale dimensions to a fixed base, recomputed by
    ''' f_Init_ScaleFactor on every paint; 1 when scaling is off or cannot be known.
    ''' </summary>
    Private _XScaleFactor As Single = 1.0!
    Private _YScaleFactor As Single = 1.0!
    ''' <summary>
    ''' Context menu with a single copy entry, rebuilt on each switch into the read-only look and
    ''' attached to TextBox1.
    ''' </summary>
    Private _cms_Box As ContextMenuStrip
    Private _strTextToolTip As String = String.Empty
    Private _blnToolTipVisible As Boolean = True

    ''' <summary>
    ''' Shared by every instance; while a message is empty the code falls back to its built-in
    ''' French text.
    ''' </summary>
    Private Shared _Msg_IncorrectValue As String = ""
    Private Shared _Msg_MinMax As String = ""
    Private Shared _Msg_Copy As String = ""
    Private Shared _Msg_Overflow As String = ""

    ''' <summary>
    ''' Strings longer than this many characters are not put into TextBox1: f_afficher_String shows
    ''' a placeholder instead and switches to overflow mode.
    ''' </summary>
    Private Const ctOverflowLength As Integer = 2500

    Private _strToolTipRButton As String = String.Empty
    Private _strToolTipLButton As String = String.Empty
    Private _strToolTipRButton2 As String = String.Empty
    ''' <summary>
    ''' Which button's tooltip is currently set: 0 none, 1 left, 2 right, 3 second right;
    ''' OnMouseMove calls SetToolTip only when the pointer reaches a different button.
    ''' </summary>
    Private _intLastTootTip As Int32 = 0

#End Region

#Region "Constructeur/Desctructeur/Initialisateurs"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Dispose(Boolean) calls this. It detaches the
    ''' binding handlers picked by the current BoxDataType, as BindData attached them.
    ''' </summary>
    Private Sub f_Liberer_Ressources()

        If _ColorMan IsNot Nothing Then
            _ColorMan.Dispose()
        End If

        If _BindData IsNot Nothing Then
            Select Case _BoxDataType
                Case eTextBoxDataType.Integer
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_Integer
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_Integer

                Case eTextBoxDataType.Decimal
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_Decimal
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_Decimal

                Case Else
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_String
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_String

            End Select
        End If
    End Sub

#End Region

#Region "Méthodes privées"

    ''' <summary>
    ''' Places a popup of FormSize at the button's screen position, pulled back inside the working
    ''' area. Example: button at screen X 1800, popup width 300, working area right 1920: 1800 + 300
    ''' exceeds 1920, so X becomes 1620. The popup's top-left starts on the button itself, not below
    ''' it.
    ''' </summary>
    Private Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As Point
        Dim BtnScreen As Rectangle
        Dim ScreenWorkingArea As Rectangle
        Dim PopLocation As Point

        BtnScreen = RectangleToScreen(BtnBounds)

        ' SystemInformation.WorkingArea is the primary screen's work area, so the clamping uses
        ' that screen whichever screen holds the control.
        ScreenWorkingArea = SystemInformation.WorkingArea
        PopLocation = New Point

        'Calcul du X du popup
        If (BtnScreen.Left + FormSize.Width) > ScreenWorkingArea.Right Then
            PopLocation.X = ScreenWorkingArea.Right - FormSize.Width
        Else
            PopLocation.X = BtnScreen.Left
        End If

        'Calcul du Y du popup
        If (BtnScreen.Top + FormSize.Height) > ScreenWorkingArea.Bottom Then
            PopLocation.Y = ScreenWorkingArea.Bottom - FormSize.Height
        Else
            PopLocation.Y = BtnScreen.Top
        End If

        Return PopLocation
    End Function

    ''' <summary>
    ''' Font mode divides CurrentAutoScaleDimensions by 6 by 13, so 7 by 15 gives about 1.17 and
    ''' 1.15; Dpi mode divides by 96, so 120 dpi gives 1.25 on both axes. No parent form, empty
    ''' dimensions, any other mode or Autoscaling off all give 1.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()
        Dim CurrentDimension As SizeF
        Dim BaseDimension As SizeF

        If _AutoScaling = False Then
            _XScaleFactor = 1
            _YScaleFactor = 1
        Else
            If ParentForm Is Nothing Then
                _XScaleFactor = 1
                _YScaleFactor = 1
            ElseIf ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
                _XScaleFactor = 1
                _YScaleFactor = 1
            Else
                If ParentForm.AutoScaleMode = AutoScaleMode.Font Then
                    CurrentDimension = ParentForm.CurrentAutoScaleDimensions
                    BaseDimension.Width = 6.0!
                    BaseDimension.Height = 13.0!

                    _XScaleFactor = CurrentDimension.Width / BaseDimension.Width
                    _YScaleFactor = CurrentDimension.Height / BaseDimension.Height
                ElseIf ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
                    CurrentDimension = ParentForm.CurrentAutoScaleDimensions
                    BaseDimension.Width = 96.0!
                    BaseDimension.Height = 96.0!

                    _XScaleFactor = CurrentDimension.Width / BaseDimension.Width
                    _YScaleFactor = CurrentDimension.Height / BaseDimension.Height
                Else
                    _XScaleFactor = 1
                    _YScaleFactor = 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills in default images from the resImages resources only for visible buttons that have
    ''' none. A hidden button's image is set to Nothing, so an image assigned while its button is
    ''' hidden is dropped at the next paint. The ResourceManager is created once, on first need.
    ''' </summary>
    Private Sub f_LoadIcons()
        Dim objResMan As ResourceManager = Nothing
        Dim ico As Icon

        If _LbtnVisible = True Then
            If _LbtnImage Is Nothing Then
                objResMan = New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                ' The left and second right defaults are stored as icons and converted to bitmaps;
                ' the right default is read directly as an image.
                ico = DirectCast(objResMan.GetObject("LeftButtonIcon"), Icon)
                If ico Is Nothing Then
                    _LbtnImage = Nothing
                Else
                    _LbtnImage = ico.ToBitmap
                End If
            End If
        Else
            _LbtnImage = Nothing
        End If

        ' The right image is also needed when its slot is kept for layout beside a visible second
        ' button.
        If _RbtnVisible = True OrElse (_Rbtn2Visible = True AndAlso _KeepRbtnSpace = True) Then
            If _RbtnImage Is Nothing Then
                If objResMan Is Nothing Then
                    objResMan = New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                End If
                _RbtnImage = CType(objResMan.GetObject("picker"), Image)
            End If
        Else
            _RbtnImage = Nothing
        End If

        If _Rbtn2Visible = True Then
            If _Rbtn2Image Is Nothing Then
                If objResMan Is Nothing Then
                    objResMan = New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                End If
                ico = DirectCast(objResMan.GetObject("RightButton2Icon"), Icon)
                If ico Is Nothing Then
                    _Rbtn2Image = Nothing
                Else
                    _Rbtn2Image = ico.ToBitmap
                End If
            End If
        Else
            _Rbtn2Image = Nothing
        End If

        _ImageLoaded = True
    End Sub

    ''' <summary>
    ''' Paints the caption in the strip left of TextBox1, narrowed by the left button and a 3-pixel
    ''' gap when that button is shown, in ForeColor, or GrayText when disabled. Multiline boxes
    ''' top-align the caption 2 pixels down; single-line ones centre it vertically.
    ''' </summary>
    Private Sub f_Draw_Label(ByVal g As Graphics)

        Dim LabelBox As SolidBrush
        Dim LabelBounds As New Rectangle
        Dim LineStart As New Point
        Dim LineEnd As New Point

        If Me.Enabled = True Then
            LabelBox = New SolidBrush(Me.ForeColor)
        Else
            LabelBox = New SolidBrush(SystemColors.GrayText)
        End If

        LabelBounds.X = 0
        If TextBox1.Multiline = True Then
            LabelBounds.Y = 2
        Else
            LabelBounds.Y = 0
        End If

        If Me._LbtnVisible Then
            LabelBounds.Width = TextBox1.Left - _LbtnBounds.Width - 3
        Else
            LabelBounds.Width = TextBox1.Left
        End If
        LabelBounds.Height = Me.Height

        _LabelFormat.Alignment = _LabelAlignment

        If TextBox1.Multiline = True Then
            _LabelFormat.LineAlignment = StringAlignment.Near
        Else
            _LabelFormat.LineAlignment = StringAlignment.Center
        End If

        g.DrawString(_LabelText, _LabelFont, LabelBox, LabelBounds, _LabelFormat)

        ' The underline runs along the control's last pixel row, from 0 to the caption width, in
        ' LineColor.
        If _LabelUnderline Then
            Dim PenLabel As Pen

            LineStart.X = 0
            LineStart.Y = Me.Height - 1
            LineEnd.X = LabelBounds.Width
            LineEnd.Y = Me.Height - 1
            PenLabel = New Pen(_LineColor)
            g.DrawLine(PenLabel, LineStart, LineEnd)
            PenLabel.Dispose()
        End If
        LabelBox.Dispose()

    End Sub

    ''' <summary>
    ''' Sizes TextBox1 from BoxLeft, BoxWidth and the width the visible right buttons take, each
    ''' button adding its own width and a 3-pixel gap.
    ''' </summary>
    Private Sub f_Position_TextBox()
        Dim BoxLeft As Integer
        Dim BoxWidth As Integer
        Dim RightButtonMargin As Integer
        Dim RightButtonTotalWidth As Integer

        ' Single times Integer stored into an Integer is rounded by VB's implicit conversion, e.g.
        ' 100 times 1.25 gives 125.
        BoxLeft = _BoxLeft * _XScaleFactor
        BoxWidth = _BoxWidth * _XScaleFactor
        RightButtonMargin = _SizeBetweenRightButtons * _XScaleFactor

        ' Example: both right buttons 16 wide with gap 6 at scale 1 reserve 16 + 3 + 16 + 6 = 41;
        ' the second button alone, without kept space, reserves 19.
        If _Rbtn2Visible Then
            If _RbtnVisible OrElse _KeepRbtnSpace Then
                RightButtonTotalWidth = _RbtnBounds.Width + 3 + _Rbtn2Bounds.Width + RightButtonMargin
            Else
                RightButtonTotalWidth = _Rbtn2Bounds.Width + 3
            End If
        ElseIf _RbtnVisible Then
            RightButtonTotalWidth = _RbtnBounds.Width + 3
        Else
            RightButtonTotalWidth = 0
        End If

        With TextBox1
            .Font = Me.Font

            .Top = 0

            ' Fixed left: the width is capped so the box never runs under the buttons, e.g.
            ' control 300, left 120, reserve 19 gives min(100, 161) = 100. Right-aligned: control
            ' 300, width 100, reserve 19 puts Left at 181.
            If _BoxLeft > -1 Then
                .Left = BoxLeft
                .Width = Math.Min(BoxWidth, (Me.Width - BoxLeft - RightButtonTotalWidth))
            Else
                .Left = Me.Width - BoxWidth - RightButtonTotalWidth
                .Width = BoxWidth
            End If
        End With

    End Sub

    ''' <summary>
    ''' Draws each visible button: a plain black rectangle when it has no image, otherwise its image
    ''' scaled to the bounds, over a pushed highlight while pressed, or a greyed rendering from the
    ''' color manager when disabled.
    ''' </summary>
    Private Sub f_Draw_Buttons(ByVal g As Graphics)
        Dim BtnPen As Pen


        If _LbtnVisible Then
            If _LbtnImage Is Nothing Then
                BtnPen = New Pen(Color.Black, 1)

                g.DrawRectangle(BtnPen, _LbtnBounds)
                BtnPen.Dispose()
            Else
                If _LbtnClic Then
                    _ColorMan.DrawButtonHighlight(g, _LbtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If _LbtnEnabled Then
                    g.DrawImage(_LbtnImage, _LbtnBounds, _
                                New Rectangle(0, 0, _LbtnImage.Width, _LbtnImage.Height), _
                                GraphicsUnit.Pixel)
                Else
                    _ColorMan.DrawImageDisabled(g, _LbtnImage, _LbtnBounds, Me.BackColor)
                End If
            End If
        End If

        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                BtnPen = New Pen(Color.Black, 1)

                g.DrawRectangle(BtnPen, _RbtnBounds)
                BtnPen.Dispose()
            Else
                If _RbtnClic Then
                    _ColorMan.DrawButtonHighlight(g, _RbtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If _RbtnEnabled Then
                    g.DrawImage(_RbtnImage, _RbtnBounds, _
                                New Rectangle(0, 0, _RbtnImage.Width, _RbtnImage.Height), _
                                GraphicsUnit.Pixel)
                Else
                    _ColorMan.DrawImageDisabled(g, _RbtnImage, _RbtnBounds, Me.BackColor)
                End If

            End If
        End If

        If _Rbtn2Visible Then
            If _Rbtn2Image Is Nothing Then
                BtnPen = New Pen(Color.Black, 1)
                g.DrawRectangle(BtnPen, _Rbtn2Bounds)
                BtnPen.Dispose()
            Else
                If _Rbtn2Clic Then
                    _ColorMan.DrawButtonHighlight(g, _Rbtn2Bounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If _Rbtn2Enabled Then
                    g.DrawImage(_Rbtn2Image, _Rbtn2Bounds)

                    g.DrawImage(_Rbtn2Image, _Rbtn2Bounds, _
                                New Rectangle(0, 0, _Rbtn2Image.Width, _Rbtn2Image.Height), _
                                GraphicsUnit.Pixel)
                Else
                    _ColorMan.DrawImageDisabled(g, _Rbtn2Image, _Rbtn2Bounds, Me.BackColor)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds _BoxFormat and _BoxRegex for the current type. Decimal pads the pattern with zeros
    ''' to DecimalDigits: two digits with thousands pads "#,0." to 6 characters, "#,0.00"; without
    ''' thousands "0." to 4, "0.00". Units become quoted literals, so a right unit "kg" gives 0.00
    ''' "kg" followed by the space added at the end.
    ''' </summary>
    Private Sub f_Init_BoxFormat()

        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                _BoxRegex = Nothing

                If _ThousandsVisible Then
                    _BoxFormat = New String("#,0".ToCharArray())
                Else
                    _BoxFormat = New String("0".ToCharArray())
                End If

                If _LeftUnit.Length > 0 Then
                    ' Quoting keeps characters of the unit from being read as format specifiers.
                    _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                End If

                If _RightUnit.Length > 0 Then
                    _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                End If

                _BoxFormat += " "

            Case eTextBoxDataType.Decimal
                _BoxRegex = Nothing

                If _ThousandsVisible Then
                    _BoxFormat = New String("#,0.".ToCharArray()).PadRight(_DecimalDigits + 4, "0"c)
                Else
                    _BoxFormat = New String("0.".ToCharArray()).PadRight(_DecimalDigits + 2, "0"c)
                End If

                If _LeftUnit.Length > 0 Then
                    _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                End If

                If _RightUnit.Length > 0 Then
                    _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                End If

                _BoxFormat += " "

            ' Time entries are read by the regex; _BoxFormat only carries the right unit, and
            ' f_Afficher_MinTimeSpan appends _RightUnit itself.
            Case eTextBoxDataType.MinTimeSpan
                _BoxRegex = New Regex("^((?<day>\d+)[dj])?((?<hour>\d+)[h:])?((?<min>\d+)m?)?$", RegexOptions.IgnoreCase)

                _BoxFormat = ""

                If _RightUnit.Length > 0 Then
                    _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                End If

            Case Else
                _BoxRegex = Nothing

                _BoxFormat = ""
        End Select

        _FormatLoaded = True

    End Sub

    ''' <summary>
    ''' Storage forms: integers without grouping, decimals with up to ten fraction digits and "."
    ''' whatever the culture, e.g. 1234.5 formatted in a comma-decimal culture as "1234,5" is stored
    ''' as "1234.5".
    ''' </summary>
    Private Function f_Format_Integer_ISO(ByVal p_long As Long) As String
        Return p_long.ToString("0")
    End Function

    Private Function f_Format_Decimal_ISO(ByVal p_double As Double) As String
        Return p_double.ToString("0.##########").Replace(",", ".")
    End Function

    ''' <summary>
    ''' Null, empty and unparsable text all give 0, so displaying or reading odd stored text never
    ''' throws.
    ''' </summary>
    Private Function f_Convertir_String_To_Long(ByVal p_Text As String) As Long
        Dim longValue As Long

        If p_Text Is Nothing Then Return 0
        If p_Text.Length = 0 Then Return 0

        Try
            longValue = Long.Parse(p_Text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowThousands)
        Catch
            longValue = 0
        End Try
        Return longValue
    End Function

    Private Function f_Convertir_String_To_Double(ByVal p_Text As String) As Double
        Dim doubleValue As Double

        If p_Text Is Nothing Then Return 0.0
        If p_Text.Length = 0 Then Return 0.0

        ' Turns the stored "." back into the culture separator before a culture-dependent parse:
        ' "1234.5" becomes "1234,5" in a comma-decimal culture and parses to 1234.5.
        p_Text = p_Text.Replace(".", _NumberInfo.NumberDecimalSeparator)

        Try
            doubleValue = Double.Parse(p_Text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands)
        Catch
            doubleValue = 0.0
        End Try
        Return doubleValue
    End Function

    ''' <summary>
    ''' Commits text typed in TextBox1 to BoxText in storage form: numbers lose their units and are
    ''' reformatted, time text loses the display unit, strings pass unchanged.
    ''' </summary>
    Private Sub f_ModifierBoxText(ByVal p_Text As String)

        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                f_ModifierBoxText_Integer(f_FilterString(p_Text))
            Case eTextBoxDataType.Decimal
                f_ModifierBoxText_Decimal(f_FilterString(p_Text))
            Case eTextBoxDataType.MinTimeSpan
                ' Only the unit that f_Afficher_MinTimeSpan appends to "h:mm" is removed; typed letters stay.
                Dim l_Duree As Match = Regex.Match(p_Text.Trim(), "^(\d+:\d{2})\s*" & Regex.Escape(_RightUnit) & "$")
                If _RightUnit.Length > 0 AndAlso l_Duree.Success Then p_Text = l_Duree.Groups(1).Value
                f_ModifierBoxText_String(p_Text)
            Case Else
                f_ModifierBoxText_String(p_Text)
        End Select

    End Sub

    ''' <summary>
    ''' Empty input stays empty only under ZeroEmptyYes; otherwise it, like any unparsable text,
    ''' becomes "0". BoxText is assigned only on change, which spares a redisplay and a write to the
    ''' binding.
    ''' </summary>
    Private Sub f_ModifierBoxText_Integer(ByVal p_Text As String)
        Dim longValue As Long
        Dim strText As String

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                strText = ""
            Else
                longValue = f_Convertir_String_To_Long(p_Text)
                strText = f_Format_Integer_ISO(longValue)
            End If
        Else
            longValue = f_Convertir_String_To_Long(p_Text)
            strText = f_Format_Integer_ISO(longValue)
        End If

        If _BoxText <> strText Then BoxText = strText

    End Sub

    ''' <summary>
    ''' Same rules as the integer path, with the result in "." form: "12,50" in a comma-decimal
    ''' culture without thousands parses to 12.5 and is stored as "12.5".
    ''' </summary>
    Private Sub f_ModifierBoxText_Decimal(ByVal p_Text As String)
        Dim doubleValue As Double
        Dim strText As String

        ' Displayed group separators are dropped and the decimal separator is put in the stored
        ' "." form before conversion.
        If _ThousandsVisible AndAlso _NumberInfo.NumberGroupSeparator.Length > 0 Then
            p_Text = p_Text.Replace(_NumberInfo.NumberGroupSeparator, "").Replace(_NumberInfo.NumberDecimalSeparator, ".")
        End If

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                strText = ""
            Else
                doubleValue = f_Convertir_String_To_Double(p_Text)
                strText = f_Format_Decimal_ISO(doubleValue)
            End If
        Else
            doubleValue = f_Convertir_String_To_Double(p_Text)
            strText = f_Format_Decimal_ISO(doubleValue)
        End If

        If _BoxText <> strText Then BoxText = strText

    End Sub

    ''' <summary>
    ''' While in overflow TextBox1 holds the placeholder rather than the value, so nothing read from
    ''' it may overwrite _BoxText.
    ''' </summary>
    Private Sub f_ModifierBoxText_String(ByVal p_Text As String)
        If Not _Overflow Then
            If _BoxText <> p_Text Then BoxText = p_Text
        End If
    End Sub

    ''' <summary>
    ''' Removes every occurrence of either unit anywhere in the text, then trims: "12 kg" with right
    ''' unit "kg" becomes "12".
    ''' </summary>
    Private Function f_FilterString(ByVal p_Text As String) As String

        If LeftUnit.Length > 0 Then p_Text = p_Text.Replace(LeftUnit, "")
        If RightUnit.Length > 0 Then p_Text = p_Text.Replace(RightUnit, "")

        p_Text = p_Text.Trim()

        Return p_Text
    End Function

    ''' <summary>
    ''' Pushes _BoxText to TextBox1 through the routine for the type; derived types can replace it,
    ''' and Cancel and Escape use it to throw away unsaved typing.
    ''' </summary>
    Protected Overridable Sub f_Afficher_Valeur()
        If (_BoxText Is Nothing) OrElse IsDBNull(_BoxText) Then
            TextBox1.Text = ""
        Else
            Select Case _BoxDataType
                Case eTextBoxDataType.Integer
                    f_Afficher_Integer()
                Case eTextBoxDataType.Decimal
                    f_Afficher_Decimal()
                Case eTextBoxDataType.MinTimeSpan
                    f_Afficher_MinTimeSpan()
                Case Else
                    f_afficher_String()
            End Select
        End If
    End Sub

    Private Sub f_Afficher_Integer()
        Dim longValue As Long

        ' Example: 1234 with format "#,0 " in a culture grouping by "," shows "1,234 "; a stored
        ' "0" shows an empty box under ZeroYesHide.
        If _ZeroValue = eTextBoxZero.ZeroEmptyYes AndAlso _BoxText.Length = 0 Then
            TextBox1.Text = ""
        Else
            longValue = f_Convertir_String_To_Long(_BoxText)

            If Not _FormatLoaded Then f_Init_BoxFormat()

            If longValue = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                TextBox1.Text = ""
            Else
                TextBox1.Text = longValue.ToString(_BoxFormat)
            End If
        End If
    End Sub

    Private Sub f_Afficher_Decimal()
        Dim doubleValue As Double

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes AndAlso _BoxText.Length = 0 Then
            TextBox1.Text = ""
        Else
            doubleValue = f_Convertir_String_To_Double(_BoxText)

            If Not _FormatLoaded Then f_Init_BoxFormat()

            If doubleValue = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                TextBox1.Text = ""
            Else
                TextBox1.Text = doubleValue.ToString(_BoxFormat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored text as a duration and shows total hours and minutes. Words are shortened
    ''' first, so "1 jour 2h" becomes "1j2h". "1d2h30" gives 1 x 1440 + 2 x 60 + 30 = 1590 minutes,
    ''' shown as "26:30" plus RightUnit; a bare "1590" is all minutes and shows the same. Text the
    ''' regex cannot read counts as 0 minutes.
    ''' </summary>
    Private Sub f_Afficher_MinTimeSpan()
        Dim Day As Integer
        Dim Hour As Integer
        Dim Min As Integer
        Dim Minutes As Double
        Dim strSaisie As String
        Dim Result As Match
        Dim Duree As TimeSpan

        If Not _FormatLoaded Then
            f_Init_BoxFormat()
        End If

        strSaisie = _BoxText.ToLower().Replace("min", "m").Replace("day", "d").Replace("jour", "j").Replace(" ", "")
        Result = _BoxRegex.Match(strSaisie)
        Day = CInt(Val(Result.Groups("day").Value))
        Hour = CInt(Val(Result.Groups("hour").Value))
        Min = CInt(Val(Result.Groups("min").Value))
        Minutes = (Day * 1440) + (Hour * 60) + Min

        If Minutes = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
            TextBox1.Text = ""
        Else
            Duree = TimeSpan.FromMinutes(Minutes)

            ' Flooring TotalHours keeps whole days in the hour count instead of wrapping at 24.
            TextBox1.Text = Math.Floor(Duree.TotalHours).ToString() & ":" & Duree.Minutes.ToString().PadLeft(2, "0"c)

            If _RightUnit.Length > 0 Then
                TextBox1.Text &= _RightUnit
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags overflow before writing the placeholder, so the TextChanged it raises cannot store the
    ''' placeholder into _BoxText; leaving overflow clears the flag first and restores the normal
    ''' look.
    ''' </summary>
    Private Sub f_afficher_String()
        If _BoxText.Length > ctOverflowLength Then
            If Not _Overflow Then
                _Overflow = True
                f_Basculer_ReadOnly()
            End If

            If _Msg_Overflow.Length > 0 Then
                TextBox1.Text = "< " & _Msg_Overflow & " >"
            Else
                TextBox1.Text = "< Le texte est trop long pour être affiché. >"
            End If
        Else
            If _Overflow Then
                _Overflow = False
                f_Basculer_ReadOnly()
            End If

            TextBox1.Text = _BoxText
        End If
    End Sub

    ''' <summary>
    ''' Applies the read-only look when _ReadOnly or _Overflow holds: not selectable, RO colors and
    ''' a fresh copy-only context menu, the previous one being disposed; otherwise it restores the
    ''' edit colors and removes the menu.
    ''' </summary>
    Private Sub f_Basculer_ReadOnly()
        If _ReadOnly OrElse _Overflow Then
            Me.SetStyle(ControlStyles.Selectable, False)
            TextBox1.BackColor = _BoxRoBackColor
            TextBox1.ForeColor = _BoxRoForeColor
            If _cms_Box IsNot Nothing Then _cms_Box.Dispose()
            _cms_Box = New ContextMenuStrip
            If _Msg_Copy.Length > 0 Then
                _cms_Box.Items.Add(_Msg_Copy, Nothing, AddressOf Me.cms_Copier)
            Else
                _cms_Box.Items.Add("Copier", Nothing, AddressOf Me.cms_Copier)
            End If
            TextBox1.ContextMenuStrip = _cms_Box
        Else
            Me.SetStyle(ControlStyles.Selectable, True)
            TextBox1.BackColor = _BoxBackColor
            TextBox1.ForeColor = _BoxForeColor
            TextBox1.ContextMenuStrip = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Overload for callers that only need the verdict; messages and selection happen as in the
    ''' full version.
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String) As Boolean
        Dim p_Value As Object = Nothing
        Return f_Valider_Saisie(p_Text, p_Value)
    End Function

    ''' <summary>
    ''' Checks text after stripping units. Integer and Decimal report problems in a message box and
    ''' select the whole entry; every other type, MinTimeSpan included, is accepted and returned as
    ''' its filtered text.
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                Return f_Valider_Saisie_Integer(f_FilterString(p_Text), p_Value)
            Case eTextBoxDataType.Decimal
                Return f_Valider_Saisie_Decimal(f_FilterString(p_Text), p_Value)
            Case Else
                Return f_Valider_Saisie_String(f_FilterString(p_Text), p_Value)
        End Select

    End Function

    ''' <summary>
    ''' Empty counts as 0. Zero is accepted unless ZeroValue is ZeroNo and is never compared with
    ''' the bounds: with MinValue 5, an entry of 0 passes under ZeroYesHide while 3 is refused.
    ''' Parse errors show the incorrect-value message, range errors the min/max message.
    ''' </summary>
    Private Function f_Valider_Saisie_Integer(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        Dim longValue As Long

        If p_Text.Length = 0 Then
            longValue = 0
        Else
            Try
                longValue = Long.Parse(p_Text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowThousands)
            Catch
                TextBox1.Select(0, TextBox1.Text.Length)
                f_Afficher_message(2)
                Return False
            End Try
        End If

        If longValue = 0 Then
            If _ZeroValue = eTextBoxZero.ZeroNo Then
                TextBox1.Select(0, TextBox1.Text.Length)
                f_Afficher_message(1)
                Return False
            End If
        ElseIf longValue < _MinValue Or longValue > _MaxValue Then
            TextBox1.Select(0, TextBox1.Text.Length)
            f_Afficher_message(1)
            Return False
        End If

        p_Value = longValue

        Return True
    End Function

    ''' <summary>
    ''' Same rules as the integer check, with a culture-dependent Double parse and the Integer
    ''' bounds compared as doubles.
    ''' </summary>
    Private Function f_Valider_Saisie_Decimal(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        Dim doubleValue As Double

        If p_Text.Length = 0 Then
            doubleValue = 0.0
        Else
            Try
                doubleValue = Double.Parse(p_Text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands)
            Catch
                TextBox1.Select(0, TextBox1.Text.Length)
                f_Afficher_message(2)
                Return False
            End Try
        End If

        If doubleValue = 0.0 Then
            If _ZeroValue = eTextBoxZero.ZeroNo Then
                TextBox1.Select(0, TextBox1.Text.Length)
                f_Afficher_message(1)
                Return False
            End If
        ElseIf doubleValue < _MinValue Or doubleValue > _MaxValue Then
            TextBox1.Select(0, TextBox1.Text.Length)
            f_Afficher_message(1)
            Return False
        End If

        p_Value = doubleValue

        Return True
    End Function

    Private Function f_Valider_Saisie_String(ByVal p_Text As String, ByRef p_Value As Object) As Boolean
        p_Value = p_Text
        Return True
    End Function

    ''' <summary>
    ''' Index 1 builds the range message, any other index the incorrect-value one. In a custom range
    ''' message %1 and %2 take MinValue and MaxValue formatted with _BoxFormat, e.g. 1 and 100 with
    ''' format "0 " give "1 " and "100 ". The box's LabelText is the title.
    ''' </summary>
    Private Sub f_Afficher_message(ByVal Index As Integer)
        Dim strMsg As String

        Select Case Index
            Case 1
                If _Msg_MinMax.Length > 0 Then
                    strMsg = _Msg_MinMax.Replace("%1", _MinValue.ToString(_BoxFormat))
                    strMsg = strMsg.Replace("%2", _MaxValue.ToString(_BoxFormat))
                Else
                    strMsg = "La valeur doit être comprise entre " & _MinValue.ToString(_BoxFormat) & " et " & _MaxValue.ToString(_BoxFormat) & "."
                End If
            Case Else
                If _Msg_IncorrectValue.Length > 0 Then
                    strMsg = _Msg_IncorrectValue
                Else
                    strMsg = "Valeur incorrecte."
                End If
        End Select

        MsgBox(strMsg, MsgBoxStyle.Exclamation, LabelText)

    End Sub

    ''' <summary>
    ''' In read-only or overflow mode the event fires without validation; otherwise the typed text
    ''' must pass f_Valider_Saisie and is committed first, so handlers read the new BoxText. A
    ''' refusal puts focus back in the box and no event fires.
    ''' </summary>
    Protected Sub f_Action_LbtnClic()

        If _LbtnVisible Then
            If _LbtnEnabled Then
                If _ReadOnly OrElse _Overflow Then
                    RaiseEvent LeftButtonClick(Me, New EventArgs)
                Else
                    If f_Valider_Saisie(TextBox1.Text) Then
                        f_ModifierBoxText(TextBox1.Text)

                        RaiseEvent LeftButtonClick(Me, New EventArgs)
                    Else
                        TextBox1.Focus()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same sequence as the left button, for the right button; F7 reaches it from the keyboard too.
    ''' </summary>
    Protected Sub f_Action_RbtnClic()

        If _RbtnVisible Then
            If _RbtnEnabled Then
                If _ReadOnly OrElse _Overflow Then
                    RaiseEvent RightButtonClick(Me, New EventArgs)
                Else
                    If f_Valider_Saisie(TextBox1.Text) Then
                        f_ModifierBoxText(TextBox1.Text)

                        RaiseEvent RightButtonClick(Me, New EventArgs)
                    Else
                        TextBox1.Focus()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same sequence for the second right button, whose event carries no arguments.
    ''' </summary>
    Protected Sub f_Action_Rbtn2Clic()

        If _Rbtn2Visible Then
            If _Rbtn2Enabled Then
                If _ReadOnly OrElse _Overflow Then
                    RaiseEvent RightButton2Click()
                Else
                    If f_Valider_Saisie(TextBox1.Text) Then
                        f_ModifierBoxText(TextBox1.Text)

                        RaiseEvent RightButton2Click()
                    Else
                        TextBox1.Focus()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns off the hover tooltip on TextBox1; the button tooltips do not depend on it.
    ''' </summary>
    Public Property ShowTooltipOnText() As Boolean
        Get
            Return _blnToolTipVisible
        End Get
        Set(ByVal value As Boolean)
            _blnToolTipVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Shown by OnMouseMove while the pointer is over the enabled right button; empty text shows no
    ''' tooltip.
    ''' </summary>
    Public Property ToolTipRButton() As String
        Get
            Return _strToolTipRButton
        End Get
        Set(ByVal value As String)
            _strToolTipRButton = value
        End Set
    End Property

    Public Property ToolTipLButton() As String
        Get
            Return _strToolTipLButton
        End Get
        Set(ByVal value As String)
            _strToolTipLButton = value
        End Set
    End Property

    Public Property ToolTipRButton2() As String
        Get
            Return _strToolTipRButton2
        End Get
        Set(ByVal value As String)
            _strToolTipRButton2 = value
        End Set
    End Property

#End Region

#Region "Propriétés masquées"

    ''' <summary>
    ''' Texte affiché à l'écran dans la partie 'box' du controle
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Overloads Property Text() As String
        Get
            ' Returns what TextBox1 shows, formatted and with units, not the stored BoxText.
            Return TextBox1.Text
        End Get
        Set(ByVal Value As String)
            ' Validation only shows its message and selection here; f_ModifierBoxText commits the
            ' value either way, turning an unparsable number into 0.
            f_Valider_Saisie(Value)
            f_ModifierBoxText(Value)
        End Set
    End Property

#End Region

#Region "Propriétés affichées"

    ''' <summary>
    ''' Valeur contenue dans le controle.
    ''' </summary>
    <Bindable(True), _
     Category("Box"), _
     Description("La valeur contenue dans ce controle."), _
     DefaultValue("")> _
Public Property BoxText() As String
        Get
            Return _BoxText
        End Get
        Set(ByVal Value As String)
            ' Stored with no conversion, so callers pass storage form ("." decimals, no units);
            ' the value is then displayed and written to the bound source.
            _BoxText = Value
            f_Afficher_Valeur()
            If _BindData IsNot Nothing Then
                _BindData.WriteValue()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Position gauche de la partie 'boite' du controle
    ''' </summary>
    <Category("Box"), _
     DefaultValue(-1), _
    Description("Position gauche de la partie 'boite' du controle.")> _
Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal Value As Integer)
            _BoxLeft = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Largeur de la partie 'boite' du controle
    ''' </summary>
    <DefaultValue(100), _
     Category("Box"), _
     Description("Largeur de la partie 'boite' du controle.")> _
Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Integer)
            _BoxWidth = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Active ou non la mise à l'échelle automatique par rapport aux propriétés d'affichage de l'ordinateur.
    ''' </summary>
    <Description("Active ou non la mise à l'échelle automatique par rapport aux propriétés d'affichage de l'ordinateur."), _
    Category("Box"), _
    DefaultValue(True)> _
    Public Property Autoscaling() As Boolean
        Get
            Return _AutoScaling
        End Get
        Set(ByVal value As Boolean)
            ' Takes effect at the next paint, when f_Init_ScaleFactor runs again.
            _AutoScaling = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Style de la bordure du controle
    ''' </summary>
    <Category("Box"), _
     DefaultValue(GetType(System.Windows.Forms.BorderStyle), "FixedSingle"), _
     Description("Style de la bordure du controle.")> _
    Public Overloads Property BorderStyle() As BorderStyle
        Get
            Return TextBox1.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            TextBox1.BorderStyle = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indique la position du début du texte sélectionné.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Property SelectionStart() As Integer
        Get
            Return TextBox1.SelectionStart
        End Get
        Set(ByVal Value As Integer)
            TextBox1.SelectionStart = Value
        End Set
    End Property

    ''' <summary>
    ''' Longueur du texte sélectionné dans le contrôle.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Property SelectionLength() As Integer
        Get
            Return TextBox1.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            TextBox1.SelectionLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Indique la chaîne de caractères sélectionnés dans le contrôle.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads Property SelectedText() As String
        Get
            Return TextBox1.SelectedText
        End Get
        Set(ByVal Value As String)
            ' Inserted text is committed at once through the same check and commit as a validated
            ' entry.
            TextBox1.SelectedText = Value
            f_Valider_Saisie(TextBox1.Text)
            f_ModifierBoxText(TextBox1.Text)
        End Set
    End Property

    <Category("Box"), _
     DefaultValue(GetType(System.Windows.Forms.HorizontalAlignment), "Left"), _
     Description("Alignement horizontal du texte.")> _
Public Overloads Property TextAlign() As HorizontalAlignment
        Get
            Return TextBox1.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            TextBox1.TextAlign = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' f_Draw_Label and OnPaint read this to choose the caption alignment and which of box and
    ''' control sets the height.
    ''' </summary>
    <Category("Box"), _
     DefaultValue(False), _
     Description("Autorise ou non la saisie d'un texte sur plusieurs lignes.")> _
Public Overloads Property Multiline() As Boolean
        Get
            Return TextBox1.Multiline
        End Get
        Set(ByVal Value As Boolean)
            TextBox1.Multiline = Value
            Invalidate()
        End Set
    End Property

    <Category("Box"), _
     DefaultValue(GetType(System.Windows.Forms.ScrollBars), "None"), _
     Description("Barres de défilement en multiligne.")> _
Public Overloads Property Scrollbars() As ScrollBars
        Get
            Return TextBox1.ScrollBars
        End Get
        Set(ByVal Value As ScrollBars)
            TextBox1.ScrollBars = Value
        End Set
    End Property

    <Category("Box"), _
     DefaultValue(ControlChars.NullChar), _
     Description("Caractère à afficher pour la saisie d'un mot de passe.")> _
Public Overloads Property PasswordChar() As Char
        Get
            Return TextBox1.PasswordChar
        End Get
        Set(ByVal Value As Char)
            TextBox1.PasswordChar = Value
            Invalidate()
        End Set
    End Property

    <Category("Box"), _
    DefaultValue(GetType(System.Windows.Forms.CharacterCasing), "Normal"), _
    Description("Transformation automatique des caractères en majuscules ou en minuscules.")> _
    Public Overloads Property CharacterCasing() As CharacterCasing
        Get
            Return TextBox1.CharacterCasing
        End Get
        Set(ByVal value As CharacterCasing)
            TextBox1.CharacterCasing = value
        End Set
    End Property

    <Category("Box"), _
    DefaultValue(32767), _
    Description("Longueur maximale du texte saisi (tous types de données).")> _
    Public Overloads Property MaxLength() As Integer
        Get
            Return TextBox1.MaxLength
        End Get
        Set(ByVal value As Integer)
            TextBox1.MaxLength = value
        End Set
    End Property

    <Category("Box"), _
     DefaultValue(2), _
     Description("Nombre de chiffres après la virgule (type décimal).")> _
Public Property DecimalDigits() As Integer
        Get
            Return _DecimalDigits
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 10 fall back to 0; ten also matches the fraction digits of the
            ' storage format.
            If Value >= 0 And Value <= 10 Then
                _DecimalDigits = Value
            Else
                _DecimalDigits = 0
            End If
            _FormatLoaded = False
        End Set
    End Property

    <Category("Box"), _
     DefaultValue(GetType(eTextBoxZero), "ZeroYesHide"), _
     Description("Indique le comportement de la valeur zéro (Type décimal ou entier).")> _
     Public Property ZeroValue() As eTextBoxZero
        Get
            Return _ZeroValue
        End Get
        Set(ByVal Value As eTextBoxZero)
            ' No redisplay happens here; the new rule applies at the next f_Afficher_Valeur or
            ' validation.
            _ZeroValue = Value
        End Set
    End Property

    <Category("Box"), _
     DefaultValue(False), _
     Description("Indique s'il faut afficher le caractère de séparation des milliers (Type décimal ou entier).")> _
    Public Property ThousandsVisible() As Boolean
        Get
            Return _ThousandsVisible
        End Get
        Set(ByVal Value As Boolean)
            _ThousandsVisible = Value
            _FormatLoaded = False
        End Set
    End Property

    ''' <summary>
    ''' Texte de l'unité à ajouter à gauche de la valeur
    ''' </summary>
    <Category("Box"), _
    DefaultValue(""), _
    Description("Texte de l'unité à ajouter à gauche de la valeur (Type décimal ou entier."), _
    Localizable(True)> _
    Public Property LeftUnit() As String
        Get
            Return _LeftUnit
        End Get
        Set(ByVal Value As String)
            _LeftUnit = Value
            _FormatLoaded = False
        End Set
    End Property

    ''' <summary>
    ''' Texte de l'unité à ajouter à droite de la valeur
    ''' </summary>
    <Category("Box"), _
     DefaultValue(""), _
     Description("Texte de l'unité à ajouter à droite de la valeur (Type décimal ou entier."), _
     Localizable(True)> _
Public Property RightUnit() As String
        Get
            Return _RightUnit
        End Get
        Set(ByVal Value As String)
            _RightUnit = Value
            _FormatLoaded = False
        End Set
    End Property

    ''' <summary>
    ''' Type de données de la valeur contenue dans ce controle.
    ''' </summary>
    <Category("Box"), _
    DefaultValue(GetType(eTextBoxDataType), "String"), _
    Description("Type de données de la valeur contenue dans ce controle.")> _
Public Property BoxDataType() As eTextBoxDataType
        Get
            Return _BoxDataType
        End Get
        Set(ByVal Value As eTextBoxDataType)
            ' The format is rebuilt at once. BindData chooses its Format and Parse handlers from
            ' this type, so the type must be set before binding.
            _BoxDataType = Value
            f_Init_BoxFormat()
        End Set
    End Property

    ''' <summary>
    ''' Valeur minimale autorisée en saisie (type décimal ou entier).
    ''' </summary>
    <Category("Box"), _
     DefaultValue(0), _
     Description("Valeur minimale autorisée en saisie (type décimal ou entier).")> _
Public Property MinValue() As Integer
        Get
            Return _MinValue
        End Get
        Set(ByVal Value As Integer)
            ' Used as Integer bounds for both numeric types: SetValue clamps to them and
            ' validation refuses non-zero entries outside them.
            _MinValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Valeur maximale autorisée en saisie (type décimal ou entier).
    ''' </summary>
    <Category("Box"), _
    DefaultValue(Int32.MaxValue), _
    Description("Valeur maximale autorisée en saisie (type décimal ou entier).")> _
Public Property MaxValue() As Integer
        Get
            Return _MaxValue
        End Get
        Set(ByVal Value As Integer)
            _MaxValue = Value
        End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Overflow() As Boolean
        Get
            Return _Overflow
        End Get
    End Property

    <Category("Box"), _
    DefaultValue(False), _
    Description("indique si la valeur est en lecture seule.")> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' The look changes at once through f_Basculer_ReadOnly; TextBox1.ReadOnly is left
            ' alone, typing being blocked by the key handlers instead.
            _ReadOnly = Value
            f_Basculer_ReadOnly()
        End Set
    End Property

#End Region

#Region "Propriétés libellé"

    ''' <summary>
    ''' Texte du libellé devant la boite de saisie de la valeur.
    ''' </summary>
    <Category("Libellé"), _
     DefaultValue(""), _
     Description("Texte du libellé devant la boite de saisie de la valeur."), _
     Localizable(True)> _
Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indique si le libellé doit être souligné.
    ''' </summary>
    <Category("Libellé"), _
    DefaultValue(True), _
    Description("Indique si le libellé doit être souligné.")> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Alignement horizontal du libellé.
    ''' </summary>
    <Category("Libellé"), _
    DefaultValue(GetType(StringAlignment), "Near"), _
    Description("Alignement horizontal du libellé.")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _LabelAlignment = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Fonte du libellé.
    ''' </summary>
    <Category("Libellé"), _
     DefaultValue(""), _
    Description("Fonte du libellé.")> _
    Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal Value As Font)
            _LabelFont = Value
            Invalidate()
        End Set
    End Property


#End Region

#Region "Propriétés couleurs"

    ''' <summary>
    ''' Couleur d'arrière-plan de la partie 'box' du controle
    ''' </summary>
    <Category("Couleurs"), _
     DefaultValue(GetType(Color), "Window"), _
     Description("Indique la couleur d'arrière-plan de la boite de saisie.")> _
Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            ' Always stored, but applied now only while the edit look is active;
            ' f_Basculer_ReadOnly applies it on the way back otherwise.
            _BoxBackColor = Value
            If (_ReadOnly = False) AndAlso (_Overflow = False) Then
                TextBox1.BackColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
     DefaultValue(GetType(Color), "WindowText"), _
     Description("Indique la couleur du texte de la valeur dans la boite de saisie.")> _
Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxForeColor = Value
            If (_ReadOnly = False) AndAlso (_Overflow = False) Then
                TextBox1.ForeColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
     DefaultValue(GetType(Color), "LemonChiffon"), _
     Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule.")> _
Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            ' Mirrors BoxBackColor: applied now only while the read-only look is active.
            _BoxRoBackColor = Value
            If (_ReadOnly OrElse _Overflow) Then
                TextBox1.BackColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
     DefaultValue(GetType(Color), "Black"), _
     Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule.")> _
Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoForeColor = Value
            If (_ReadOnly OrElse _Overflow) Then
                TextBox1.ForeColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
     Description("Indique la couleur de la ligne sous le libellé."), _
     DefaultValue(GetType(Color), "Window")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            _LineColor = Value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Propriétés images"

    ''' <summary>
    ''' Image du bouton gauche
    ''' </summary>
    <Category("Boutons"), _
     DefaultValue(GetType(Image), "nothing"), _
     Description("Image du bouton gauche.")> _
Public Property LbtnImage() As Image
        Get
            Return _LbtnImage
        End Get
        Set(ByVal Value As Image)
            ' Resetting _ImageLoaded sends the next paint through f_LoadIcons, which keeps this
            ' image if the button is visible.
            _LbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Image du bouton droit
    ''' </summary>
    <Category("Boutons"), _
     DefaultValue(GetType(Image), "nothing"), _
     Description("Image du bouton droit.")> _
Public Property RbtnImage() As Image
        Get
            Return _RbtnImage
        End Get
        Set(ByVal Value As Image)
            _RbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), _
     DefaultValue(GetType(Image), "nothing"), _
     Description("Image du deuxième bouton droit.")> _
Public Property Rbtn2Image() As Image
        Get
            Return _Rbtn2Image
        End Get
        Set(ByVal Value As Image)
            _Rbtn2Image = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indique si le bouton gauche doit etre visible
    ''' </summary>
    <Category("Boutons"), _
    DefaultValue(False), _
    Description("Indique si le bouton gauche doit etre visible.")> _
    Public Property LbtnVisible() As Boolean
        Get
            Return _LbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            ' Takes effect at the next paint, which also loads a default image if none is set.
            _LbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indique si le bouton droit doit etre visible
    ''' </summary>
    <Category("Boutons"), _
     DefaultValue(False), _
     Description("Indique si le bouton droit doit etre visible.")> _
Public Property RbtnVisible() As Boolean
        Get
            Return _RbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            _RbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), _
     DefaultValue(False), _
     Description("Indique si le deuxième bouton droit doit être visible.")> _
Public Property Rbtn2Visible() As Boolean
        Get
            Return _Rbtn2Visible
        End Get
        Set(ByVal Value As Boolean)
            _Rbtn2Visible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <Category("Boutons"), _
     DefaultValue(6), _
     Description("Distance entre les deux boutons droits.")> _
Public Property SizeBetweenRightButtons() As Integer
        Get
            Return _SizeBetweenRightButtons
        End Get
        Set(ByVal value As Integer)
            ' Scaled by _XScaleFactor in f_Position_TextBox before it is added to the reserved
            ' width.
            _SizeBetweenRightButtons = value
            Invalidate()
        End Set
    End Property

    <Category("Boutons"), _
     DefaultValue(True), _
     Description("Indique si l'espace du premier bouton droit est conservé.")> _
Public Property KeepRbtnSpace() As Boolean
        Get
            Return _KeepRbtnSpace
        End Get
        Set(ByVal Value As Boolean)
            _KeepRbtnSpace = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indique si le bouton gauche doit etre Enabled
    ''' </summary>
    <Category("Boutons"), _
    DefaultValue(True), _
    Description("Indique si le bouton gauche doit etre Enabled.")> _
    Public Shadows Property LbtnEnabled() As Boolean
        Get
            Return _LbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            ' f_Draw_Buttons picks the greyed rendering from this, and the mouse and tooltip
            ' handlers ignore a disabled button.
            _LbtnEnabled = Value
            _ImageLoaded = False

            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Indique si le bouton droit doit etre Enabled
    ''' </summary>
    <Category("Boutons"), _
    DefaultValue(True), _
    Description("Indique si le bouton droit doit etre Enabled.")> _
Public Shadows Property RbtnEnabled() As Boolean
        Get
            Return _RbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RbtnEnabled = Value
            _ImageLoaded = False

            Me.Invalidate()
        End Set
    End Property


    <Category("Boutons"), _
    DefaultValue(True), _
    Description("Indique si le deuxième bouton droit doit être Enabled.")> _
Public Shadows Property Rbtn2Enabled() As Boolean
        Get
            Return _Rbtn2Enabled
        End Get
        Set(ByVal Value As Boolean)
            _Rbtn2Enabled = Value
            _ImageLoaded = False

            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Propriétés aide"

    ''' <summary>
    ''' Tootip de la box
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ToolTip() As ToolTip
        Get
            Return _ToolTip
        End Get
        Set(ByVal Value As ToolTip)
            ' OnMouseMove creates a ToolTip when none is set, so this is seldom Nothing once the
            ' pointer has crossed the control.
            _ToolTip = Value
        End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DataEntryValidated() As Boolean
        Get
            Return _DataEntryValidated
        End Get
    End Property

#End Region

#Region "Propriétés statiques"

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_IncorrectValue() As String
        Get
            Return _Msg_IncorrectValue
        End Get
        Set(ByVal Value As String)
            _Msg_IncorrectValue = Value
        End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_MinMax() As String
        Get
            Return _Msg_MinMax
        End Get
        Set(ByVal Value As String)
            _Msg_MinMax = Value
        End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_Copy() As String
        Get
            Return _Msg_Copy
        End Get
        Set(ByVal Value As String)
            _Msg_Copy = Value
        End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_Overflow() As String
        Get
            Return _Msg_Overflow
        End Get
        Set(ByVal Value As String)
            _Msg_Overflow = Value
        End Set
    End Property

#End Region

#Region "Propriétés NonUtilisées"

    <Category("Box"), _
    DefaultValue(False), _
    Description("Flag permettant de selectionner la cellule lorsqu'elle possède le focus.")> _
    Public Property SelectOnFocus() As Boolean
        Get
            ' Makes Enter and Click on TextBox1 select its whole text.
            Return _SelectOnFocus
        End Get
        Set(ByVal value As Boolean)
            _SelectOnFocus = value
        End Set
    End Property

#End Region

#Region "Propriétés cachées pour DataGrid"

    <Browsable(False), _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
     Public Property Value() As Object
        Get
            ' Object access by type: Integer as Integer, Decimal as Decimal, anything else as the
            ' raw stored text.
            Return GetValue()
        End Get
        Set(ByVal Value As Object)
            SetValue(Value)
        End Set
    End Property

#End Region

#Region "Propriétés Custom Calrevo"

    ''' <summary>
    ''' Definit le texte du tooltip associée à la box
    ''' </summary>
    <Category("Libellé"), _
    Description("Definit le texte du tooltip associée à la box"), _
    DefaultValue("")> _
    Public Property ToolTipTexte() As String
        Get
            Return Me._strTextToolTip
        End Get
        Set(ByVal value As String)
            ' Only a non-blank text creates the ToolTip component; clearing the text keeps the
            ' existing one.
            Me._strTextToolTip = value
            If Me._strTextToolTip.Trim.Length <> 0 Then
                If Me._ToolTip Is Nothing Then
                    Me._ToolTip = New ToolTip
                End If
            End If
        End Set
    End Property

#End Region

#Region "Méthodes publiques"

    ''' <summary>
    ''' Binds BoxText to DataMember with formatting on; the Format handler turns the source value
    ''' into storage form, and since updates are Never the source is written only when BoxText is
    ''' set.
    ''' </summary>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        _BindData = New Binding("BoxText", DataSource, DataMember, True, DataSourceUpdateMode.Never)
        DataBindings.Add(_BindData)

        Select Case _BoxDataType

            Case eTextBoxDataType.Integer
                AddHandler _BindData.Format, AddressOf OnBindingFormat_Integer
                AddHandler _BindData.Parse, AddressOf OnBindingParse_Integer

            Case eTextBoxDataType.Decimal
                AddHandler _BindData.Format, AddressOf OnBindingFormat_Decimal
                AddHandler _BindData.Parse, AddressOf OnBindingParse_Decimal

            Case Else
                AddHandler _BindData.Format, AddressOf OnBindingFormat_String
                AddHandler _BindData.Parse, AddressOf OnBindingParse_String

        End Select

    End Sub

    ''' <summary>
    ''' Position for a popup of the given size at the left button, kept on screen by
    ''' f_Calculer_PopUp_Location.
    ''' </summary>
    Public Function Get_LeftPopUp_Location(ByVal FormSize As Size) As Point
        Return f_Calculer_PopUp_Location(FormSize, _LbtnBounds)
    End Function

    Public Function Get_RightPopUp_Location(ByVal FormSize As Size) As Point
        Return f_Calculer_PopUp_Location(FormSize, _RbtnBounds)
    End Function

    Public Sub SelectAll()
        If TextBox1.Text.Length > 0 Then
            TextBox1.SelectAll()
        End If
    End Sub

    Public Sub Copy()
        If TextBox1.SelectionLength > 0 Then
            TextBox1.Copy()
        End If
    End Sub

    Public Sub Cut()
        If TextBox1.SelectionLength > 0 Then
            TextBox1.Cut()
        End If
    End Sub

    ''' <summary>
    ''' Pasting is refused in read-only or overflow mode and when the clipboard holds no text.
    ''' </summary>
    Public Sub Paste()
        If (_ReadOnly = False) AndAlso (_Overflow = False) AndAlso Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Then
            TextBox1.Paste()
        End If
    End Sub

    ''' <summary>
    ''' Copies the selection, or the whole box when nothing is selected; in overflow mode that is
    ''' the placeholder text.
    ''' </summary>
    Private Sub cms_Copier(ByVal sender As Object, ByVal e As EventArgs)
        If TextBox1.SelectionLength > 0 Then
            Clipboard.SetText(TextBox1.SelectedText)
        Else
            If TextBox1.TextLength > 0 Then
                Clipboard.SetText(TextBox1.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Discards unsaved typing by redisplaying the stored value.
    ''' </summary>
    Public Sub Cancel()
        f_Afficher_Valeur()
    End Sub

    ''' <summary>
    ''' Scales a width given at base size, e.g. 200 at a factor of 1.25 gives 250, with the factor
    ''' taken from the parent form as it is now.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = CInt(p_Width * _XScaleFactor)
    End Sub

#End Region

#Region "Accès aux valeurs"

    ''' <summary>
    ''' Converts any object by type: Integer uses CInt, Decimal and MinTimeSpan use CDbl, and a
    ''' failed conversion stores zero; other types store ToString, Nothing giving empty text.
    ''' </summary>
    Private Overloads Sub SetValue(ByVal Value As Object)
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                Try
                    SetValue(CInt(Value))
                Catch
                    SetValue(0)
                End Try
            Case eTextBoxDataType.Decimal, eTextBoxDataType.MinTimeSpan
                Try
                    SetValue(CDbl(Value))
                Catch
                    SetValue(0.0)
                End Try
            Case Else
                BoxText = If(Value Is Nothing, "", Value.ToString)
        End Select
    End Sub

    ''' <summary>
    ''' Zero skips the bounds and follows ZeroValue: empty under ZeroEmptyYes, "0" otherwise. Other
    ''' values are clamped: with MinValue 1 and MaxValue 10, 25 is stored as "10".
    ''' </summary>
    Public Overloads Sub SetValue(ByVal Value As Integer)
        Dim strText As String

        If Value = 0 Then
            If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
                strText = ""
            Else
                strText = f_Format_Integer_ISO(0)
            End If
        Else
            If Value < _MinValue Then
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If

            strText = f_Format_Integer_ISO(Value)
        End If

        If Me._BoxText <> strText Then BoxText = strText
    End Sub

    Public Overloads Sub SetValue(ByVal Value As Decimal)
        SetValue(Convert.ToDouble(Value))
    End Sub

    ''' <summary>
    ''' Same rules in double form. A MinTimeSpan box receives its minutes here, so 90, when MaxValue
    ''' allows it, is stored as "90" and shown as "1:30".
    ''' </summary>
    Public Overloads Sub SetValue(ByVal Value As Double)
        Dim strText As String

        If Value = 0.0# Then
            If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
                strText = ""
            Else
                strText = f_Format_Decimal_ISO(0.0#)
            End If
        Else
            If Value < _MinValue Then
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If

            strText = f_Format_Decimal_ISO(Value)
        End If

        If Me._BoxText <> strText Then BoxText = strText
    End Sub

    Private Function GetValue() As Object
        Select Case _BoxDataType
            Case eTextBoxDataType.Integer
                Return GetIntegerValue()
            Case eTextBoxDataType.Decimal
                Return GetDecimalValue()
            Case Else
                Return _BoxText
        End Select
    End Function

    ''' <summary>
    ''' Parses as a 32-bit Integer; empty, missing, unparsable or out-of-range text gives 0.
    ''' </summary>
    Public Overloads Function GetIntegerValue() As Integer

        Dim longvalue As Integer

        If _BoxText Is Nothing Then Return 0
        If _BoxText.Length = 0 Then Return 0

        Try
            longvalue = Integer.Parse(_BoxText, NumberStyles.AllowLeadingSign Or NumberStyles.AllowThousands)
        Catch
            longvalue = 0
        End Try

        Return longvalue
    End Function

    ''' <summary>
    ''' Values above Decimal.MaxValue are capped at it.
    ''' </summary>
    Public Overloads Function GetDecimalValue() As Decimal
        Dim DoubleValue As Double
        DoubleValue = GetDoubleValue()
        If DoubleValue > Decimal.MaxValue Then
            Return Decimal.MaxValue
        Else
            Return CDec(DoubleValue)
        End If
    End Function

    ''' <summary>
    ''' Reads the stored "." form through the culture-aware conversion; unparsable text gives 0.
    ''' </summary>
    Public Overloads Function GetDoubleValue() As Double
        Return f_Convertir_String_To_Double(_BoxText)
    End Function

#End Region

#Region "Evénements"

    ''' <summary>
    ''' Public events raised from TextBox1's handlers with this control as sender, except
    ''' Validating, which passes TextBox1 on as its sender.
    ''' </summary>
    Public Event LeftButtonClick As EventHandler
    Public Event RightButtonClick As EventHandler
    Public Event RightButton2Click()
    Public Event KeyPress As KeyPressEventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event KeyUp As KeyEventHandler
    Public Event Validating As CancelEventHandler
    Public Event ValidatingValue As VSCancelEventHandler
    Public Event Validated As EventHandler
    Public Event TextChanged As EventHandler

    ''' <summary>
    ''' Forces the icons to reload and the control to repaint.
    ''' </summary>
    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As System.EventArgs)
        _ImageLoaded = False
        Invalidate()
    End Sub

    ''' <summary>
    ''' Each repaint recomputes the scale, reloads icons and format only when flagged, syncs
    ''' heights, lays out buttons and box, then draws caption and buttons. f_Position_TextBox reads
    ''' the right buttons' bounds, so those must be current before it runs.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        MyBase.OnPaint(pe)
        f_Init_ScaleFactor()
        If _ImageLoaded = False Then f_LoadIcons()
        If _FormatLoaded = False Then f_Init_BoxFormat()

        ' Multiline: the box fills the control's height; single-line: the control takes the box's
        ' height.
        If TextBox1.Multiline = True Then
            TextBox1.Height = Me.Height
        Else
            Me.Height = TextBox1.Height
        End If

        f_Position_RightButtons()
        f_Position_TextBox()
        f_Position_LeftButton()
        f_Draw_Label(pe.Graphics)
        f_Draw_Buttons(pe.Graphics)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Invalidate()

    End Sub

    ''' <summary>
    ''' Ignored in design mode and while no child is active. Only the first enabled visible button
    ''' under the pointer is marked pressed, and only its rectangle is repainted.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Me.DesignMode Then Exit Sub
        If Me.ActiveControl Is Nothing Then Exit Sub

        If _LbtnBounds.Contains(e.X, e.Y) AndAlso _LbtnVisible AndAlso _LbtnEnabled Then
            _LbtnClic = True
            Me.Invalidate(_LbtnBounds)
        ElseIf _RbtnBounds.Contains(e.X, e.Y) AndAlso _RbtnVisible AndAlso _RbtnEnabled Then
            _RbtnClic = True
            Me.Invalidate(_RbtnBounds)
        ElseIf _Rbtn2Bounds.Contains(e.X, e.Y) AndAlso _Rbtn2Visible AndAlso _Rbtn2Enabled Then
            _Rbtn2Clic = True
            Me.Invalidate(_Rbtn2Bounds)
        End If

    End Sub

    ''' <summary>
    ''' Runs the pressed button's action on release wherever the pointer is, after clearing the
    ''' pressed look.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If Me.DesignMode Then Exit Sub
        If _LbtnClic Then
            _LbtnClic = False
            Me.Invalidate(_LbtnBounds)

            f_Action_LbtnClic()
        ElseIf _RbtnClic Then
            _RbtnClic = False
            Me.Invalidate(_RbtnBounds)

            f_Action_RbtnClic()
        ElseIf _Rbtn2Clic Then
            _Rbtn2Clic = False
            Me.Invalidate(_Rbtn2Bounds)

            f_Action_Rbtn2Clic()
        End If
    End Sub

    ''' <summary>
    ''' Over an enabled visible button it shows the hand cursor and that button's tooltip; elsewhere
    ''' on the control's surface it resets the cursor and removes every tooltip of the component,
    ''' including one set on TextBox1.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseMove(e)

        If Me._ToolTip Is Nothing Then
            Me._ToolTip = New ToolTip
        End If

        If Me._LbtnVisible AndAlso Me._LbtnEnabled AndAlso (Me._LbtnBounds.Contains(e.X, e.Y) = True) Then
            Cursor = Cursors.Hand
            ' The code check keeps SetToolTip from being called again on each move over the same
            ' button.
            If String.IsNullOrEmpty(Me._strToolTipLButton) = False AndAlso Me._intLastTootTip <> 1 Then
                Me._intLastTootTip = 1
                Me._ToolTip.SetToolTip(Me, Me._strToolTipLButton)
            End If

        ElseIf Me._RbtnVisible AndAlso Me._RbtnEnabled AndAlso (Me._RbtnBounds.Contains(e.X, e.Y) = True) Then
            Cursor = Cursors.Hand
            If String.IsNullOrEmpty(Me._strToolTipRButton) = False AndAlso Me._intLastTootTip <> 2 Then
                Me._intLastTootTip = 2
                Me._ToolTip.SetToolTip(Me, Me._strToolTipRButton)
            End If

        ElseIf Me._Rbtn2Visible AndAlso Me._Rbtn2Enabled AndAlso (Me._Rbtn2Bounds.Contains(e.X, e.Y) = True) Then
            Cursor = Cursors.Hand
            If String.IsNullOrEmpty(Me._strToolTipRButton2) = False AndAlso Me._intLastTootTip <> 3 Then
                Me._intLastTootTip = 3
                Me._ToolTip.SetToolTip(Me, Me._strToolTipRButton2)
            End If

        Else
            Cursor = Cursors.Default
            Me._ToolTip.RemoveAll()
            Me._intLastTootTip = 0
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' After a refusal Mono leaves the box out of the form's active controls, so that the next
        ' Tab would stay in it: the box is selected again before the key acts.
        If _Refused IsNot Nothing Then TextBox1.Select()
        ' Cleared after one key, so the next Validating checks the text again.
        _Refused = Nothing
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ' Mono validates the box again each time its window is activated (a dialog or message closes),
    ' unless the box, as the form's active control, is focused: it is while its TextBox is.
    Public Overrides ReadOnly Property Focused As Boolean
        Get
            Return MyBase.Focused OrElse TextBox1.Focused
        End Get
    End Property

    ''' <summary>
    ''' Public KeyDown subscribers see the key first and can stop the handling below by setting
    ''' Handled.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        RaiseEvent KeyDown(Me, e)
        If e.Handled Then Exit Sub

        _KeyDecimalPress = False

        ' Read-only mode: Enter moves focus on, Ctrl+A and Ctrl+C select and copy, F7 and F8 run
        ' the right and left buttons, and every other key is swallowed.
        If _ReadOnly OrElse _Overflow Then
            Select Case e.KeyValue
                Case Keys.Enter
                    ParentForm.SelectNextControl(Me, True, True, True, True)
                    e.Handled = True
                Case Keys.Control
                Case Keys.A
                    If e.Control Then TextBox1.SelectAll()
                    e.Handled = True
                Case Keys.C
                    If e.Control Then TextBox1.Copy()
                    e.Handled = True
                Case Keys.F7
                    f_Action_RbtnClic()
                    e.Handled = True
                Case Keys.F8
                    f_Action_LbtnClic()
                    e.Handled = True
                Case Else
                    e.Handled = True
            End Select
        Else
            Select Case e.KeyValue
                ' Escape restores the stored value and drops the selection.
                Case Keys.Escape
                    f_Afficher_Valeur()
                    TextBox1.SelectionLength = 0
                    e.Handled = True
                ' Enter in a single-line box moves to the next control only if the text passes;
                ' the commit itself still happens in Validating and Validated as focus leaves.
                Case Keys.Enter
                    If TextBox1.Multiline = False Then
                        If f_Valider_Saisie(TextBox1.Text) Then
                            ParentForm.SelectNextControl(Me, True, True, True, True)
                        Else
                            TextBox1.Focus()
                        End If

                        e.Handled = True
                    End If
                Case Keys.Delete
                Case Keys.Decimal
                    _KeyDecimalPress = True
                Case Keys.A
                    If e.Control Then
                        TextBox1.SelectAll()
                        e.Handled = True
                    End If
                Case Keys.F7
                    f_Action_RbtnClic()
                    e.Handled = True
                Case Keys.F8
                    f_Action_LbtnClic()
                    e.Handled = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Filters characters by type before the public KeyPress fires: Integer allows digits, the
    ''' culture negative sign, the group separator and control characters; Decimal adds the decimal
    ''' separator. Rejected characters are marked handled and not forwarded.
    ''' </summary>
    Protected Overridable Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If _ReadOnly OrElse _Overflow Then
            e.Handled = True
            Exit Sub
        End If

        Select Case _BoxDataType
            Case eTextBoxDataType.String
                'Rien à faire
            Case eTextBoxDataType.Integer
                If Char.IsDigit(e.KeyChar) Then
                ElseIf e.KeyChar = _NumberInfo.NegativeSign Then
                ElseIf e.KeyChar = _NumberInfo.NumberGroupSeparator Then
                ElseIf Char.IsControl(e.KeyChar) Then
                Else
                    e.Handled = True
                    Exit Sub
                End If
            Case eTextBoxDataType.Decimal
                If Char.IsDigit(e.KeyChar) Then
                ElseIf e.KeyChar = _NumberInfo.NegativeSign Then
                ElseIf e.KeyChar = _NumberInfo.NumberDecimalSeparator Then
                ElseIf e.KeyChar = _NumberInfo.NumberGroupSeparator Then
                ElseIf Char.IsControl(e.KeyChar) Then
                ElseIf _KeyDecimalPress Then
                    ' The keypad decimal key is accepted even when its character is not the
                    ' culture separator, and is replaced by it: in a comma-decimal culture "."
                    ' becomes ",".
                    e.KeyChar = CChar(_NumberInfo.NumberDecimalSeparator)
                Else
                    e.Handled = True
                    Exit Sub
                End If
        End Select

        RaiseEvent KeyPress(Me, e)
    End Sub

    ''' <summary>
    ''' Up and Down are swallowed and not forwarded to KeyUp subscribers.
    ''' </summary>
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp

        Select Case e.KeyValue
            Case Keys.Up
                e.Handled = True
            Case Keys.Down
                e.Handled = True
            Case Else
                RaiseEvent KeyUp(Me, e)
        End Select
    End Sub

    ''' <summary>
    ''' Runs only for editable boxes. A passing entry clears stale container focus, raises
    ''' Validating and then ValidatingValue with the parsed value, either of which may cancel; a
    ''' failing one cancels and records the text in _Refused.
    ''' </summary>
    Private Sub TextBox1_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        Dim objValue As Object = Nothing

        ' Stays False if validation is cancelled, since only Validated sets it back.
        _DataEntryValidated = False

        If Not _ReadOnly Then
            If TextBox1.Text.Equals(_Refused) Then
                ' Mono validates the box again for each container that Tab enters after a refusal,
                ' and when the window is activated again as the message closes (.NET stops at the
                ' first): the refusal already shown stands until the next key or a new text.
                e.Cancel = True
            ElseIf f_Valider_Saisie(TextBox1.Text, objValue) Then
                f_Oublier_Refus(TextBox1)
                RaiseEvent Validating(sender, e)

                If e.Cancel = False Then
                    Dim myEventArgs As New VSCancelEventArgs(e.Cancel, objValue)

                    RaiseEvent ValidatingValue(Me, myEventArgs)

                    e.Cancel = myEventArgs.Cancel
                End If
            Else
                e.Cancel = True
                _Refused = TextBox1.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mono: a container (a box made of several controls) that focus was entering when a box
    ''' refused its entry keeps that box's TextBox as its active control, and focusing the
    ''' container later throws "Cannot activate invisible or disabled control". Once the entry
    ''' is taken, every such container of the form forgets it.
    ''' </summary>
    Friend Shared Sub f_Oublier_Refus(ByVal p_Saisie As TextBox)
        ' Walks the whole form depth-first with a stack, starting at the top-level control.
        Dim l_Controles As New Stack(Of Control)({p_Saisie.TopLevelControl})
        Do While l_Controles.Count > 0
            Dim l_Ctl As Control = l_Controles.Pop()
            If TypeOf l_Ctl Is ContainerControl AndAlso CType(l_Ctl, ContainerControl).ActiveControl Is p_Saisie AndAlso Not l_Ctl.Contains(p_Saisie) Then
                ' Clears the container's remembered active control by writing its private field,
                ' found by name through reflection.
                GetType(ContainerControl).GetField("active_control", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(l_Ctl, Nothing)
            End If
            For Each l_Enfant As Control In l_Ctl.Controls
                l_Controles.Push(l_Enfant)
            Next
        Loop
    End Sub

    ''' <summary>
    ''' Commits the accepted text to BoxText, which reformats it and writes the binding, then raises
    ''' the public Validated for editable boxes.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        _DataEntryValidated = True

        f_ModifierBoxText(TextBox1.Text)

        If Not _ReadOnly Then
            RaiseEvent Validated(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Database nulls show as empty text; other values reach BoxText unchanged.
    ''' </summary>
    Private Sub OnBindingFormat_String(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If IsDBNull(cevent.Value) Then
            cevent.Value = ""
        End If
    End Sub

    Private Sub OnBindingParse_String(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
    End Sub

    ''' <summary>
    ''' Converts the source value to integer storage form: DBNull gives "0", integer types pass,
    ''' Decimal and Double are floored by Int (12.9 gives "12", -2.5 gives "-3"), anything else goes
    ''' through Val.
    ''' </summary>
    Private Sub OnBindingFormat_Integer(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        Dim longValue As Long = 0

        If IsDBNull(cevent.Value) Then
            longValue = 0
        ElseIf TypeOf cevent.Value Is Integer OrElse TypeOf cevent.Value Is Short OrElse TypeOf cevent.Value Is Long Then
            longValue = CLng(cevent.Value)
        ElseIf TypeOf cevent.Value Is Decimal OrElse TypeOf cevent.Value Is Double Then
            longValue = CLng(Int(cevent.Value))
        Else
            longValue = CLng(Val(cevent.Value))
        End If

        cevent.Value = f_Format_Integer_ISO(longValue)
    End Sub

    ''' <summary>
    ''' Converts BoxText back for the source: empty becomes 0 and, unless the source wants a string,
    ''' Val reads the "." storage form whatever the culture.
    ''' </summary>
    Private Sub OnBindingParse_Integer(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If cevent.Value = "" Then
            cevent.Value = 0
        ElseIf cevent.DesiredType IsNot GetType(String) Then
            cevent.Value = Val(cevent.Value)
        End If
    End Sub


    ''' <summary>
    ''' Same as the integer formatter without flooring, producing the "." storage form, e.g. 1234.5
    ''' gives "1234.5".
    ''' </summary>
    Private Sub OnBindingFormat_Decimal(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        Dim doubleValue As Double

        If IsDBNull(cevent.Value) Then
            doubleValue = 0.0
        ElseIf TypeOf cevent.Value Is Decimal OrElse TypeOf cevent.Value Is Double OrElse TypeOf cevent.Value Is Integer OrElse TypeOf cevent.Value Is Short OrElse TypeOf cevent.Value Is Long Then
            doubleValue = CDbl(cevent.Value)
        Else
            doubleValue = Val(cevent.Value)
        End If

        cevent.Value = f_Format_Decimal_ISO(doubleValue)
    End Sub

    Private Sub OnBindingParse_Decimal(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If cevent.Value = "" Then
            cevent.Value = 0
        ElseIf cevent.DesiredType IsNot GetType(String) Then
            cevent.Value = Val(cevent.Value)
        End If
    End Sub

    ''' <summary>
    ''' The explicit ToolTipTexte wins; otherwise an empty box shows its units and a filled one
    ''' shows its own text, which helps when that text is wider than the box.
    ''' </summary>
    Private Sub TextBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.MouseHover
        If (Me._ToolTip IsNot Nothing) AndAlso (Me._blnToolTipVisible = True) Then
            If Me.PasswordChar.ToString().Trim.Length = 0 Then
                If Me._strTextToolTip.Trim.Length > 0 Then
                    Me._ToolTip.SetToolTip(Me.TextBox1, Me._strTextToolTip)
                Else
                    If Me.TextBox1.Text.Length = 0 Then
                        Me._ToolTip.SetToolTip(Me.TextBox1, Me._LeftUnit & " " & Me._RightUnit)
                    Else
                        Me._ToolTip.SetToolTip(Me.TextBox1, Me.TextBox1.Text)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' String boxes put the caret at the end with nothing selected when they gain focus.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        If _BoxDataType = eTextBoxDataType.String Then
            TextBox1.SelectionStart = TextBox1.Text.Length
            TextBox1.SelectionLength = 0
        End If
    End Sub

    Protected Overridable Sub TextBox1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Enter
        If _SelectOnFocus Then
            SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Without SelectOnFocus the click is passed on as this control's own Click.
    ''' </summary>
    Protected Overridable Sub TextBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.Click
        If _SelectOnFocus Then
            SelectAll()
        Else
            Me.OnClick(e)
        End If
    End Sub

    ''' <summary>
    ''' String boxes commit every change at once, so the binding is written on each keystroke, and
    ''' raise the public TextChanged; numeric and time boxes commit only on validation or a button
    ''' action.
    ''' </summary>
    Protected Overridable Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        If _BoxDataType = eTextBoxDataType.String Then
            f_ModifierBoxText_String(TextBox1.Text)
            RaiseEvent TextChanged(Me, e)
        End If
    End Sub

#End Region

End Class
