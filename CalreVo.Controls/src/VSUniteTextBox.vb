' A labelled input box that keeps a canonical text value in _BoxText and shows it formatted in the
' inner text box as an integer, a decimal, a duration in hours and minutes, or plain text. A unit
' is drawn after the box, and an optional checkbox before it can lock the box. Keys are filtered
' per data type as they are typed. On Validating, f_Valider_Saisie parses the text and may show a
' message box and cancel; on Validated, f_ModifierBoxText normalizes the text and stores it
' through BoxText, which redisplays it and writes it to the binding made by BindData. Layout is
' recomputed on every paint from scale factors read from the parent form.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

''' <summary>
''' The box accepts typing only while both _ReadOnly (the ReadOnly property) and _ReadOnlyCheck (set
''' while the checkbox state is unchecked) are False; most handlers below test both flags.
''' </summary>
Public Class VSUniteTextBox
    Inherits System.Windows.Forms.UserControl
    Private _ColorMan As VSColorManager
    ''' <summary>
    ''' Current culture number format, captured once at construction; its separators drive key
    ''' filtering and decimal parsing, so a later change of culture is not seen.
    ''' </summary>
    Private _NumberInfo As System.Globalization.NumberFormatInfo
    Private _BoxWidth As Integer = 100
    Private _LabelWith As SizeF
    Private WithEvents chk_Control As System.Windows.Forms.CheckBox
    Private _blnCheckBoxVisible As Boolean
    Private _BoxHeight As Integer = 20
    ''' <summary>
    ''' A value of -1 means the box is right-aligned, leaving room for the unit text; 0 or more is
    ''' an unscaled left offset.
    ''' </summary>
    Private _BoxLeft As Integer = -1
    Private _LabelUnite As String = "h"
    ''' <summary>
    ''' Parsed value: a Long or Double when integer or decimal text is displayed, Integer minutes
    ''' after a duration passes validation, or whatever the caller gave to Valeur.
    ''' </summary>
    Private _oValeur As Object
    ''' <summary>
    ''' True while the checkbox state is unchecked. It makes the box read-only on its own,
    ''' independently of _ReadOnly.
    ''' </summary>
    Private _ReadOnlyCheck As Boolean
    Private _blnSaisieValidee As Boolean
    Private _blnCheckState As Boolean = False
    Private _blnClickEnCours As Boolean = False
    Private _BoxFormat As String = ""
    ''' <summary>
    ''' Four duration patterns filled by f_Init_BoxFormat; set to Nothing for every other data type,
    ''' so it must only be read when the type is Duree.
    ''' </summary>
    Private _BoxRegex(3) As Regex
    Private _DataEntryValidated As Boolean = True
    ''' <summary>
    ''' Text that the last Validating refused. It is compared on the next Validating so the same
    ''' refusal is not shown twice, and ProcessCmdKey clears it.
    ''' </summary>
    Private _Refused As String
    ''' <summary>
    ''' Stored value as plain text: integers as "1234", decimals with a dot as in "3.5", durations
    ''' as "h:mm" or a minute count. txt_Texte only shows a formatted copy of it.
    ''' </summary>
    Protected _BoxText As String = ""
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font
    Private _BoxBackColor As System.Drawing.Color
    Private _BoxForeColor As System.Drawing.Color
    Private _BoxRoBackColor As System.Drawing.Color
    Private _BoxRoForeColor As System.Drawing.Color
    Private _LineColor As System.Drawing.Color
    Private _ImageLoaded As Boolean = False
    Private _BoxDataType As eUniteBoxDataType
    Private _DecimalDigits As Integer
    ''' <summary>
    ''' False when the format inputs (type, digits, thousands) have changed; the display and
    ''' validation paths rebuild the format lazily before use.
    ''' </summary>
    Private _FormatLoaded As Boolean = False
    Private _MinValue As Integer
    Private _MaxValue As Integer
    Private _ZeroValue As eTextBoxZero
    Private _ThousandsVisible As Boolean = False
    Private _ToolTip As ToolTip
    ''' <summary>
    ''' Set by KeyDown when the keypad decimal key is pressed, and read by the following KeyPress to
    ''' turn that key's character into the culture's decimal separator.
    ''' </summary>
    Private _KeyDecimalPress As Boolean = False
    Private _AutoScaling As Boolean = True
    Private _ReadOnly As Boolean = False
    ''' <summary>
    ''' Characters accepted in a duration besides digits and control keys: day, hour and minute
    ''' letters in both cases, plus the separators the duration patterns recognise.
    ''' </summary>
    Private _tab_char_duree As List(Of Char)
    ''' <summary>
    ''' The one binding created by BindData. BoxText writes through it explicitly because the
    ''' binding is created with DataSourceUpdateMode.Never.
    ''' </summary>
    Private _BindData As Binding
    Private _SizeBetweenRightButtons As Integer = 6
    Private _KeepRbtnSpace As Boolean = True
    Private _SelectOnFocus As Boolean = False
    ''' <summary>
    ''' Scale factors recomputed on each paint by f_Init_ScaleFactor. They multiply BoxWidth,
    ''' BoxLeft and the checkbox width; fonts are not scaled.
    ''' </summary>
    Private _XScaleFactor As Single = 1
    Private _YScaleFactor As Single = 1
    Private _cms_Box As ContextMenuStrip
    Public Event LeftButtonClick As EventHandler
    Public Event RightButtonClick As EventHandler
    Public Event RightButton2Click()
    ''' <summary>
    ''' Raised from chk_Control_MouseUp only when the checked state actually changes.
    ''' </summary>
    Public Event CheckChange(ByRef sender As Object, ByVal e As EventArgs)
    Public Event KeyPress As System.Windows.Forms.KeyPressEventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event KeyUp As KeyEventHandler
    Public Event Validating As ComponentModel.CancelEventHandler
    ''' <summary>
    ''' Raised after the internal validation and the public Validating event both pass. It carries
    ''' the parsed value, and its Cancel is copied back to the text box's Validating.
    ''' </summary>
    Public Event ValidatingValue As VSCancelEventHandler
    Public Event Validated As EventHandler
    Public Event TextChanged As EventHandler

    ''' <summary>
    ''' Shared across all instances. An empty text means f_Afficher_messages and f_Basculer_ReadOnly
    ''' fall back to built-in French wording; Msg_MinMax may hold %1 and %2 for the bounds.
    ''' </summary>
    Private Shared _Msg_IncorrectValue As String = ""
    Private Shared _Msg_IncorrectDuree As String = ""
    Private Shared _Msg_MinMax As String = ""
    Private Shared _Msg_Copy As String = ""

#Region " Constructeur et destructeurs "

    ''' <summary>
    ''' InitializeComponent must run first because InitializeProperties sets colors and Multiline on
    ''' txt_Texte, which it creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()
        'Initialisation des propriétés
        InitializeProperties()

    End Sub

#End Region

#Region "Format"

    Private Sub InitializeProperties()

        ' The control paints the label and unit itself in OnPaint, double-buffered to avoid
        ' flicker while the layout is recalculated on each paint.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        'Initialisation des objets et propriétés nécessaires pour le controle
        _LabelFormat = New StringFormat()
        _LabelAlignment = StringAlignment.Near
        ' The label font is captured at construction; only the LabelFont property changes it
        ' afterwards, while the unit is always drawn with the current Font.
        _LabelFont = Me.Font

        ' The shared StringFormat keeps label and unit on one line, vertically centred, with an
        ' ellipsis when the text exceeds its rectangle.
        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        _BoxBackColor = System.Drawing.SystemColors.Window
        _BoxForeColor = System.Drawing.SystemColors.WindowText
        ' Colors used when the box is read-only, applied by f_Basculer_ReadOnly and
        ' chk_Control_MouseUp.
        _BoxRoBackColor = System.Drawing.Color.LemonChiffon
        _BoxRoForeColor = System.Drawing.Color.Black
        _LineColor = System.Drawing.SystemColors.Window

        Me.txt_Texte.BackColor = _BoxBackColor
        Me.txt_Texte.ForeColor = _BoxForeColor
        Me.txt_Texte.Multiline = False

        ' Defaults: a duration box that hides zero, with two decimals for the decimal type and a
        ' range of 0 to Integer.MaxValue.
        _BoxDataType = eUniteBoxDataType.Duree
        _ZeroValue = eTextBoxZero.ZeroYesHide
        _DecimalDigits = 2
        _MinValue = 0
        _MaxValue = Integer.MaxValue

        _ColorMan = New VSColorManager()
        _NumberInfo = System.Globalization.CultureInfo.CurrentCulture.NumberFormat


        ' Day letters (j/d), hour and minute letters, and the colon, comma and dot separators
        ' matched by the duration patterns.
        Dim tab_char_duree() As Char = {"j"c, "J"c, "d"c, "D"c, "h"c, "H"c, "m"c, "M"c, ":"c, ","c, "."c}
        _tab_char_duree = New List(Of Char)(tab_char_duree)

        _ReadOnly = False

    End Sub

    ''' <summary>
    ''' Disposes the color manager and detaches the binding handlers. The pair removed is chosen
    ''' from the current BoxDataType, so it matches what BindData attached only if the type has not
    ''' changed since.
    ''' </summary>
    Private Sub f_Liberer_Ressources()

        If Not _ColorMan Is Nothing Then _ColorMan.Dispose()

        If Not _BindData Is Nothing Then
            Select Case _BoxDataType
                Case eUniteBoxDataType.Integer
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_Integer
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_Integer
                Case eUniteBoxDataType.Decimal
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_Decimal
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_Decimal
                Case eUniteBoxDataType.Duree
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_Duree
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_Duree
                Case Else
                    RemoveHandler _BindData.Format, AddressOf OnBindingFormat_String
                    RemoveHandler _BindData.Parse, AddressOf OnBindingParse_String
            End Select
        End If

    End Sub

#End Region

#Region "Fonctions"

    ''' <summary>
    ''' Computes how much the parent form is scaled relative to the designer baseline: 6x13 font
    ''' units in Font mode and 96 dpi in Dpi mode. For example, a form at 120 dpi in Dpi mode gives
    ''' 120 / 96 = 1.25 on both axes. Without autoscaling, without a parent form, or in any other
    ''' mode, both factors are 1.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()

        'Pas de mise à l'échelle
        If Me._AutoScaling = False Then
            _XScaleFactor = 1
            _YScaleFactor = 1
            Exit Sub
        End If
        'Aucun controle parent
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty = True Then
            _XScaleFactor = 1
            _YScaleFactor = 1
            Exit Sub
        End If
        'Test le mode de mise à l'échelle du parent (doit être en pixels)
        'Par contre je me suis rendu compte que les polices du controle ne sont pas mises à l'échelle
        If Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Font Then
            ' Example: CurrentAutoScaleDimensions of 7x15 gives 7 / 6 ≈ 1.17 horizontally and 15 /
            ' 13 ≈ 1.15 vertically.
            _XScaleFactor = CType(Me.ParentForm.CurrentAutoScaleDimensions.Width / 6, Single)
            _YScaleFactor = CType(Me.ParentForm.CurrentAutoScaleDimensions.Height / 13, Single)
        ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi Then
            _XScaleFactor = CType(Me.ParentForm.CurrentAutoScaleDimensions.Width / 96, Single)
            _YScaleFactor = CType(Me.ParentForm.CurrentAutoScaleDimensions.Height / 96, Single)
        Else
            _XScaleFactor = 1
            _YScaleFactor = 1
        End If


    End Sub

    Private Sub f_LoadIcons()

        _ImageLoaded = True

    End Sub

    ''' <summary>
    ''' Places the inner text box on the top edge. When BoxLeft is set, the box starts there and is
    ''' clipped to the control's width. Otherwise it is right-aligned so that the measured unit text
    ''' plus 2 px fit after it.
    ''' </summary>
    Private Sub f_Position_TextBox(ByVal g As Graphics)

        Dim L As Integer = Me._XScaleFactor * Me._BoxLeft
        Dim W As Integer = Me._XScaleFactor * Me._BoxWidth
        Dim s As SizeF
        Dim SpaceBetweenBtn As Integer = Me._XScaleFactor * Me._SizeBetweenRightButtons

        s = g.MeasureString(Me._LabelUnite, Me.Font)

        With Me.txt_Texte

            .Font = Me.Font
            .Top = 0
            If Me._BoxLeft > -1 Then
                .Left = L
                .Width = Math.Min(W, Me.Width - L)
            Else
                ' Example: control width 200, BoxWidth 100, scale 1 and a unit measuring 12 px
                ' gives Left = 200 - 100 - 12 - 2 = 86.
                .Left = Me.Width - W - s.Width - 2
                .Width = W
            End If

        End With

    End Sub

    ''' <summary>
    ''' Creates the checkbox on first need, keeps its Checked in step with _blnCheckState, and
    ''' places it just left of the text box; hiding it removes and disposes it. It runs on every
    ''' paint, so it must come after f_Position_TextBox, whose Left it reads.
    ''' </summary>
    Private Sub f_Position_CheckBox()

        If _blnCheckBoxVisible Then

            If chk_Control Is Nothing Then
                chk_Control = New CheckBox
                Me.Controls.Add(chk_Control)
                ' With AutoCheck off the checkbox never toggles itself; chk_Control_MouseUp flips
                ' the state so that the colors, the read-only flag and CheckChange stay in step.
                chk_Control.AutoCheck = False
                chk_Control.TabStop = True
                chk_Control.UseVisualStyleBackColor = True
                chk_Control.Checked = _blnCheckState
            ElseIf chk_Control.Checked <> _blnCheckState Then
                chk_Control.Checked = _blnCheckState
            End If

            'Position de la CheckBox si elle est afficher 
            With chk_Control
                .Text = String.Empty
                .Width = CInt(15 * Me._XScaleFactor)
                ' Centres the checkbox vertically against the text box, e.g. a 20 px box and a 17
                ' px checkbox give Top = 1 (integer rounding of 1.5).
                .Top = txt_Texte.Top + (txt_Texte.Height - chk_Control.Height) / 2
                .Left = txt_Texte.Left - 2 - chk_Control.Width
                .Visible = True
            End With
        Else
            ' Hiding the checkbox removes it from Controls before disposing it, and the field is
            ' cleared so the next visible paint creates a fresh one.
            If Not chk_Control Is Nothing Then
                Me.Controls.Remove(chk_Control)
                chk_Control.Dispose()
            End If
            chk_Control = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Draws the label in the space left of the text box, grey when the control is disabled.
    ''' Brushes and pens are created per paint and disposed at the end.
    ''' </summary>
    Private Sub f_Draw_Label(ByVal g As Graphics)

        Dim oBrush As SolidBrush
        Dim oLayoutRectangle As New Rectangle
        Dim s As SizeF

        If Me.Enabled Then
            oBrush = New SolidBrush(Me.ForeColor)
        Else
            oBrush = New SolidBrush(SystemColors.GrayText)
        End If

        oLayoutRectangle.X = 0
        If txt_Texte.Multiline Then
            oLayoutRectangle.Y = 2
        Else
            oLayoutRectangle.Y = 0
        End If
        ' With the checkbox shown, 22 px are kept free before the box (15 px checkbox plus gaps)
        ' instead of 4 px, so the label's ellipsis stops before the checkbox.
        If Me._blnCheckBoxVisible Then
            oLayoutRectangle.Width = txt_Texte.Left - 2 - 20
        Else
            oLayoutRectangle.Width = txt_Texte.Left - 4
        End If
        oLayoutRectangle.Height = Me.Height

        s = g.MeasureString(_LabelText, Me.Font)
        ' _LabelFormat is shared with f_Draw_Unite, which forces Near alignment, so the label's
        ' alignment has to be set again before every draw.
        _LabelFormat.LineAlignment = StringAlignment.Center
        _LabelFormat.Alignment = _LabelAlignment
        g.DrawString(_LabelText, _LabelFont, oBrush, oLayoutRectangle, _LabelFormat)

        ' The underline runs along the bottom pixel row from the left edge to the end of the label
        ' area, in LineColor.
        If _LabelUnderline Then
            Dim aStart As New Point(0, Me.Height - 1)
            Dim aEnd As New Point(oLayoutRectangle.Width, Me.Height - 1)
            Dim aPen As New Pen(_LineColor)

            g.DrawLine(aPen, aStart, aEnd)
            aPen.Dispose()
        End If

        oBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the unit text in the strip right of the text box, always left-aligned and in the
    ''' control's own font, grey when disabled.
    ''' </summary>
    Private Sub f_Draw_Unite(ByVal g As Graphics)

        Dim oBrush As SolidBrush
        Dim oLayoutRectangle As New Rectangle

        If Me.Enabled Then
            oBrush = New SolidBrush(Me.ForeColor)
        Else
            oBrush = New SolidBrush(SystemColors.GrayText)
        End If

        oLayoutRectangle.X = txt_Texte.Right + 2
        If txt_Texte.Multiline Then
            oLayoutRectangle.Y = 2
        Else
            oLayoutRectangle.Y = 0
        End If
        oLayoutRectangle.Width = Me.Width - txt_Texte.Right - 2
        oLayoutRectangle.Height = Me.Height


        _LabelFormat.LineAlignment = StringAlignment.Center
        _LabelFormat.Alignment = StringAlignment.Near
        g.DrawString(_LabelUnite, Me.Font, oBrush, oLayoutRectangle, _LabelFormat)

        If _LabelUnderline Then
            Dim aStart As New Point(0, Me.Height - 1)
            Dim aEnd As New Point(oLayoutRectangle.Width, Me.Height - 1)
            Dim aPen As New Pen(_LineColor)

            g.DrawLine(aPen, aStart, aEnd)
            aPen.Dispose()
        End If

        oBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the display format for the current type and marks the format as loaded. Numeric
    ''' formats end with a space so the digits stand off the box edge. The duration type gets four
    ''' patterns instead, tried in order by f_Valider_Saisie_Duree, and an empty format.
    ''' </summary>
    Private Sub f_Init_BoxFormat()

        Select Case _BoxDataType
            Case eUniteBoxDataType.Integer
                _BoxRegex = Nothing
                If _ThousandsVisible Then
                    _BoxFormat = New String("#,0".ToCharArray())
                Else
                    _BoxFormat = New String("0".ToCharArray())
                End If
                _BoxFormat += " "
            Case eUniteBoxDataType.Decimal
                _BoxRegex = Nothing
                If _ThousandsVisible Then
                    ' Example: with two decimals, "#,0." is padded to 6 characters, giving "#,0.00
                    ' " after the trailing space; without thousands, "0." is padded to 4, giving
                    ' "0.00 ".
                    _BoxFormat = New String("#,0.".ToCharArray()).PadRight(_DecimalDigits + 4, "0"c)
                Else
                    _BoxFormat = New String("0.".ToCharArray()).PadRight(_DecimalDigits + 2, "0"c)
                End If
                _BoxFormat += " "
            Case eUniteBoxDataType.Duree
                If _BoxRegex Is Nothing Then
                    ' _BoxRegex is set to Nothing whenever the type is not Duree, so the array has
                    ' to be recreated before the patterns are stored.
                    ReDim _BoxRegex(3)
                End If
                ' Hours, a separator (colon, dot, comma or h), then optional minutes 0-59 and an
                ' optional m: "1:30" gives 1 and 30, ":45" gives no hours and 45, "3h" gives 3 and
                ' no minutes.
                _BoxRegex(0) = New Regex("^\s*(\d*)\s*[:.,h]\s*(([0-5]?|[0-5]\d))\s*[m]?\s*$", RegexOptions.IgnoreCase)
                ' Minutes alone with an m, e.g. "45m"; a number alone, e.g. "3", counts as hours;
                ' days with j or d followed by optional hours, e.g. "2j4".
                _BoxRegex(1) = New Regex("^\s*(\d+)\s*[m]\s*$", RegexOptions.IgnoreCase)
                _BoxRegex(2) = New Regex("^\s*(\d+)\s*$", RegexOptions.IgnoreCase)
                _BoxRegex(3) = New Regex("^\s*(\d+)\s*[dj]\s*(([01]?\d?|[2]?[0-3]?))\s*[h]?\s*$", RegexOptions.IgnoreCase)
                _BoxFormat = ""
            Case Else
                _BoxRegex = Nothing
                _BoxFormat = ""
        End Select

        _FormatLoaded = True

    End Sub

    ''' <summary>
    ''' Culture-independent forms used for _BoxText. Decimals keep up to ten fractional digits and
    ''' always use a dot, e.g. 3.5 is stored as "3.5" even where the separator is a comma.
    ''' </summary>
    Private Function f_Format_Integer_ISO(ByVal p_long As Long) As String
        Return p_long.ToString("0")
    End Function

    Private Function f_Format_Decimal_ISO(ByVal p_double As Double) As String
        Return p_double.ToString("0.##########").Replace(",", ".")
    End Function

    ''' <summary>
    ''' Treats the integer as minutes.
    ''' </summary>
    Private Function f_Format_Duree_ISO(ByVal p_Duree As Integer) As String
        Return f_Format_Duree_ISO(TimeSpan.FromMinutes(p_Duree))
    End Function

    Private Function f_Format_Duree_ISO(ByVal p_Duree As TimeSpan) As String
        ' Folds days into hours, e.g. 1500 minutes (1 day, 1 hour) gives "25:00", and 90 gives
        ' "1:30".
        Return String.Format("{0}:{1:00}", p_Duree.Hours + p_Duree.Days * 24, p_Duree.Minutes)
    End Function

    ''' <summary>
    ''' Returns 0 for null, empty or unparseable text. A sign and group separators are allowed but a
    ''' decimal point is not, so "3.5" yields 0.
    ''' </summary>
    Private Function f_Convertir_String_To_Long(ByVal p_Text As String) As Long
        Dim lValue As Long
        If p_Text Is Nothing Then
            lValue = 0
        ElseIf p_Text.Length = 0 Then
            lValue = 0
        Else
            Try
                lValue = Long.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowThousands)
            Catch ex As Exception
                lValue = 0
            End Try
        End If
        Return lValue
    End Function

    ''' <summary>
    ''' Accepts both the culture separator and a dot. When the text lacks the culture's decimal
    ''' separator, dots are turned into it, so "3.5" parses as 3.5 in a comma culture. Null, empty
    ''' or unparseable text gives 0.
    ''' </summary>
    Private Function f_Convertir_String_To_Double(ByVal p_Text As String) As Double
        Dim dValue As Double
        If p_Text Is Nothing Then
            dValue = 0
        ElseIf p_Text.Length = 0 Then
            dValue = 0
        Else
            'Adaptation des séparateurs
            If Not p_Text.Contains(_NumberInfo.NumberDecimalSeparator) Then p_Text = p_Text.Replace(".", _NumberInfo.NumberDecimalSeparator)
            'Conversion en valeurs
            Try
                dValue = Double.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands)
            Catch ex As Exception
                dValue = 0
            End Try
        End If
        Return dValue
    End Function

    ''' <summary>
    ''' Normalizes edited text into the stored form and assigns it through BoxText. Numeric and
    ''' duration text is trimmed first; plain text is kept as typed.
    ''' </summary>
    Private Sub f_ModifierBoxText(ByVal p_Text As String)

        Select Case _BoxDataType
            Case eUniteBoxDataType.Integer
                f_ModifierBoxText_Integer(p_Text.Trim())
            Case eUniteBoxDataType.Decimal
                f_ModifierBoxText_Decimal(p_Text.Trim())
            Case eUniteBoxDataType.Duree
                f_ModifierBoxText_Duree(p_Text.Trim())
            Case Else
                f_ModifierBoxText_String(p_Text)
        End Select

    End Sub

    ''' <summary>
    ''' Example: "1,234" in a culture whose group separator is a comma parses to 1234 and is stored
    ''' as "1234". Empty text stays empty only under ZeroEmptyYes; otherwise it becomes "0". BoxText
    ''' is assigned only on change, which avoids a redundant redisplay and binding write.
    ''' </summary>
    Private Sub f_ModifierBoxText_Integer(ByVal p_Text As String)

        Dim lValue As Long
        Dim sValue As String

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                sValue = ""
            Else
                lValue = f_Convertir_String_To_Long(p_Text)
                sValue = f_Format_Integer_ISO(lValue)
            End If
        Else
            lValue = f_Convertir_String_To_Long(p_Text)
            sValue = f_Format_Integer_ISO(lValue)
        End If
        If _BoxText <> sValue Then
            Me.BoxText = sValue
        End If

    End Sub

    ''' <summary>
    ''' p_Text only decides whether the value is empty. The minutes come from _oValeur, which
    ''' f_Valider_Saisie_Heure_minute sets, so this must run after a successful validation of the
    ''' same text, as Text, SelectedText and the Validating/Validated pair do. BoxText is always
    ''' reassigned here.
    ''' </summary>
    Private Sub f_ModifierBoxText_Duree(ByVal p_Text As String)

        Dim dValue As TimeSpan
        Dim sValue As String

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                sValue = ""
            Else
                dValue = TimeSpan.FromMinutes(CType(Me._oValeur, Double))
                sValue = f_Format_Duree_ISO(dValue)
            End If
        Else
            If p_Text.Length = 0 Then
                dValue = TimeSpan.Zero
            Else
                dValue = TimeSpan.FromMinutes(CType(Me._oValeur, Double))
            End If
            sValue = f_Format_Duree_ISO(dValue)
        End If
        Me.BoxText = sValue

    End Sub

    ''' <summary>
    ''' Example: in a comma culture, "3,5" parses to 3.5 and is stored as "3.5"; unparseable text
    ''' becomes "0".
    ''' </summary>
    Private Sub f_ModifierBoxText_Decimal(ByVal p_Text As String)

        Dim dValue As Double
        Dim sValue As String

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes Then
            If p_Text.Length = 0 Then
                sValue = ""
            Else
                dValue = f_Convertir_String_To_Double(p_Text)
                sValue = f_Format_Decimal_ISO(dValue)
            End If
        Else
            dValue = f_Convertir_String_To_Double(p_Text)
            sValue = f_Format_Decimal_ISO(dValue)
        End If
        If _BoxText <> sValue Then
            Me.BoxText = sValue
        End If

    End Sub

    Private Sub f_ModifierBoxText_String(ByVal p_Text As String)

        If _BoxText <> p_Text Then
            Me.BoxText = p_Text
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds txt_Texte from _BoxText, discarding anything typed since; Escape and Cancel rely on
    ''' this. Overridable so derived boxes can display their own way.
    ''' </summary>
    Protected Overridable Sub f_Afficher_Valeur()

        If IsDBNull(_BoxText) Then
            txt_Texte.Text = ""
        Else
            Select Case _BoxDataType
                Case eUniteBoxDataType.Integer
                    f_Afficher_Integer()
                Case eUniteBoxDataType.Decimal
                    f_Afficher_Decimal()
                Case eUniteBoxDataType.Duree
                    f_Afficher_Duree()
                Case Else
                    txt_Texte.Text = _BoxText
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Besides showing the value, this keeps _oValeur in step with _BoxText as a Long.
    ''' </summary>
    Private Sub f_Afficher_Integer()

        Dim dValue As Long

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes AndAlso _BoxText.Length = 0 Then
            txt_Texte.Text = ""
            dValue = 0
            _oValeur = dValue
        Else
            dValue = f_Convertir_String_To_Long(_BoxText)
            _oValeur = dValue
            If Not Me._FormatLoaded Then
                f_Init_BoxFormat()
            End If
            ' Under ZeroYesHide a stored "0" shows as an empty box, e.g. "0" shows blank while
            ' "1234" with ThousandsVisible shows "1,234 " using the culture separator.
            If dValue = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                txt_Texte.Text = ""
            Else
                txt_Texte.Text = Format(dValue, _BoxFormat)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Example: stored "3.456" with two decimals displays as "3.46 "; _oValeur keeps the unrounded
    ''' 3.456.
    ''' </summary>
    Private Sub f_Afficher_Decimal()

        If _ZeroValue = eTextBoxZero.ZeroEmptyYes AndAlso _BoxText.Length = 0 Then
            txt_Texte.Text = ""
            _oValeur = 0.0
        Else
            Dim dValue As Double = f_Convertir_String_To_Double(_BoxText)
            _oValeur = dValue
            If Not Me._FormatLoaded Then
                f_Init_BoxFormat()
            End If
            If dValue = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                txt_Texte.Text = ""
            Else
                txt_Texte.Text = Format(dValue, _BoxFormat)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows any stored duration text as "h:mm " whatever ZeroValue is, so empty text displays
    ''' "0:00 ". Example: stored "90" or "1:30" both display "1:30 ".
    ''' </summary>
    Private Sub f_Afficher_Duree()

        If Not Me._FormatLoaded Then
            f_Init_BoxFormat()
        End If
        Dim dValue As TimeSpan = TimeSpan.FromMinutes(f_Convertir_Duree_To_Minutes(_BoxText))
        txt_Texte.Text = String.Format("{0}:{1:00}", dValue.Hours + dValue.Days * 24, dValue.Minutes)
        txt_Texte.Text += " "
        _blnSaisieValidee = False
    End Sub

    ''' <summary>
    ''' "h:m" text gives h * 60 + m, e.g. "2:30" gives 150. Any other text goes through Val, which
    ''' reads leading digits only, so "90" gives 90 and "1:2:3" gives 1.
    ''' </summary>
    Private Function f_Convertir_Duree_To_Minutes(ByVal p_Text As String) As Double
        If p_Text Is Nothing OrElse p_Text.Trim().Length = 0 Then Return 0
        Dim tab_Parties() As String = p_Text.Trim().Split(":"c)
        If tab_Parties.Length = 2 Then Return Val(tab_Parties(0)) * 60 + Val(tab_Parties(1))
        Return Val(p_Text)
    End Function

    ''' <summary>
    ''' Overload for callers that only need the verdict; the parsed value is discarded.
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String) As Boolean

        Dim lValue As Object = Nothing

        Return f_Valider_Saisie(p_Text, lValue)

    End Function

    ''' <summary>
    ''' Dispatches on the data type. Each branch either fills p_Value and returns True, or shows a
    ''' message box and returns False. Numeric and duration text is trimmed first.
    ''' </summary>
    Protected Overridable Function f_Valider_Saisie(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        Select Case _BoxDataType
            Case eUniteBoxDataType.Integer
                Return f_Valider_Saisie_Integer(p_Text.Trim(), p_Value)

            Case eUniteBoxDataType.Decimal
                Return f_Valider_Saisie_Decimal(p_Text.Trim(), p_Value)

            Case eUniteBoxDataType.Duree
                Return f_Valider_Saisie_Duree(p_Text.Trim(), p_Value)

            Case Else
                Return f_Valider_Saisie_String(p_Text, p_Value)

        End Select

    End Function

    ''' <summary>
    ''' An empty text counts as 0. Text that Long.Parse rejects is selected and reported as an
    ''' incorrect value.
    ''' </summary>
    Private Function f_Valider_Saisie_Integer(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        Dim lValue As Long


        If p_Text.Length = 0 Then
            lValue = 0
        Else
            Try
                lValue = Long.Parse(p_Text, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowThousands)
            Catch ex As Exception
                txt_Texte.Select(0, txt_Texte.Text.Length)
                f_Afficher_message(0)
                Return False
            End Try
        End If

        ' Zero skips the range check and is refused only under ZeroNo, so with MinValue 5 an entry
        ' of 0 still passes in the other zero modes.
        If lValue = 0 Then
            If _ZeroValue = eTextBoxZero.ZeroNo Then
                'pb saisie d'une valeur nulle
                txt_Texte.Select(0, txt_Texte.Text.Length)
                f_Afficher_message(1)
                Return False
            End If
        ElseIf lValue < _MinValue Or lValue > _MaxValue Then
            txt_Texte.Select(0, txt_Texte.Text.Length)
            f_Afficher_message(1)
            Return False
        End If

        p_Value = lValue

        Return True


    End Function

    ''' <summary>
    ''' Same rules as the integer case, but parsed with Double.Parse in the current culture.
    ''' Decimals are compared against the integer bounds, so 10.5 fails when MaxValue is 10.
    ''' </summary>
    Private Function f_Valider_Saisie_Decimal(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        Dim dValue As Double


        If p_Text.Length = 0 Then
            dValue = 0
        Else
            Try
                dValue = Double.Parse(p_Text)
            Catch ex As Exception
                txt_Texte.Select(0, txt_Texte.Text.Length)
                f_Afficher_message(0)
                Return False
            End Try
        End If

        If dValue = 0 Then
            If _ZeroValue = eTextBoxZero.ZeroNo Then
                'pb saisie d'une valeur nulle
                txt_Texte.Select(0, txt_Texte.Text.Length)
                f_Afficher_message(1)
                Return False
            End If
        ElseIf dValue < _MinValue Or dValue > _MaxValue Then
            'pb de saisie
            txt_Texte.Select(0, txt_Texte.Text.Length)
            f_Afficher_message(1)
            Return False
        End If

        p_Value = dValue

        Return True

    End Function

    ''' <summary>
    ''' Empty text validates as 0 minutes, which still fails when MinValue is above 0. Otherwise the
    ''' four patterns are tried in order and the first match supplies days, hours and minutes.
    ''' Example: "99:99" matches none and shows the duration format message.
    ''' </summary>
    Private Function f_Valider_Saisie_Duree(ByVal p_Text As String, ByRef p_Value As Object) As Boolean

        If p_Text.Length = 0 Then
            'pas de saisie
            Return f_Valider_Saisie_Heure_minute("0", "0", "0", p_Value)
        End If

        ' recherche HH : mm
        Dim oMatch As Match
        If Not Me._FormatLoaded Then
            f_Init_BoxFormat()
        End If
        oMatch = _BoxRegex(0).Match(p_Text)
        If oMatch.Success AndAlso oMatch.Groups.Count >= 3 Then
            Dim strHeures As String = oMatch.Groups(2).ToString()
            ' A single minute digit is read as tens, so "1:5" means 1 hour 50 minutes, not 1 hour
            ' 5.
            If strHeures.Length = 1 Then
                strHeures += "0"
            End If
            Return f_Valider_Saisie_Heure_minute("0", oMatch.Groups(1).ToString(), strHeures, p_Value)
        End If

        ' recherche minutes seules
        oMatch = _BoxRegex(1).Match(p_Text)
        If oMatch.Success AndAlso oMatch.Groups.Count >= 2 Then
            Return f_Valider_Saisie_Heure_minute("0", "0", oMatch.Groups(1).ToString(), p_Value)
        End If

        ' recherche heures seules
        oMatch = _BoxRegex(2).Match(p_Text)
        If oMatch.Success AndAlso oMatch.Groups.Count >= 2 Then
            Return f_Valider_Saisie_Heure_minute("0", oMatch.Groups(1).ToString(), "0", p_Value)
        End If

        oMatch = _BoxRegex(3).Match(p_Text)
        If oMatch.Success AndAlso oMatch.Groups.Count >= 3 Then
            Return f_Valider_Saisie_Heure_minute(oMatch.Groups(1).ToString(), oMatch.Groups(2).ToString(), "0", p_Value)
        End If

        f_Afficher_message(2)

        Return False

    End Function

    ''' <summary>
    ''' Turns day, hour and minute strings into total minutes, with blanks counting as 0. The total
    ''' is checked against MinValue and MaxValue, which are minutes here, and stored in both
    ''' _oValeur and p_Value as an Integer. Any part that is not an Int32 gives the format message.
    ''' </summary>
    Private Function f_Valider_Saisie_Heure_minute(ByVal p_strJours As String, ByVal p_strHeures As String, ByVal p_strMinutes As String, ByRef p_Value As Object) As Boolean

        Dim lValue As Long
        If p_strJours.Trim().Length = 0 Then
            p_strJours = "0"
        End If
        If p_strHeures.Trim().Length = 0 Then
            p_strHeures = "0"
        End If
        If p_strMinutes.Trim().Length = 0 Then
            p_strMinutes = "0"
        End If

        Dim iHeures, iJours, iValue As Int32
        If Int32.TryParse(p_strJours, iJours) Then
            If Int32.TryParse(p_strHeures, iHeures) Then
                If Int32.TryParse(p_strMinutes, lValue) Then
                    ' Example: "2j4" gives 0 + 2 * 1440 + 4 * 60 = 3120 minutes, shown later as
                    ' "52:00".
                    lValue += iJours * 1440L + iHeures * 60L
                    If lValue < _MinValue Or lValue > _MaxValue Then
                        f_Afficher_message(3)
                        Return False
                    ElseIf lValue > Int32.MaxValue Then
                        f_Afficher_message(3)
                        Return False
                    End If
                    iValue = CInt(lValue)
                    _oValeur = iValue
                    p_Value = iValue
                    Return True
                End If
            End If
        End If
        f_Afficher_message(2)
        Return False

    End Function

    Private Function f_Valider_Saisie_String(ByVal p_Text As String, ByRef p_Value As Object) As Boolean
        p_Value = p_Text
        Return True
    End Function

    ''' <summary>
    ''' Shows a warning box titled with the label text. Index 1 is a numeric range, 2 a bad
    ''' duration, 3 a duration range shown as h:mm, and anything else (0 in practice) an incorrect
    ''' value. Shared translated messages are used when set.
    ''' </summary>
    Private Sub f_Afficher_message(ByVal Index As Integer)

        Dim m As String

        Select Case Index
            Case 1
                If _Msg_MinMax.Length > 0 Then
                    ' Example: Msg_MinMax "From %1 to %2" with bounds 1 and 10 under format "0 "
                    ' gives "From 1  to 10 ", since the format's trailing space is kept.
                    m = _Msg_MinMax.Replace("%1", _MinValue.ToString(_BoxFormat))
                    m = m.Replace("%2", _MaxValue.ToString(_BoxFormat))
                Else
                    m = String.Concat("La valeur doit être comprise entre ", _MinValue.ToString(_BoxFormat), " et ", _MaxValue.ToString(_BoxFormat), ".")
                End If
            Case 2
                If _Msg_IncorrectDuree.Length > 0 Then
                    m = _Msg_IncorrectDuree
                Else
                    m = "Valeur incorrecte. Veuillez saisir au format Heures - Minutes."
                End If
            Case 3
                If _Msg_MinMax.Length > 0 Then
                    m = _Msg_MinMax.Replace("%1", f_Format_Duree_ISO(_MinValue))
                    ' With MaxValue 1440 minutes the bound is written "24:00".
                    m = m.Replace("%2", f_Format_Duree_ISO(_MaxValue))
                Else
                    m = String.Concat("La valeur doit être comprise entre ", f_Format_Duree_ISO(_MinValue), " et ", f_Format_Duree_ISO(_MaxValue), ".")
                End If
            Case Else
                If _Msg_IncorrectValue.Length > 0 Then
                    m = _Msg_IncorrectValue
                Else
                    m = "Valeur incorrecte."
                End If
        End Select

        MsgBox(m, MsgBoxStyle.Exclamation, LabelText)

    End Sub

    ''' <summary>
    ''' Moves focus to the next tab stop, wrapping around, and focuses the form's new active
    ''' control. Any exception, such as when there is no parent or active control, is ignored.
    ''' </summary>
    Private Sub f_Select_Next_Control()

        Try
            txt_Texte.Select()
            Me.Parent.SelectNextControl(Me, True, True, True, True)
            Me.ParentForm.ActiveControl.Focus()
        Catch
        End Try

    End Sub

