' Holds a duration in minutes and shows it as hours and minutes, or as whole days, in a pair of
' editable up-down boxes that each have a read-only text-box twin. Assigning BoxDuration clamps
' the value to _MinValue.._MaxValue, and f_Afficher_Duration then splits it into the boxes. Enter
' or Validating on a box runs f_Valider_Saisie, which rebuilds the minutes from the boxes. Each
' OnPaint works out scale factors, lays the boxes out against the right edge in f_DrawTextBox, and
' then draws the labels in f_DrawLabel, which depends on that layout. BindData binds BoxDuration
' to a data source, and the inner boxes' key and validation events are raised again as the
' control's own.
Option Explicit On
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

''' -----------------------------------------------------------------------------
''' Class	 : VSDurationBox
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Controle durée composite.
''' Il est composé de 2 boites de saisie avec deux libellés (par défaut heures minutes)
''' Il est possible d'avoir un libelle extérieur
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class VSDurationBox
    Inherits System.Windows.Forms.UserControl

#Region " Propriétés internes "
    ''' <summary>
    ''' Stored duration in minutes and the only source of truth; the boxes are just a view of it,
    ''' written out by f_Afficher_Duration and read back by f_Valider_Saisie.
    ''' </summary>
    Private _BoxDuration As Integer
    Private _BoxUnit As eDurationBoxUnit
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelUnderline As Boolean = True
    Private _BoxBackColor As Color
    Private _BoxForeColor As Color
    Private _BoxRoBackColor As Color
    Private _BoxRoForeColor As Color
    Private _LineColor As Color
    Private _Unit1LabelText As String = ""
    Private _Unit2LabelText As String = ""
    Private _Unit1LabelWidth As Integer = 50
    Private _Unit2LabelWidth As Integer = 50
    Private _Box1Width As Integer = 80
    Private _Box2Width As Integer = 40
    Private _ReadOnly As Boolean = False
    Private _MinValue As Integer
    Private _MaxValue As Integer   ' 366 jours * 24 * 60
    Private _LabelFormat As StringFormat
    ''' <summary>
    ''' Set by f_DrawTextBox from _BoxUnit and then read by f_DrawLabel, so it is only current after
    ''' a layout pass.
    ''' </summary>
    Private _Unit2Visible As Boolean = False
    ''' <summary>
    ''' Set to True for the span of f_Afficher_Duration and f_Valider_Saisie, and reset to False
    ''' when each one finishes.
    ''' </summary>
    Private _Validation_en_cours As Boolean = False
    ''' <summary>
    ''' Multiplier for the box widths in f_DrawTextBox; OnPaint recomputes it from the parent form's
    ''' auto-scale settings each time, and it stays 1.0 until the first paint.
    ''' </summary>
    Private _XScaleFactor As Single = 1.0F
    Private _YScaleFactor As Single = 1.0F
    ''' <summary>
    ''' The Binding created by BindData, kept so that f_Liberer_Ressources can detach its Format and
    ''' Parse handlers.
    ''' </summary>
    Private _BindData As Binding
#End Region