#End Region

#Region "Propriétés"

    ''' <summary>
    ''' Get returns the displayed text, including format spaces such as "1:30 ". Set stores
    ''' normalized text whatever validation returns; validation runs first so that a duration's
    ''' minutes are in _oValeur, and it may show a message box.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shadows Property Text() As String
        Get
            Return txt_Texte.Text
        End Get
        Set(ByVal Value As String)
            Me.f_Valider_Saisie(Value)
            Me.f_ModifierBoxText(Value)
        End Set
    End Property

    ''' <summary>
    ''' Stored value and the bound property. Setting it redisplays the box, then writes the value to
    ''' the data source, which only happens through this explicit WriteValue.
    ''' </summary>
    <Bindable(True)> _
    <Category("Box")> _
    <DescriptionAttribute("La valeur contenue dans ce controle.")> _
    <DefaultValue("")> _
    Public Property BoxText() As String
        Get
            Return Me._BoxText
        End Get
        Set(ByVal Value As String)
            _BoxText = Value
            f_Afficher_Valeur()
            If Not _BindData Is Nothing Then
                _BindData.WriteValue()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unscaled width; OnPaint multiplies it by the horizontal scale factor.
    ''' </summary>
    <Category("Box")> _
    <DefaultValue(100)> _
    <DescriptionAttribute("Largeur de la partie 'boite' du controle.")> _
    <Localizable(True)> _
    Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Integer)
            _BoxWidth = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box")> _
    <DescriptionAttribute("Hauteur de la partie 'boite' du controle.")> _
    <DefaultValue(20)> _
    <Localizable(True)> _
    Public Property BoxHeight() As Integer
        Get
            Return _BoxHeight
        End Get
        Set(ByVal Value As Integer)
            _BoxHeight = Value
            Me.Invalidate()
        End Set
    End Property

    'Par défaut, la boite est alignée à droite.
    <Category("Box")> _
    <DescriptionAttribute("Position gauche de la partie 'boite' du controle.")> _
    <DefaultValue(-1)> _
    <Localizable(True)> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal Value As Integer)
            _BoxLeft = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(True)> _
    <DescriptionAttribute("Active ou non la mise à l'échelle automatique par rapport aux propriétés d'affichage de l'ordinateur.")> _
    Public Property Autoscaling() As Boolean
        Get
            Return Me._AutoScaling
        End Get
        Set(ByVal Value As Boolean)
            _AutoScaling = Value
            Me.Invalidate()
        End Set
    End Property

    'Utilise la valeur par défaut de la textBox
    <Category("Box")> _
    <DefaultValue(GetType(System.Windows.Forms.BorderStyle), "FixedSingle")> _
    <DescriptionAttribute("Style de la bordure du controle.")> _
    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return Me.txt_Texte.BorderStyle
        End Get
        Set(ByVal value As System.Windows.Forms.BorderStyle)
            Me.txt_Texte.BorderStyle = value
            Me.Invalidate()
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectionStart() As Integer
        Get
            Return txt_Texte.SelectionStart
        End Get
        Set(ByVal Value As Integer)
            txt_Texte.SelectionStart = Value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectionLength() As Integer
        Get
            Return txt_Texte.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            txt_Texte.SelectionLength = Value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property SelectedText() As String
        Get
            Return txt_Texte.SelectedText
        End Get
        Set(ByVal Value As String)
            txt_Texte.SelectedText = Value
            ' The whole resulting text is validated, which may show a message, and stored.
            f_Valider_Saisie(txt_Texte.Text)
            f_ModifierBoxText(txt_Texte.Text)
        End Set
    End Property

    'ajout de la propriété alignement
    <Category("Box")> _
    <DefaultValue(GetType(HorizontalAlignment), "Left")> _
    <Description("Alignement horizontal du texte.")> _
    Public Property TextAlign() As HorizontalAlignment
        Get
            Return txt_Texte.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            txt_Texte.TextAlign = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(GetType(ScrollBars), "None")> _
    <Description("Barres de défilement en multiligne.")> _
    Public Property Scrollbars() As ScrollBars
        Get
            Return txt_Texte.ScrollBars
        End Get
        Set(ByVal Value As ScrollBars)
            txt_Texte.ScrollBars = Value
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(ControlChars.NullChar)> _
    <Description("Caractère à afficher pour la saisie d'un mot de passe.")> _
    Public Property PasswordChar() As Char
        Get
            Return txt_Texte.PasswordChar
        End Get
        Set(ByVal Value As Char)
            txt_Texte.PasswordChar = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(GetType(CharacterCasing), "Normal")> _
    <DescriptionAttribute("Transformation automatique des caractères en majuscules ou en minuscules.")> _
    Public Property CharacterCasing() As CharacterCasing
        Get
            Return txt_Texte.CharacterCasing
        End Get
        Set(ByVal value As CharacterCasing)
            txt_Texte.CharacterCasing = value
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(32767)> _
    <DescriptionAttribute("Longueur maximale du texte saisi (tous types de données).")> _
    Public Property MaxLength() As Integer
        Get
            Return txt_Texte.MaxLength
        End Get
        Set(ByVal value As Integer)
            txt_Texte.MaxLength = value
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(2)> _
    <Description("Nombre de chiffres après la virgule (type décimal).")> _
    Public Property DecimalDigits() As Integer
        Get
            Return _DecimalDigits
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 10 are replaced by 0 rather than clamped, so 12 gives no
            ' decimals.
            If Value >= 0 And Value <= 10 Then
                _DecimalDigits = Value
            Else
                _DecimalDigits = 0
            End If
            ' The format is only marked stale here; it is rebuilt on the next display, validation
            ' or paint.
            _FormatLoaded = False
        End Set
    End Property

    <Category("Box")> _
    <Description("Indique le comportement de la valeur zéro (Type décimal ou entier).")> _
    <DefaultValue(GetType(eTextBoxZero), "ZeroYesHide")> _
    Public Property ZeroValue() As eTextBoxZero
        Get
            Return _ZeroValue
        End Get
        Set(ByVal Value As eTextBoxZero)
            _ZeroValue = Value
        End Set
    End Property

    <Category("Box")> _
    <Description("Indique s'il faut afficher le caractère de séparation des milliers (Type décimal ou entier).")> _
    <DefaultValue(False)> _
    Public Property ThousandsVisible() As Boolean
        Get
            Return _ThousandsVisible
        End Get
        Set(ByVal Value As Boolean)
            _ThousandsVisible = Value
            _FormatLoaded = False
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(3)> _
    <Description("Type de données de la valeur contenue dans ce controle.")> _
    Public Property BoxDataType() As eUniteBoxDataType
        Get
            Return _BoxDataType
        End Get
        Set(ByVal Value As eUniteBoxDataType)
            ' Unlike the digits and thousands settings, a type change rebuilds the format and
            ' duration patterns at once. Binding handlers chosen by BindData are not swapped.
            _BoxDataType = Value
            f_Init_BoxFormat()
        End Set
    End Property

    ''' <summary>
    ''' For durations both bounds are minutes, e.g. MaxValue 1440 allows up to 24:00.
    ''' </summary>
    <Category("Box")> _
    <DefaultValue(0)> _
    <Description("Valeur minimale autorisée en saisie (type décimal ou entier).")> _
    Public Property MinValue() As Integer
        Get
            Return _MinValue
        End Get
        Set(ByVal value As Integer)
            _MinValue = value
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(Integer.MaxValue)> _
    <Description("Valeur maximale autorisée en saisie (type décimal ou entier).")> _
    Public Property MaxValue() As Integer
        Get
            Return _MaxValue
        End Get
        Set(ByVal value As Integer)
            _MaxValue = value
        End Set
    End Property

#Region "CheckBox"

    <Category("Controle")> _
    <DefaultValue(False)> _
    <DescriptionAttribute("Lit ou définit si le controle gère la checkbox de validation.")> _
    Public Property CheckBoxVisible() As Boolean
        Get
            Return _blnCheckBoxVisible
        End Get
        Set(ByVal Value As Boolean)
            _blnCheckBoxVisible = Value
            ' Showing the checkbox makes the box read-only exactly when the checkbox state is
            ' unchecked; hiding it lifts that lock.
            If Value = False Then _ReadOnlyCheck = False Else _ReadOnlyCheck = Not _blnCheckState
            f_Position_CheckBox()
            If Not chk_Control Is Nothing Then
                chk_Control.Enabled = Value
            End If
            ' The inner box leaves the tab order whenever either read-only flag holds.
            txt_Texte.ReadOnly = _ReadOnly Or _ReadOnlyCheck
            txt_Texte.TabStop = Not txt_Texte.ReadOnly
            Me.Invalidate()
            chk_Control_CheckedChanged(Nothing, Nothing)
        End Set
    End Property

    <Category("Controle")> _
    <DefaultValue(True)> _
    <DescriptionAttribute("Lit ou définit si la zone de saisie et active ou non")> _
    Public ReadOnly Property SaisieActive() As Boolean
        Get
            Return Not _ReadOnlyCheck
        End Get
    End Property

    <Category("Controle")> _
    <DefaultValue(False)> _
    <DescriptionAttribute("Lit ou définit l'état du controle checkbox")> _
    Public Property CheckState() As Boolean
        Get
            Return _blnCheckState
        End Get
        Set(ByVal Value As Boolean)
            ' This also locks the box when set to False while the checkbox is hidden, because
            ' _ReadOnlyCheck is set either way.
            _blnCheckState = Value
            _ReadOnlyCheck = Not _blnCheckState
            If Not _ReadOnly Then
                If _blnCheckState And Not chk_Control Is Nothing Then
                    chk_Control.Enabled = True
                End If
                ' Reassigning ReadOnly reruns f_Basculer_ReadOnly so colors and the context menu
                ' follow the new check state.
                Me.ReadOnly = _ReadOnly
            End If
            txt_Texte.ReadOnly = _ReadOnly Or _ReadOnlyCheck
            Me.Invalidate()
        End Set
    End Property

    <Category("Box")> _
    <DefaultValue(False)> _
    <Description("indique si la valeur est en lecture seule.")> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return Me._ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' f_Basculer_ReadOnly applies colors, selectability and the context menu for the
            ' combined read-only state.
            Me._ReadOnly = Value
            f_Basculer_ReadOnly()
            Me.Invalidate()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Applies the combined read-only state. Read-only means non-selectable, read-only colors and a
    ''' context menu with a single Copy item; editable restores the normal colors and the default
    ''' menu. The checkbox is disabled while ReadOnly is set.
    ''' </summary>
    Private Sub f_Basculer_ReadOnly()

        If Me._ReadOnly OrElse Me._ReadOnlyCheck Then
            Me.SetStyle(ControlStyles.Selectable, False)
            txt_Texte.BackColor = _BoxRoBackColor
            txt_Texte.ForeColor = _BoxRoForeColor
            ' The menu is rebuilt on every switch to read-only, so the previous one is disposed
            ' first.
            If Not _cms_Box Is Nothing Then _cms_Box.Dispose()
            _cms_Box = New ContextMenuStrip()
            If _Msg_Copy.Length > 0 Then
                _cms_Box.Items.Add(_Msg_Copy, Nothing, AddressOf Me.cms_Copier)
            Else
                _cms_Box.Items.Add("Copier", Nothing, AddressOf Me.cms_Copier)
            End If
            Me.txt_Texte.ContextMenuStrip = _cms_Box
        Else
            Me.SetStyle(ControlStyles.Selectable, True)
            txt_Texte.BackColor = _BoxBackColor
            txt_Texte.ForeColor = _BoxForeColor
            txt_Texte.ContextMenuStrip = Nothing
        End If
        If Me._blnCheckBoxVisible AndAlso chk_Control IsNot Nothing Then
            chk_Control.Enabled = Not Me._ReadOnly
        End If

    End Sub

#Region "Libellé"

    <Category("Libellé")> _
    <DefaultValue("h")> _
    <DescriptionAttribute("Texte de l'unité aprés la boite de saisie de la valeur.")> _
    <Localizable(True)> _
    Public Property LabelUnite() As String
        Get
            Return _LabelUnite
        End Get
        Set(ByVal Value As String)
            _LabelUnite = Value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Valeur"

    <Category("Valeur")> _
    <Localizable(False)> _
    <DefaultValue("")> _
    <Description("Valeur de retour")> _
    Public Property Valeur() As Object
        Get
            Return _oValeur
        End Get
        Set(ByVal value As Object)
            ' Unlike BoxText, this does not write to the data binding. A Nothing value leaves the
            ' previous _BoxText shown.
            _oValeur = value
            If Not _oValeur Is Nothing Then
                _BoxText = _oValeur.ToString()
            End If
            f_Afficher_Valeur()
        End Set
    End Property

#End Region

#Region "Labels"

    <Category("Libellé")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    <DescriptionAttribute("Texte du libellé devant la boite de saisie de la valeur.")> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé")> _
    <DefaultValue(True)> _
    <DescriptionAttribute("Indique si le libellé doit être souligné.")> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé")> _
    <Description("Alignement horizontal du libellé.")> _
    <DefaultValue(GetType(System.Drawing.StringAlignment), "Near")> _
    Public Property LabelAlignment() As System.Drawing.StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As System.Drawing.StringAlignment)
            _LabelAlignment = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé")> _
    <DefaultValue("")> _
    <DescriptionAttribute("Fonte du libellé.")> _
    Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal Value As Font)
            _LabelFont = Value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Couleurs"

    <Category("Couleurs")> _
    <DefaultValue(GetType(System.Drawing.Color), "Window")> _
    <DescriptionAttribute("Indique la couleur d'arrière-plan de la boite de saisie.")> _
    Public Property BoxBackColor() As System.Drawing.Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _BoxBackColor = Value
            ' The normal colors reach the text box only while it is editable; otherwise they are
            ' kept for the next switch back.
            If Not _ReadOnly And Not _ReadOnlyCheck Then
                txt_Texte.BackColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs")> _
    <DefaultValue(GetType(System.Drawing.Color), "WindowText")> _
    <DescriptionAttribute("Indique la couleur du texte de la valeur dans la boite de saisie.")> _
    Public Property BoxForeColor() As System.Drawing.Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _BoxForeColor = Value
            If Not _ReadOnly And Not _ReadOnlyCheck Then
                txt_Texte.ForeColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs")> _
    <DefaultValue(GetType(System.Drawing.Color), "LemonChiffon")> _
    <DescriptionAttribute("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoBackColor() As System.Drawing.Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _BoxRoBackColor = Value
            ' Read-only colors apply at once only while either read-only flag holds.
            If _ReadOnly Or _ReadOnlyCheck Then
                txt_Texte.BackColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs")> _
    <DefaultValue(GetType(System.Drawing.Color), "Black")> _
    <DescriptionAttribute("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoForeColor() As System.Drawing.Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _BoxRoForeColor = Value
            If _ReadOnly Or _ReadOnlyCheck Then
                txt_Texte.ForeColor = Value
            End If
        End Set
    End Property

    <Category("Couleurs")> _
    <DefaultValue(GetType(System.Drawing.Color), "Window")> _
    <DescriptionAttribute("Indique la couleur de la ligne sous le libellé.")> _
    Public Property LineColor() As System.Drawing.Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _LineColor = Value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Boutons"

    <Category("Boutons")> _
    <DefaultValue(6)> _
    <DescriptionAttribute("Distance entre les deux boutons droits.")> _
    Public Property SizeBetweenRightButtons() As Integer
        Get
            Return _SizeBetweenRightButtons
        End Get
        Set(ByVal Value As Integer)
            _SizeBetweenRightButtons = Value
            Me.Invalidate()
        End Set
    End Property

#End Region

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Property ToolTip() As System.Windows.Forms.ToolTip
        Get
            Return _ToolTip
        End Get
        Set(ByVal value As System.Windows.Forms.ToolTip)
            _ToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' False from the start of each Validating until Validated runs, so a cancelled validation
    ''' leaves it False.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public ReadOnly Property DataEntryValidated() As Boolean
        Get
            Return _DataEntryValidated
        End Get
    End Property

    ' Traduction pour les valeurs par defaut
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shared Property Msg_IncorrectValue() As String
        Get
            Return _Msg_IncorrectValue
        End Get
        Set(ByVal value As String)
            _Msg_IncorrectValue = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shared Property Msg_IncorrectDuree() As String
        Get
            Return _Msg_IncorrectDuree
        End Get
        Set(ByVal value As String)
            _Msg_IncorrectDuree = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shared Property Msg_MinMax() As String
        Get
            Return _Msg_MinMax
        End Get
        Set(ByVal value As String)
            _Msg_MinMax = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False)> _
    Public Shared Property Msg_Copy() As String
        Get
            Return _Msg_Copy
        End Get
        Set(ByVal value As String)
            _Msg_Copy = value
        End Set
    End Property