#Region " Constructeur/Destructeur "

    ''' <summary>
    ''' InitializeComponent must run first because it creates the inner boxes that
    ''' InitializeProperties then colors, shows and aligns.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'L'appel à InitializeComponent() est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Initialiser les propriétés du contrôle
        InitializeProperties()

    End Sub
#End Region

#Region " Propriétés/Méthodes privées "

    ''' -----------------------------------------------------------------------------
    ''' <summary>Initialiser les propriétés du contrôle.</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub InitializeProperties()

        'Seting control style
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)

        'Label stringFormat
        _LabelFormat = New StringFormat
        ' f_DrawLabel overwrites the shared StringFormat's Alignment at every paint, so
        ' _LabelAlignment is the value that actually governs the main label.
        _LabelAlignment = StringAlignment.Near
        With _LabelFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        'Default mode : editable
        _ReadOnly = False

        ' Editable boxes use the window colors and the read-only text boxes use the
        ' LemonChiffon/Black pair; each pair is applied only to its own kind of box.
        _BoxBackColor = SystemColors.Window
        _BoxForeColor = SystemColors.WindowText
        _BoxRoBackColor = Color.LemonChiffon
        _BoxRoForeColor = Color.Black
        _LineColor = SystemColors.Window
        'Sets boolean visibility
        upd_Unit1.BackColor = _BoxBackColor
        upd_Unit1.ForeColor = _BoxForeColor
        upd_Unit2.BackColor = _BoxBackColor
        upd_Unit2.ForeColor = _BoxForeColor
        ' Starts in editable mode, with the up-down boxes shown and their text-box twins hidden,
        ' matching _ReadOnly = False.
        upd_Unit1.Visible = True
        upd_Unit2.Visible = True

        txt_Unit1.BackColor = _BoxRoBackColor
        txt_Unit1.ForeColor = _BoxRoForeColor
        txt_Unit2.BackColor = _BoxRoBackColor
        txt_Unit2.ForeColor = _BoxRoForeColor
        txt_Unit1.Visible = False
        txt_Unit2.Visible = False
        ' Mono draws no text at all in a right-aligned NumericUpDown, so the values are left-aligned.
        upd_Unit1.TextAlign = HorizontalAlignment.Left
        upd_Unit2.TextAlign = HorizontalAlignment.Left

        ' Hours-and-minutes is the default unit, so both box pairs are laid out.
        _BoxUnit = eDurationBoxUnit.HourMinute

        ' These bounds are used only by the BoxDuration setter; the upper one is 366 days in
        ' minutes, 527040.
        _MinValue = 0   ' 0 minutes
        _MaxValue = 366 * 24 * 60   ' 366 jours * 24 * 60
    End Sub

#End Region

#Region " Propriétés/Méthodes publiques "


    ''' <summary>
    ''' Detaches the Format and Parse handlers that BindData attached, and does nothing if no
    ''' binding was ever made; the Binding itself stays in DataBindings.
    ''' </summary>
    Private Sub f_Liberer_Ressources()
        If Not _BindData Is Nothing Then
            RemoveHandler _BindData.Format, AddressOf OnBindingFormat
            RemoveHandler _BindData.Parse, AddressOf OnBindingParse
        End If
    End Sub

#End Region

#Region " Propriétés publiques "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Label non paramétré mais caché came pour les autres controles d'édition
    ''' car dans la boite on affiche un texte de format complexe hh:mm
    ''' Toujours renvoyer "" si on lit le label.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows ReadOnly Property Text() As String
        Get
            ' Shadows the inherited Text, so reading it always gives an empty string; the value is
            ' read through BoxDuration.
            Return ""
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Durée encapsulée</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <Browsable(False), DefaultValue(0)> _
    Public Property BoxDuration() As Integer
        Get
            Return _BoxDuration
        End Get
        Set(ByVal Value As Integer)
            'Si la valeur est hors limite on tronque
            If Value < _MinValue Then
                ' Clamp example: -5 becomes 0, and 600000 becomes 527040, which displays as 8784
                ' hours and 0 minutes.
                Value = _MinValue
            ElseIf Value > _MaxValue Then
                Value = _MaxValue
            End If

            _BoxDuration = Value

            ' Every assignment, including one coming from data binding, refreshes both the up-down
            ' boxes and the text boxes, so the view never lags behind the stored minutes.
            f_Afficher_Duration()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Unité utilisée e nsaisie de la durée encapsulée</summary>
    <Category("Box"), DefaultValue(GetType(eDurationBoxUnit), "HourMinute"), _
    Description("Unité de durée en saisie.")> _
    Public Property BoxUnit() As eDurationBoxUnit
        Get
            Return _BoxUnit
        End Get
        Set(ByVal Value As eDurationBoxUnit)
            ' The boxes are refilled in the new unit right away.
            _BoxUnit = Value
            ' Only the display changes here: _BoxDuration keeps its minutes and is split again in
            ' the new unit, and the box layout follows at the next paint.
            f_Afficher_Duration()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Style de la bordure de la boite</summary>
    <Category("Box"), DefaultValue(GetType(System.Windows.Forms.BorderStyle), "Fixed3D"), _
    Description("Style de la bordure du controle.")> _
    Public Shadows Property BorderStyle() As BorderStyle
        Get
            ' All four boxes share one border style, so the first up-down's value stands for all
            ' of them.
            Return upd_Unit1.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            upd_Unit1.BorderStyle = Value
            upd_Unit2.BorderStyle = Value
            txt_Unit1.BorderStyle = Value
            txt_Unit2.BorderStyle = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Largeur de la première boite</summary>
    <Category("Box"), DefaultValue(80), _
       Description("Largeur de la partie 'Unité 1' du controle."), _
       Localizable(True)> _
    Public Property Box1Width() As Integer
        Get
            Return _Box1Width
        End Get
        Set(ByVal Value As Integer)
            ' The width is given in unscaled units; f_DrawTextBox multiplies it by _XScaleFactor
            ' at the next paint, so 80 becomes 100 on a 120 DPI form in Dpi mode.
            _Box1Width = Value
            Me.Invalidate()
        End Set
    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>Largeur de la seconde boite</summary>
    <Category("Box"), DefaultValue(40), _
       Description("Largeur de la partie 'Unité 2' du controle."), _
       Localizable(True)> _
    Public Property Box2Width() As Integer
        Get
            Return _Box2Width
        End Get
        Set(ByVal Value As Integer)
            _Box2Width = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Libellé</summary>
    <Category("Libellé"), DefaultValue(""), _
    Description("Texte du libellé devant la boite de saisie de la valeur."), _
    Localizable(True)> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Les différntes unités derrière les boites</summary>
    <Category("Libellé"), DefaultValue(""), _
     Description("Texte du libellé derrière la boite de saisie 1."), _
     Localizable(True)> _
     Public Property Unit1LabelText() As String
        Get
            Return _Unit1LabelText
        End Get
        Set(ByVal Value As String)
            _Unit1LabelText = Value
            Me.Invalidate()
        End Set
    End Property
    <Category("Libellé"), DefaultValue(""), _
     Description("Texte du libellé derrière la boite de saisie 2."), _
     Localizable(True)> _
     Public Property Unit2LabelText() As String
        Get
            Return _Unit2LabelText
        End Get
        Set(ByVal Value As String)
            _Unit2LabelText = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Soulignement du libellé</summary>
    <Category("Libellé"), DefaultValue(True), _
     Description("Indique si le libellé doit être souligné.")> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Largeur du libéllé de la première unité</summary>
    <Category("Libellé"), DefaultValue(50), _
     Description("Largeur de la partie 'libellé Unité 1' du controle."), _
    Localizable(True)> _
    Public Property Unit1LabelWidth() As Integer
        Get
            Return _Unit1LabelWidth
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the box widths, label widths are used as plain pixels with no scaling.
            _Unit1LabelWidth = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Largeur du libéllé de la seconde unité</summary>
    <Category("Libellé"), DefaultValue(50), _
      Description("Largeur de la partie 'libellé Unité 2' du controle."), _
      Localizable(True)> _
    Public Property Unit2LabelWidth() As Integer
        Get
            Return _Unit2LabelWidth
        End Get
        Set(ByVal Value As Integer)
            _Unit2LabelWidth = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Alignement du libellé</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <Category("Libellé"), DefaultValue(GetType(StringAlignment), "Near"), _
     Description("Alignement horizontal du libellé.")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            ' Applies only to the main label on the left; the unit labels are always drawn
            ' near-aligned.
            _LabelAlignment = Value
            Me.Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Couleur d'arrière plan de la boite</summary>
    <Category("Couleurs"), DefaultValue(GetType(Color), "Window"), _
     Description("Indique la couleur d'arrière-plan de la boite de saisie.")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxBackColor = Value
            ' Only the editable up-down boxes take this color; the read-only text boxes use
            ' BoxRoBackColor instead.
            upd_Unit1.BackColor = Value
            upd_Unit2.BackColor = Value
        End Set
    End Property
    ''' -----------------------------------------------------------------------------
    ''' <summary>Couleur du texte dans la boite</summary>
    <Category("Couleurs"), DefaultValue(GetType(Color), "WindowText"), _
     Description("Indique la couleur du texte de la valeur dans la boite de saisie.")> _
    Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxForeColor = Value
            upd_Unit1.ForeColor = Value
            upd_Unit2.ForeColor = Value
        End Set
    End Property



    ''' -----------------------------------------------------------------------------
    ''' <summary>Couleur d'arrière plan de la boite</summary>
    <Category("Couleurs"), DefaultValue(GetType(Color), "LemonChiffon"), _
    Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            ' Read-only colors go only to the text-box twins, which are the boxes shown while
            ' ReadOnly is True.
            _BoxRoBackColor = Value
            txt_Unit1.BackColor = Value
            txt_Unit2.BackColor = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Couleur du texte dans la boite</summary>
    <Category("Couleurs"), DefaultValue(GetType(Color), "Black"), _
     Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule.")> _
    Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoForeColor = Value
            txt_Unit1.ForeColor = Value
            txt_Unit2.ForeColor = Value
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Couleur de la ligne sous le libellé</summary>
    <Category("Couleurs"), DefaultValue(GetType(Color), "Window"), _
     Description("Indique la couleur de la ligne sous le libellé.")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            ' f_DrawLabel draws this line under the main label, and only when LabelUnderLine is
            ' True.
            _LineColor = Value
            Invalidate()
        End Set
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>Valeur en lecture seule ou non.</summary>
    <Category("Box"), DefaultValue(False), _
     Description("indique si la valeur est en lecture seule.")> _
    Public Overloads Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Read-only mode swaps which twin of each pair is visible rather than locking the
            ' up-downs; f_DrawTextBox reapplies the same visibility on every paint and hides both
            ' second boxes when the unit is days.
            _ReadOnly = Value
            txt_Unit1.Visible = Value
            txt_Unit2.Visible = Value
            upd_Unit1.Visible = Not Value
            upd_Unit2.Visible = Not Value
            ' Clearing Selectable keeps the control itself out of focus selection while read-only;
            ' the text boxes also pass focus on through TextBox_x_GotFocus.
            Me.SetStyle(ControlStyles.Selectable, Not Value)
        End Set
    End Property

#End Region

#Region " Methodes privées "
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Dessine les différentes partie du controle
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub f_DrawTextBox()
        ' The layout is anchored on the right edge: boxes and unit labels are packed against
        ' Me.Width, and whatever room is left on the left belongs to the main label.
        Dim box1Size As Integer = CInt(_Box1Width * _XScaleFactor)
        Dim box2Size As Integer = CInt(_Box2Width * _XScaleFactor)
        ' Only the hours-and-minutes unit uses the second box; every other unit shows a single
        ' box, and _Unit2Visible carries that choice to f_DrawLabel.
        If _BoxUnit = eDurationBoxUnit.HourMinute Then
            'jour heure minute
            _Unit2Visible = True
        Else
            'jour, semaines, mois
            _Unit2Visible = False
        End If

        'Calcul des positions de base
        Dim dictLeft As Integer = Me.Width - box1Size - _Unit1LabelWidth
        ' Worked example at scale 1 with default widths: Width 300 gives 300-80-50 = 170, then
        ' subtracting 40+50 gives 30 as the first box's left edge.
        If _Unit2Visible Then
            dictLeft = dictLeft - (box2Size + _Unit2LabelWidth)
        End If

        ' Each text box sits exactly on top of its up-down twin and only their visibility differs,
        ' so switching ReadOnly needs no new layout.
        With txt_Unit1
            .Visible = _ReadOnly
            .Top = 0
            .Width = box1Size
            .Left = dictLeft
            .Font = Me.Font
        End With

        With upd_Unit1
            .Visible = Not _ReadOnly
            .Top = 0
            .Width = box1Size
            .Left = dictLeft
            .Font = Me.Font
        End With

        If _Unit2Visible Then
            With txt_Unit2
                .Visible = _ReadOnly
                .Top = 0
                ' The second box starts after the first box plus the first unit label's width, so
                ' 30+80+50 = 160 in the example, which leaves 200 to 250 for the second unit
                ' label.
                .Left = txt_Unit1.Left + txt_Unit1.Width + Me.Unit1LabelWidth
                .Width = box2Size
                .Font = Me.Font
            End With

            With upd_Unit2
                .Visible = Not _ReadOnly
                .Top = 0
                .Left = upd_Unit1.Left + upd_Unit1.Width + Me.Unit1LabelWidth
                .Width = box2Size
                .Font = Me.Font
            End With
        Else
            'jour
            upd_Unit2.Visible = False
            ' In single-unit mode both second boxes are hidden whatever ReadOnly says.
            txt_Unit2.Visible = False
        End If
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>Dessine le libellé et la ligne en dessous</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub f_DrawLabel(ByVal g As Graphics)
        Dim System_brush As SolidBrush
        Dim rec As Rectangle = New Rectangle

        'Fond uni
        If Me.Enabled Then
            ' Text is drawn in ForeColor while enabled and in GrayText while disabled; the brush
            ' is disposed at the end of the method.
            System_brush = New SolidBrush(Me.ForeColor)
        Else
            System_brush = New SolidBrush(SystemColors.GrayText)
        End If

        'Dessin du libellé principal
        rec.X = 0
        rec.Y = 0
        ' The main label fills everything left of the first box, so its width comes from the
        ' layout f_DrawTextBox has just computed (30 pixels in the example); ellipsis trimming
        ' shortens text that does not fit.
        rec.Width = txt_Unit1.Left
        rec.Height = Me.Height

        ' Alignment must be set again here because the same StringFormat is reset to Near for the
        ' unit labels below.
        _LabelFormat.Alignment = _LabelAlignment
        _LabelFormat.LineAlignment = StringAlignment.Center
        g.DrawString(_LabelText, Me.Font, System_brush, rec, _LabelFormat)

        'Dessin de la ligne
        If _LabelUnderline Then
            ' The underline runs along the bottom pixel row, from x 0 to the first box's left
            ' edge.
            Dim start As Point = New Point(0, Me.Height - 1)
            Dim finish As Point = New Point(rec.Width, Me.Height - 1)
            Dim lCrayon As Pen = New Pen(_LineColor)
            g.DrawLine(lCrayon, start, finish)
            lCrayon.Dispose()
        End If

        ' Unit-label rectangles start 2 pixels after their box and are 4 pixels narrower than the
        ' configured width, which leaves a small gap on each side.
        rec.X = txt_Unit1.Left + txt_Unit1.Width + 2
        rec.Y = 0
        rec.Width = _Unit1LabelWidth - 4
        rec.Height = Me.Height

        _LabelFormat.Alignment = StringAlignment.Near
        _LabelFormat.LineAlignment = StringAlignment.Center
        g.DrawString(_Unit1LabelText, Me.Font, System_brush, rec, _LabelFormat)

        ' Reads the flag set by f_DrawTextBox, so this method must run after the layout pass, as
        ' OnPaint calls them.
        If _Unit2Visible Then
            rec.X = txt_Unit2.Left + txt_Unit2.Width + 2
            rec.Y = 0
            rec.Width = _Unit2LabelWidth - 4
            rec.Height = Me.Height

            _LabelFormat.Alignment = StringAlignment.Near
            _LabelFormat.LineAlignment = StringAlignment.Center
            g.DrawString(_Unit2LabelText, Me.Font, System_brush, rec, _LabelFormat)
        End If
        System_brush.Dispose()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Affiche la valeur encapsulée</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub f_Afficher_Duration()
        Dim toBox1 As Integer
        Dim toBox2 As Integer
        ' ------------------------------------------------------------
        ' Affiche la durée en minutes dans les 2 boites
        ' ------------------------------------------------------------
        _Validation_en_cours = True
        ' Splits _BoxDuration by unit: in hours-minutes, 125 gives 2 and 5; in days, 3000 gives
        ' 3000\1440 = 2 and 0, and the 120 leftover minutes are not shown; any other unit shows 0
        ' and 0.
        Select Case _BoxUnit
            Case eDurationBoxUnit.HourMinute
                ' en heures et minutes
                toBox1 = _BoxDuration \ 60
                toBox2 = _BoxDuration Mod 60
                ' Maximum is set before Value is assigned below, because a NumericUpDown rejects a
                ' value above its Maximum with an exception.
                upd_Unit1.Maximum = 8784 ' 366 * 24
                upd_Unit2.Maximum = 59

            Case eDurationBoxUnit.Day
                ' En Jours
                toBox1 = _BoxDuration \ 1440
                toBox2 = 0
                upd_Unit1.Maximum = 366
            Case Else
                toBox1 = 0
                toBox2 = 0
        End Select
        ' Both twins get the same numbers, so switching ReadOnly always shows the same duration.
        upd_Unit1.Value = toBox1
        upd_Unit2.Value = toBox2
        txt_Unit1.Text = CStr(toBox1)
        txt_Unit2.Text = CStr(toBox2)

        Me.Invalidate()
        _Validation_en_cours = False
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Transforme ce qu'il y a dans les boites en durée</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function f_Valider_Saisie() As Boolean
        Dim fromBoxes As Integer
        Dim Box1value As Integer
        Dim Box2value As Integer
        Dim loc_Unit1Bug As Boolean = False

        _Validation_en_cours = True

        ' ------------------------------------------------------------
        ' Transforme ce qu'il y a dans les 2 boites en durée
        ' ------------------------------------------------------------
        Box1value = Convert.ToInt32(upd_Unit1.Value)
        ' The up-down values are decimals converted to Int32; Convert rounds a fractional value to
        ' the nearest integer.
        Box2value = Convert.ToInt32(upd_Unit2.Value)

        ' Rebuilds minutes from the boxes: in hours-minutes, 3 and 20 give 3*60+20 = 200; in days,
        ' 2 gives 2*1440 = 2880; other units give 0.
        Select Case _BoxUnit
            Case eDurationBoxUnit.HourMinute
                ' en heures et minutes
                If Box1value > 8784 Then
                    ' These caps match the Maximum values set by f_Afficher_Duration; going over
                    ' any cap sets the flag, so the boxes are rewritten below with the capped
                    ' numbers.
                    Box1value = 8784
                    loc_Unit1Bug = True
                End If
                If Box2value > 59 Then
                    Box2value = 59
                    loc_Unit1Bug = True
                End If

                fromBoxes = (Box1value * 60) + Box2value

            Case eDurationBoxUnit.Day
                ' En Jours
                If Box1value > 366 Then
                    Box1value = 366
                    loc_Unit1Bug = True
                End If
                ' In day unit only whole days come back, so a stored 3000 that is shown as 2 is
                ' validated back as 2880.
                fromBoxes = Box1value * 1440

            Case Else
                fromBoxes = 0
        End Select

        ' Written straight to the field rather than through BoxDuration, so the setter's
        ' _MinValue/_MaxValue clamp and display refresh are not run here.
        If fromBoxes <> _BoxDuration Then
            _BoxDuration = fromBoxes
        End If

        ' After a value was capped, f_Afficher_Duration refills both twins from the new
        ' _BoxDuration.
        If loc_Unit1Bug Then
            f_Afficher_Duration()
        End If

        'On remet en forme la saisie !
        txt_Unit1.Text = CStr(Box1value)
        ' The text-box twins are rewritten with the values actually used, which keeps the
        ' read-only display in step.
        txt_Unit2.Text = CStr(Box2value)

        _Validation_en_cours = False
        ' Returns True on every path, so callers always take their success branch.
        Return True
    End Function

#End Region

#Region " binding management"
    ''' -----------------------------------------------------------------------------
    ''' <summary>Attache la durée à une propriété donnée
    ''' de l'objet passé en datasource</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        'Bind duration property to a specific object suppplied as datasource in the db backend
        _BindData = New Binding("BoxDuration", DataSource, DataMember)
        ' The binding targets the BoxDuration property, so incoming values pass through its clamp
        ' and display refresh.
        Me.DataBindings.Add(_BindData)

        'BAL on format and parse
        AddHandler _BindData.Format, AddressOf Me.OnBindingFormat
        ' Format turns DBNull into 0 on the way in, and Parse leaves the value exactly as
        ' BoxDuration holds it.
        AddHandler _BindData.Parse, AddressOf Me.OnBindingParse
    End Sub