#End Region

#Region "Databinding"

#Region " Propriétés "

    ''' <summary>
    ''' Flag permettant de selectionner la cellule lorsqu'elle possède le focus
    ''' </summary>
    <Category("Box")> _
    <DescriptionAttribute("Flag permettant de selectionner la cellule lorsqu'elle possède le focus.")> _
    <DefaultValue(False)> _
    Public Property SelectOnFocus() As Boolean
        Get
            Return Me._SelectOnFocus
        End Get
        Set(ByVal Value As Boolean)
            _SelectOnFocus = Value
        End Set
    End Property

#End Region

#Region " Fonctions "

    ''' <summary>
    ''' Définit la source data du composant
    ''' </summary>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)

        ' Binds the source member to BoxText, with formatting on and no automatic write-back;
        ' BoxText writes explicitly. Format and Parse handlers are chosen from BoxDataType at this
        ' call, so the type must be set first. Calling it twice adds a second binding.
        _BindData = New Binding("BoxText", DataSource, DataMember, True, DataSourceUpdateMode.Never)
        Me.DataBindings.Add(_BindData)

        Select Case _BoxDataType
            Case eUniteBoxDataType.Integer
                AddHandler _BindData.Format, AddressOf OnBindingFormat_Integer
                AddHandler _BindData.Parse, AddressOf OnBindingParse_Integer
            Case eUniteBoxDataType.Decimal
                AddHandler _BindData.Format, AddressOf OnBindingFormat_Decimal
                AddHandler _BindData.Parse, AddressOf OnBindingParse_Decimal
            Case eUniteBoxDataType.Duree
                AddHandler _BindData.Format, AddressOf OnBindingFormat_Duree
                AddHandler _BindData.Parse, AddressOf OnBindingParse_Duree
            Case Else
                AddHandler _BindData.Format, AddressOf OnBindingFormat_String
                AddHandler _BindData.Parse, AddressOf OnBindingParse_String
        End Select


    End Sub

    Public Function Get_LeftPopUp_Location(ByVal FormSize As System.Drawing.Size) As System.Drawing.Point

    End Function

    Public Function Get_RightPopUp_Location(ByVal FormSize As System.Drawing.Size) As System.Drawing.Point

    End Function

#End Region

#End Region

#Region "Zone de texte interne au controle"

    ''' <summary>
    ''' SelectAll, Copy and Cut act only when there is text or a selection; Paste works only on an
    ''' editable box holding clipboard text. Pasted text is checked on the next validation, not on
    ''' paste.
    ''' </summary>
    Public Sub SelectAll()
        If txt_Texte.Text.Length > 0 Then txt_Texte.SelectAll()
    End Sub

    Public Sub Copy()
        If txt_Texte.SelectionLength > 0 Then txt_Texte.Copy()
    End Sub

    Public Sub Cut()
        If txt_Texte.SelectionLength > 0 Then txt_Texte.Cut()
    End Sub

    Public Sub Paste()
        If _ReadOnly = False AndAlso _ReadOnlyCheck = False Then
            If Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) = True Then
                txt_Texte.Paste()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the selection, or the whole text when nothing is selected, so the read-only menu's
    ''' Copy always has something to copy unless the box is empty.
    ''' </summary>
    Private Sub cms_Copier(ByVal sender As Object, ByVal e As System.EventArgs)
        If txt_Texte.SelectionLength > 0 Then
            Clipboard.SetText(txt_Texte.SelectedText)
        ElseIf txt_Texte.TextLength > 0 Then
            Clipboard.SetText(txt_Texte.Text)
        End If
    End Sub

    'Methode appelée sur l'appuie de la touche escape
    Public Sub Cancel()
        ' Restores the display from the stored value, dropping unvalidated typing.
        f_Afficher_Valeur()
    End Sub

    ''' <summary>
    ''' Takes a width in design units, e.g. 200 on a 120 dpi form in Dpi mode gives 250 px.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = p_Width * _XScaleFactor
    End Sub

    ''' <summary>
    ''' Clamps non-zero values to MinValue..MaxValue, e.g. MaxValue 10 turns 15 into "10". Zero
    ''' bypasses the clamp and becomes empty under ZeroEmptyYes, otherwise "0".
    ''' </summary>
    Public Sub SetValue(ByVal Value As Integer)

        Dim p_str As String
        If Value = 0 Then
            If Me._ZeroValue = eTextBoxZero.ZeroEmptyYes Then
                p_str = ""
            Else
                p_str = f_Format_Integer_ISO(0)
            End If
        Else
            If Value < _MinValue Then
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If
            p_str = f_Format_Integer_ISO(Value)
        End If
        If _BoxText <> p_str Then
            Me.BoxText = p_str
        End If

    End Sub

    ''' <summary>
    ''' Decimals go through the Double overload, so they are stored in the dot-separated form.
    ''' </summary>
    Public Sub SetValue(ByVal Value As Decimal)
        Me.SetValue(Convert.ToDouble(Value))
    End Sub

    ''' <summary>
    ''' Same zero and clamping rules as the integer overload, e.g. 3.5 is stored as "3.5".
    ''' </summary>
    Public Sub SetValue(ByVal Value As Double)
        Dim p_str As String
        If Value = 0 Then
            If Me._ZeroValue = eTextBoxZero.ZeroEmptyYes Then
                p_str = ""
            Else
                p_str = f_Format_Decimal_ISO(0)
            End If
        Else
            If Value < _MinValue Then
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If
            p_str = f_Format_Decimal_ISO(Value)
        End If
        If _BoxText <> p_str Then
            Me.BoxText = p_str
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored text, not the displayed one; decimal text such as "3.5" cannot be parsed as
    ''' Int32 and returns 0, as do empty text and overflow.
    ''' </summary>
    Public Function GetIntegerValue() As Integer

        If _BoxText Is Nothing Then
            Return 0
        ElseIf _BoxText.Length = 0 Then
            Return 0
        Else
            Try
                Return Int32.Parse(_BoxText, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowThousands)
            Catch
                Return 0
            End Try
        End If

    End Function

    ''' <summary>
    ''' Doubles above Decimal.MaxValue are capped there instead of overflowing the conversion.
    ''' </summary>
    Public Function GetDecimalValue() As Decimal

        Dim dValue As Double = GetDoubleValue()
        If dValue > Decimal.MaxValue Then
            Return Decimal.MaxValue
        Else
            Return CType(dValue, Decimal)
        End If

    End Function

    Public Function GetDoubleValue() As Double
        Return f_Convertir_String_To_Double(_BoxText)
    End Function