#End Region

#Region " Evènements "

    Public Event LeftButtonClick As EventHandler
    ''' <summary>
    ''' These shadowed events replace the UserControl ones; the handlers below raise them with the
    ''' control itself as sender, forwarding the inner boxes' key and validation events.
    ''' </summary>
    Public Shadows Event KeyPress As KeyPressEventHandler
    Public Shadows Event KeyDown As KeyEventHandler
    Public Shadows Event KeyUp As KeyEventHandler
    Public Shadows Event Validating As CancelEventHandler
    Public Shadows Event Validated As EventHandler

#End Region

#Region " Reproduction des evènements "
#End Region

#Region " Surcharge de méthodes "

    ''' <summary>
    ''' Le controle control va par défaut se redimentionner d'une façon Yscale=Xscale
    ''' et Yscale = font.Height/Me.Height
    ''' Cela créer beaucoup de problème.
    ''' 04 Juin 2009: Suppression de ce type de redimentionnement désastreux
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        'Inits patch
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            ' With no parent form, or with empty current auto-scale dimensions, there is nothing
            ' to compare against, so no scaling is applied.
            _XScaleFactor = 1.0F
            _YScaleFactor = 1.0F
        ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Font Then
            ' Font mode compares the current font cell with a 6 by 13 base; a width of 7 gives 7/6
            ' ≈ 1.17, so an 80-pixel box becomes CInt(93.3) = 93.
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0F
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0F
        ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
            ' Dpi mode compares with 96 DPI, so at 120 DPI the factor is 1.25.
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0F
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0F
        Else
            'AutoScaleMode.none
            _XScaleFactor = 1.0F
            _YScaleFactor = 1.0F
        End If

        'Force la hauteur par défaut du controle
        Me.Height = Me.upd_Unit1.Height

        'Dessin du textbox initial
        f_DrawTextBox()
        ' The height has just been forced to the first up-down's height, and f_DrawTextBox has
        ' placed the boxes and set _Unit2Visible; label drawing relies on both.
        Me.f_DrawLabel(pe.Graphics)
        ' The base call comes after the custom drawing and still raises Paint for outside
        ' handlers.
        MyBase.OnPaint(pe)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The layout depends on Width, so a resize forces a repaint, and the repaint recomputes
        ' the box positions.
        Me.Invalidate()
    End Sub
#End Region

#Region " Handlers boites "
    ''' -----------------------------------------------------------------------------
    ''' <summary>Traitement des touches ESC, ENTER, CTRL+A</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub upd_x_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles upd_Unit1.KeyDown, upd_Unit2.KeyDown
        Dim lKeyCode As Integer

        'Raise keydown event
        RaiseEvent KeyDown(Me, e)

        'Event handled
        If e.Handled Then Exit Sub

        'Prendre uniquement le keyCode de l'événement
        lKeyCode = e.KeyValue

        ' The outer KeyDown is raised first; if a subscriber sets Handled, none of the keys below
        ' are processed.
        Select Case lKeyCode
            ' Touche ESC : reaffiche l'enteteDuree d'origine
            Case Keys.Escape
                ' Escape drops whatever was typed and refills the boxes from the stored
                ' _BoxDuration.
                f_Afficher_Duration()
                e.Handled = True

                ' Touche Entrée :Transforme l'unité 2 en durée (en minutes)
            Case Keys.Enter
                ' Enter commits the boxes into _BoxDuration, then moves focus forward among tab
                ' stops on the parent form, searching nested containers and wrapping at the end.
                If f_Valider_Saisie() Then
                    Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Else
                    Me.upd_Unit1.Focus()
                End If
                e.Handled = True

                ' (C)ontrole A : selectionne le texte dans le controle
            Case Keys.A
                If e.Control Then
                    ' Late-bound call on sender, which is whichever up-down raised the event; it
                    ' selects as many characters as its current value's text has, e.g. 3 for 125.
                    sender.Select(0, sender.value.ToString.Length)
                    e.Handled = True
                End If

        End Select
    End Sub

    Private Sub upd_x_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles upd_Unit1.Validating, upd_Unit2.Validating
        ' The boxes are committed before outside Validating handlers run, so those handlers see
        ' the new duration; the same e is passed on so they can still cancel.
        If f_Valider_Saisie() Then
            RaiseEvent Validating(Me, e)
        Else
            'Veto
            e.Cancel = True
        End If
    End Sub

    Private Sub upd_x_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles upd_Unit1.Validated, upd_Unit2.Validated
        RaiseEvent Validated(Me, e)
    End Sub

    Private Sub upd_x_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles upd_Unit1.KeyPress, upd_Unit2.KeyPress
        RaiseEvent KeyPress(Me, e)
    End Sub

    Private Sub upd_x_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles upd_Unit1.KeyUp, upd_Unit2.KeyUp
        RaiseEvent KeyUp(Me, e)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Affiche 0 lorsque la valeur de la source est DBNull</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Shows 0 for a database null so the Integer BoxDuration setter receives a number; any
        ' other value passes through unchanged and is clamped by the setter.
        If IsDBNull(cevent.Value) Then
            'Display value is 0
            cevent.Value = 0
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>Renvoi de la durée vers la source de données</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub OnBindingParse(ByVal sender As Object, _
                                ByVal cevent As ConvertEventArgs)
        'L'assignation est faite automatiquement par le binding
        'Rien à faire...
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>recupere le focus vers les controles suivants haut gauche vers 
    ''' la droite et bas. Ca " part par defaut vers le bas à gauche ce qui est 
    ''' pas forcement le but recherché dans une saisie verticale</summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub upd_x_GotFocus(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles upd_Unit1.GotFocus, upd_Unit2.GotFocus
        ' Tests the up-down's own ReadOnly, not the control's ReadOnly property, which only swaps
        ' box visibility.
        If Me.upd_Unit1.ReadOnly Then
            'si pas de verrou de modif --> on le saute au suivant
            ' car si verrou modif alors il est en tabstop = false
            Try
                ' Moves focus to the next tab stop after the control; any exception, such as when
                ' there is no parent form, is swallowed.
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Me.ParentForm.ActiveControl.Focus()
            Catch
                'rien le parent form catchera
            End Try
        Else
            ' Otherwise the whole value is selected on entry, so typing replaces it.
            sender.select(0, sender.value.ToString.length)
        End If

    End Sub
    Private Sub TextBox_x_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Unit1.GotFocus, txt_Unit2.GotFocus
        Try
            ' The read-only text boxes never keep focus: it is passed to the next control on the
            ' parent form, and any failure is ignored.
            Me.ParentForm.SelectNextControl(Me, True, True, True, True)
            Me.ParentForm.ActiveControl.Focus()
        Catch
        End Try
    End Sub
#End Region

End Class