#End Region

#Region "Overloads"

    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As EventArgs)
        _ImageLoaded = False
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Recomputes the layout on every paint: first the scale factors and format, then the text box
    ''' position, then the checkbox beside it, and finally the label and unit around it.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)

        f_Init_ScaleFactor()

        If Not _ImageLoaded Then
            f_LoadIcons()
        End If


        If Not _FormatLoaded Then
            f_Init_BoxFormat()
        End If

        ' Keeps the control exactly as tall as the inner text box.
        Me.Height = txt_Texte.Height

        'Dessin de la textbox
        f_Position_TextBox(pe.Graphics)
        f_Position_CheckBox()

        'Dessin du libellé et de l'unité
        f_Draw_Label(pe.Graphics)
        f_Draw_Unite(pe.Graphics)

    End Sub

    Protected Overloads Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub

    Protected Overloads Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Me.DesignMode = True Then Exit Sub
    End Sub

#Region " Gestion d'évènements locaux "

    ''' <summary>
    ''' Forwards the key to subscribers first; if they mark it handled, none of the handling below
    ''' runs.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Texte.KeyDown

        RaiseEvent KeyDown(Me, e)

        If e.Handled Then Exit Sub

        _KeyDecimalPress = False
        _blnSaisieValidee = False

        ' Read-only: Enter moves to the next control, Ctrl+A selects and Ctrl+C copies. Every
        ' other key, including plain A and C, is marked handled and swallowed.
        If _ReadOnly Or _ReadOnlyCheck Then

            Select Case e.KeyValue

                Case Keys.Enter

                    f_Select_Next_Control()
                    e.Handled = True

                Case Keys.Control
                Case Keys.A

                    If e.Control Then

                        Me.txt_Texte.SelectAll()

                    End If

                    e.Handled = True

                Case Keys.C
                    If e.Control Then

                        Me.txt_Texte.Copy()

                    End If

                    e.Handled = True

                Case Else

                    e.Handled = True

            End Select

        Else

            Select Case e.KeyValue

                ' Escape discards the typed text by rebuilding it from the stored value, and
                ' clears the selection.
                Case Keys.Escape

                    f_Afficher_Valeur()
                    txt_Texte.SelectionLength = 0
                    'si echapppe pas besoin d'aller plus loin
                    e.Handled = True

                Case Keys.Enter

                    ' In single-line mode Enter validates at once and moves on only if the text is
                    ' accepted; otherwise focus stays in the box.
                    If Not Me.txt_Texte.Multiline Then

                        If f_Valider_Saisie(Me.txt_Texte.Text) Then
                            f_Select_Next_Control()
                        Else
                            ' repositionne le focus si la saisie est incorrecte
                            txt_Texte.Focus()
                        End If

                        e.Handled = True

                    End If

                ' Remembers a keypad decimal press for the KeyPress that follows.
                Case Keys.Decimal

                    _KeyDecimalPress = True

                Case Keys.A

                    If e.Control Then

                        'pb de selectionall en mode maj/minuscule
                        Me.txt_Texte.SelectAll()
                        e.Handled = True

                    End If


                Case Else
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Rejects every character on a read-only box, then filters per type. Integers take digits, the
    ''' sign, group separators and control keys; decimals also take the decimal separator; durations
    ''' take digits and the duration characters. Only accepted characters reach the public KeyPress
    ''' event.
    ''' </summary>
    Protected Overridable Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Texte.KeyPress

        If _ReadOnly Or _ReadOnlyCheck Then
            e.Handled = True
            Exit Sub
        End If

        ' Permet de gèrer spécifiquement le KeyPress suivant le type
        Select Case Me._BoxDataType
            Case eUniteBoxDataType.String
                ' Aucunes opérations

            Case eUniteBoxDataType.Integer
                If Char.IsDigit(e.KeyChar) Then
                    ' Nombre
                ElseIf e.KeyChar = _NumberInfo.NegativeSign Then
                    ' Signe
                ElseIf e.KeyChar = _NumberInfo.NumberGroupSeparator Then
                    ' Séparateur millier
                    'Filtering separators. The setting is automatic using the Regional settings. The NumberInfo "CultureInfo.CurrentCulture.INumberFormatInfo()" is getting information from the local Regional settings.
                ElseIf Char.IsControl(e.KeyChar) Then
                    ' Validate the backspace and other control operations.
                Else
                    e.Handled = True
                    Exit Sub
                End If

            ' A keypad decimal press whose character is not the culture separator, such as '.'
            ' where the separator is ',', is replaced with the separator instead of being
            ' rejected.
            Case eUniteBoxDataType.Decimal
                If Char.IsDigit(e.KeyChar) Then
                    ' Nombre
                ElseIf e.KeyChar = _NumberInfo.NegativeSign Then
                    ' Signe
                ElseIf e.KeyChar = _NumberInfo.NumberDecimalSeparator Then
                    ' Séparateur décimal
                ElseIf e.KeyChar = _NumberInfo.NumberGroupSeparator Then
                    ' Séparateur millier
                    'Filtering separators. The setting is automatic using the Regional settings. The NumberInfo "CultureInfo.CurrentCulture.INumberFormatInfo()" is getting information from the local Regional settings.
                ElseIf Char.IsControl(e.KeyChar) Then
                    ' Validate the backspace and other control operations.
                ElseIf _KeyDecimalPress Then
                    ' Gestion du keypress "." 
                    e.KeyChar = _NumberInfo.NumberDecimalSeparator
                Else
                    e.Handled = True
                    Exit Sub
                End If

            Case eUniteBoxDataType.Duree
                If Char.IsDigit(e.KeyChar) Then
                    ' Nombre
                ElseIf Char.IsControl(e.KeyChar) Then
                    ' Validate the backspace and other control operations.
                ElseIf _tab_char_duree.Contains(e.KeyChar) Then
                    ' Constructions de la durée text.
                Else
                    e.Handled = True
                    Exit Sub
                End If

        End Select

        RaiseEvent KeyPress(Me, e)

    End Sub

    ''' <summary>
    ''' Up and Down are swallowed and not forwarded, so no subscriber can step the value with them;
    ''' every other key goes to KeyUp.
    ''' </summary>
    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Texte.KeyUp

        Select Case e.KeyValue
            Case Keys.Up
                e.Handled = True
                Exit Sub  ' Pas d'increment de la valeur
            Case Keys.Down
                e.Handled = True
                Exit Sub  ' Pas de decrement de la valeur
            Case Keys.Left
            Case Keys.Right

            Case Else
        End Select

        RaiseEvent KeyUp(Me, e)

    End Sub

    ''' <summary>
    ''' Internal validation runs first, then the public Validating, then ValidatingValue with the
    ''' parsed value; any of them can cancel. Read-only boxes are not validated. A refused text is
    ''' remembered so that an identical text is cancelled again without a second message box.
    ''' </summary>
    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txt_Texte.Validating

        Dim oValue As Object = Nothing

        ' Stays False until Validated runs, even on success, so callers can tell whether the last
        ' validation completed.
        _DataEntryValidated = False
        If Not _ReadOnly Then
            If txt_Texte.Text.Equals(_Refused) Then
                ' Mono validates again after a refusal, as VSTextBox tells: the refusal already shown
                ' stands until the next key or a new text.
                e.Cancel = True
            ElseIf f_Valider_Saisie(txt_Texte.Text, oValue) = True Then
                VSTextBox.f_Oublier_Refus(txt_Texte)
                RaiseEvent Validating(sender, e)
                If Not e.Cancel Then
                    ' The parsed value lets subscribers judge the number or minutes without
                    ' reparsing the text.
                    Dim args As New VSCancelEventArgs(e.Cancel, oValue)
                    RaiseEvent ValidatingValue(Me, args)
                    e.Cancel = args.Cancel
                End If
            Else
                ' Focus stays in the box, and the refused text is kept for the repeat check above.
                e.Cancel = True
                _Refused = txt_Texte.Text
            End If
        End If

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' As in VSTextBox: after a refusal the box is selected again before the key acts.
        If _Refused IsNot Nothing Then txt_Texte.Select()
        ' Any command key clears the remembered refusal, so the next Validating checks the text
        ' again even if it did not change.
        _Refused = Nothing
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Stores the validated text through BoxText, which reformats the display and writes to the
    ''' binding, then raises Validated. Read-only boxes skip all of this.
    ''' </summary>
    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Texte.Validated
        If Not _ReadOnly Then
            _DataEntryValidated = True
            Me.f_ModifierBoxText(Me.txt_Texte.Text)
            RaiseEvent Validated(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' A database null becomes empty text; Parse leaves string values untouched.
    ''' </summary>
    Private Sub OnBindingFormat_String(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        If IsDBNull(cevent.Value) Then cevent.Value = ""

    End Sub

    Private Sub OnBindingParse_String(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
    End Sub

    ''' <summary>
    ''' Turns the source value into stored integer text: null gives "0", integral types are used as
    ''' they are, and Decimal or Double go through Int, e.g. 3.7 gives "3". Anything else goes
    ''' through Val.
    ''' </summary>
    Private Sub OnBindingFormat_Integer(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        Dim _Value As Long = 0
        If IsDBNull(cevent.Value) Then
            _Value = 0
        ElseIf TypeOf cevent.Value Is Integer OrElse TypeOf cevent.Value Is Short OrElse TypeOf cevent.Value Is Long Then
            _Value = CType(cevent.Value, Long)
        ElseIf TypeOf cevent.Value Is Decimal OrElse TypeOf cevent.Value Is Double Then
            _Value = CType(Int(cevent.Value), Long)
        Else
            _Value = CType(Val(cevent.Value), Long)
        End If
        cevent.Value = f_Format_Integer_ISO(_Value)

    End Sub

    ''' <summary>
    ''' Leaves the value as a total minute count, e.g. 90, which the binding turns into BoxText "90"
    ''' and the display shows as "1:30 ". Fractional sources are first truncated by Int.
    ''' </summary>
    Private Sub OnBindingFormat_Duree(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        Dim _Value As TimeSpan = TimeSpan.Zero
        If IsDBNull(cevent.Value) Then
            _Value = TimeSpan.Zero
        ElseIf TypeOf cevent.Value Is Integer OrElse TypeOf cevent.Value Is Short OrElse TypeOf cevent.Value Is Long Then
            _Value = TimeSpan.FromMinutes(CType(cevent.Value, Double))
        ElseIf TypeOf cevent.Value Is Decimal OrElse TypeOf cevent.Value Is Double Then
            _Value = TimeSpan.FromMinutes(CType(Int(cevent.Value), Double))
        Else
            _Value = TimeSpan.FromMinutes(Val(cevent.Value))
        End If
        cevent.Value = _Value.TotalMinutes

    End Sub

    ''' <summary>
    ''' Empty text goes back to the source as 0. Other text becomes a Double through Val unless the
    ''' target is a string, e.g. "42" gives 42.
    ''' </summary>
    Private Sub OnBindingParse_Integer(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        If cevent.Value = "" Then
            cevent.Value = 0
        ElseIf cevent.DesiredType IsNot GetType(String) Then
            cevent.Value = Val(cevent.Value)
        End If

    End Sub

    ''' <summary>
    ''' Converts stored duration text back to minutes, e.g. "1:30" gives 90.
    ''' </summary>
    Private Sub OnBindingParse_Duree(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        If cevent.Value = "" Then
            cevent.Value = 0
        ElseIf cevent.DesiredType IsNot GetType(String) Then
            cevent.Value = f_Convertir_Duree_To_Minutes(CStr(cevent.Value))
        End If

    End Sub


    ''' <summary>
    ''' Source numbers become dot-separated stored text, e.g. 3.5 gives "3.5", and null gives "0".
    ''' </summary>
    Private Sub OnBindingFormat_Decimal(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)

        Dim _Value As Double
        If IsDBNull(cevent.Value) Then
            _Value = 0
        ElseIf TypeOf cevent.Value Is Decimal OrElse TypeOf cevent.Value Is Double OrElse TypeOf cevent.Value Is Integer OrElse TypeOf cevent.Value Is Short OrElse TypeOf cevent.Value Is Long Then
            _Value = CType(cevent.Value, Double)
        Else
            _Value = Val(cevent.Value)
        End If
        cevent.Value = f_Format_Decimal_ISO(_Value)

    End Sub

    Private Sub OnBindingParse_Decimal(ByVal sender As Object, ByVal cevent As System.Windows.Forms.ConvertEventArgs)
        If cevent.Value = "" Then
            cevent.Value = 0
        ElseIf cevent.DesiredType IsNot GetType(String) Then
            cevent.Value = Val(cevent.Value)
        End If
    End Sub

    ''' <summary>
    ''' Shows the full text on hover, which helps when the box is too narrow for it.
    ''' </summary>
    Private Sub TextBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Texte.MouseHover
        If Not _ToolTip Is Nothing Then
            _ToolTip.SetToolTip(txt_Texte, txt_Texte.Text)
        End If
    End Sub

    ''' <summary>
    ''' A click on the control surface of a read-only box passes focus on instead of keeping it.
    ''' </summary>
    Private Sub VSUniteTextBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If _ReadOnly Then f_Select_Next_Control()
    End Sub

    ''' <summary>
    ''' A read-only box pushes focus to the next control as soon as it receives it. In a plain text
    ''' box the caret goes to the end without a selection.
    ''' </summary>
    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Texte.GotFocus
        If _ReadOnly OrElse _ReadOnlyCheck Then
            f_Select_Next_Control()
        ElseIf Me._BoxDataType = eUniteBoxDataType.String Then
            ' Positionne la selection de texte en fin de texte
            txt_Texte.SelectionStart = txt_Texte.Text.Length
            txt_Texte.SelectionLength = 0
        End If
    End Sub

    ''' <summary>
    ''' With SelectOnFocus, entering the box by keyboard or by mouse selects its whole text.
    ''' </summary>
    Protected Overridable Sub TextBox1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Texte.Enter
        If _SelectOnFocus Then Me.SelectAll()
    End Sub

    ''' <summary>
    ''' Without SelectOnFocus the click is forwarded as the control's own Click, so
    ''' VSUniteTextBox_Click also runs for clicks in the box.
    ''' </summary>
    Protected Overridable Sub TextBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Texte.Click

        If _SelectOnFocus Then
            Me.SelectAll()
        Else
            Me.OnClick(e)
        End If

    End Sub

    ''' <summary>
    ''' Any change, typed or set by code, is re-raised as this control's TextChanged.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Texte.TextChanged
        _blnSaisieValidee = False
        RaiseEvent TextChanged(Me, e)
    End Sub

    Private Sub chk_Control_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Control.CheckedChanged

    End Sub

    Private Sub chk_Control_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Control.Click

    End Sub

    Private Sub chk_Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Control.GotFocus

    End Sub

    ''' <summary>
    ''' Space without modifiers toggles the checkbox through the same path as a mouse click.
    ''' </summary>
    Private Sub chk_Control_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles chk_Control.KeyDown

        If Not (e.Alt Or e.Control Or e.Shift) Then
            If e.KeyCode = Keys.Space Then
                chk_Control_MouseUp(Nothing, Nothing)
            End If

        End If

    End Sub

    Private Sub chk_Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chk_Control.MouseDown

    End Sub

    ''' <summary>
    ''' Toggles the check state, but only when the checkbox exists and the control has an active
    ''' child. It then applies the matching colors and read-only state and focuses the box when
    ''' checked. The box stays read-only when checked if ReadOnly is set.
    ''' </summary>
    Private Sub chk_Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chk_Control.MouseUp
        Dim blnCheckTemporaire As Boolean = _blnCheckState
        If Not chk_Control Is Nothing AndAlso Not Me.ActiveControl Is Nothing Then
            _blnCheckState = Not _blnCheckState
            chk_Control.Checked = _blnCheckState
        End If
        If _blnCheckBoxVisible AndAlso Not chk_Control Is Nothing Then
            If chk_Control.Checked Then
                _ReadOnlyCheck = False
                txt_Texte.BackColor = _BoxBackColor
                txt_Texte.ForeColor = _BoxForeColor
                _blnCheckState = True
                txt_Texte.ReadOnly = _ReadOnly
                txt_Texte.Focus()
            Else
                txt_Texte.BackColor = _BoxRoBackColor
                txt_Texte.ForeColor = _BoxRoForeColor
                _ReadOnlyCheck = True
                _blnCheckState = False
                txt_Texte.ReadOnly = True
            End If
            ' CheckChange fires only on a real change, e.g. a click that found no active control
            ' and so left the state alone raises nothing.
            If blnCheckTemporaire <> _blnCheckState Then
                RaiseEvent CheckChange(Me, e)
            End If
        End If
    End Sub

#End Region

#End Region

End Class
