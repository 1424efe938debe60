Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' A caption with a date field and a time field around one Date value, where the null sentinel
''' means empty. Values are validated when focus leaves the whole control.
''' </summary>
Public Class VSDateTimeBox
    Inherits UserControl

#Region "Variables membres"

    Private _ColorMan As VSColorManager
    Private _DateTimeInfo As System.Globalization.DateTimeFormatInfo
    Private _BoxDate As Date
    Private _BoxDataType As eDateTimeBoxDataType

    'Propriétés du format d'affichage de la Valeur actuelle
    Private _BoxDateFormat As String
    Private _BoxTimeFormat As String
    Private _BoxDateTimeFormat As String
    Private _BoxTimeRegex As System.Text.RegularExpressions.Regex
    ''' <summary>
    ''' -1 right-aligns the fields. A value of 0 or more is the left position before scaling.
    ''' </summary>
    Private _BoxLeft As Integer = -1                        'Position gauche du champ Date de la zone 'boite' du controle
    Private _DateBoxWidth As Integer = 80                   'largeur du champ date
    Private _TimeBoxWidth As Integer = 36                   'largeur du champ Heure
    Private _LabelText As String = ""                       'Libellé présenté à gauche de la boite.
    Private _LabelAlignment As System.Drawing.StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True               'Indique si le libellé est sous lié ou non.
    Private _LabelFont As Font

    'Couleurs
    Private _BoxBackColor As Color
    Private _BoxForeColor As Color
    Private _BoxRoBackColor As Color
    Private _BoxRoForeColor As Color
    Private _LeftTextForeColor As Color 'Couleur du texte inscrit à gauche de la boite
    Private _LineColor As Color

    Private _oCalendar As VSPickerCalendar
    Private _CalButtonsVisible As Boolean = False           'Indique si les boutons sont visibles sur le calendrier.
    Private _CalendarOpened As Boolean = False              'Indique si le calendrier est affiché.
    Private _CalBackColor As Color
    Private _CalForeColor As Color
    Private _CalTitleBackColor As Color
    Private _CalTitleForeColor As Color
    Private _CalTrailingForeColor As Color
    Private _CalShowWeekNumbers As Boolean

    'Icones de boutons date et heure
    Private _ImageLoaded As Boolean = False
    Private _DateBtnImage As Image
    Private _DateBtnBounds As Rectangle
    Private _DateBtnClic As Boolean = False
    Private _TimeBtnImage As Image
    Private _TimeBtnBounds As Rectangle
    Private _TimeBtnClic As Boolean = False

    Private _TimeBtnVisible As Boolean = True
    Private _DayNameVisible As Boolean = False
    Private _DayNameText As String = ""
    Private _MinDate As Date
    Private _MaxDate As Date

    ''' <summary>
    ''' An empty list means one default VSTimeSlot is offered. Changes take effect the next time the
    ''' menu opens.
    ''' </summary>
    Private _Plages As New List(Of VSTimeSlot)      'Dictionnaire contenant les propertés de chaque menu de sélection des heures
    Private _Creneau As Int16 = 30                  'Longueur en minutes d'un créneau de temps
    Private _First_cms_Item, _Last_cms_Item As ToolStripMenuItem 'Premier et Dernier éléments du menu contextuel des plages horaires.
    Private _Current_cms_Item As ToolStripItem      'Elément équivalent à l'heure en cours sélectionnée dans le menu des plages horaires.
    Private _Nb_Items_After_Current As Integer = 0  'Nombre d'items situés après l'élément courant.

    Private _XScaleFactor As Single = 1.0!
    Private _YScaleFactor As Single = 1.0!

    Private _blnSelectFieldOnFocus As Boolean
    Private _BindData As Binding
#End Region

#Region "Déclarations de Constantes"
    ' Ajout d'une date nulle
    Private Const INTERNAL_NULLDATE As Date = #1/1/1900#

#End Region

#Region "Déclaration des variables de messages"
    Private Shared _Msg_IncorrectValue As String = ""
    Private Shared _Msg_IncorrectTime As String = ""

    Private Shared _Msg_MinMax As String = ""
#End Region

#Region "Constructeur - Destructeur"

    Public Sub New()
        ' Cet appel est requis par le Concepteur de composants.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        InitializeProperties()

    End Sub

#End Region

#Region "Méthodes assister la conception"
#Region "Propriétés dépendantes"

    'Retour de la valeur affiché dans la boite
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Text() As String
        Get
            ' The date field's text only, without the time field.
            Return Me.TextBox1.Text
        End Get
    End Property

    <Browsable(False), _
           DefaultValue(GetType(Date), "#01/01/1900#")> _
       Public Property BoxDate() As Date
        Get
            Return _BoxDate
        End Get
        Set(ByVal value As Date)
            ' The null sentinel is stored as is. Any other value is clamped into MinDate..MaxDate
            ' without a message. This setter raises no DateChanged.
            If value <> INTERNAL_NULLDATE Then
                If value < _MinDate Then
                    value = _MinDate
                ElseIf value > _MaxDate Then
                    value = _MaxDate
                End If
            End If
            ' On assigne la valeur à la variable membre.
            _BoxDate = value
            ' on afficher la valeur changée dans la boite
            f_Afficher_Date()

        End Set
    End Property

    <Category("Box"), _
    Description("Type de données de la valeur contenue dans ce controle."), _
    DefaultValue(GetType(eDateTimeBoxDataType), "Date")> _
    Public Property BoxDataType() As eDateTimeBoxDataType

        Get
            Return _BoxDataType
        End Get

        Set(ByVal value As eDateTimeBoxDataType)
            _BoxDataType = value
            ' The formats are reset and the value is redisplayed. Icons are reloaded at the next
            ' paint because the set of buttons depends on the mode.
            f_Init_BoxFormat()
            ' on afficher la valeur en conséquence.
            f_Afficher_Date()
            'L'image est redimenssionnée lors du prochain appel d'affichage
            _ImageLoaded = False
            Invalidate()

        End Set

    End Property

    <Category("Box"), _
     Description("Valeur minimale autorisée en saisie."), _
     DefaultValue(GetType(Date), "#01/01/1900#")> _
    Public ReadOnly Property MinDate() As Date
        Get
            Return _MinDate
        End Get
    End Property

    <Category("Box"), _
     Description("Valeur maximale autorisée en saisie."), _
     DefaultValue(GetType(Date), "#12/31/2999#")> _
    Public ReadOnly Property MaxDate() As Date
        Get
            Return _MaxDate
        End Get
    End Property

#Region "Propriétés gérées par Winforms"
    'En pratique, ces proriétés sont donc gérées directement par le framework .net
    'Le contrôle s'affichera donc par défaut encadré d'une bordure simple.
    '(confirmé visuellement via visual studio.net 2005

    ''' Gère l'affichage de la bordure du controle.
    ''' On délègue directement au contrôle affichant la date.
    <Category("Box"), _
    Description("Style de la bordure du controle."), _
    DefaultValue(GetType(BorderStyle), "FixedSingle")> _
    Public Property BorderStyle() As BorderStyle
        Get
            Return Me.TextBox1.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            Me.TextBox1.BorderStyle = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), _
    Description("Alignement horizontal de la partie date."), _
    DefaultValue(GetType(HorizontalAlignment), "Left")> _
    Public Property TextAlign() As HorizontalAlignment
        Get
            Return Me.TextBox1.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            Me.TextBox1.TextAlign = Value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Propriétés de Libellé"

    <Category("Libellé"), _
     Description("Texte du libellé devant la boite de saisie de la valeur."), _
     DefaultValue(""), _
     Localizable(True)> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal value As String)
            _LabelText = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), _
     Description("Fonte du libellé."), _
    DefaultValue("")> _
   Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal value As Font)
            _LabelFont = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé"), _
     Description("Indique si le libellé doit être souligné."), _
    DefaultValue(True)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal value As Boolean)
            _LabelUnderline = value
            Me.Invalidate()
        End Set
    End Property

#End Region
#Region "Propriétés de la partie Boite"
    <Category("Box"), _
     Description("Position gauche de la partie 'boite' du controle."), _
     DefaultValue(-1)> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal value As Integer)
            _BoxLeft = value
            Me.Invalidate()

        End Set
    End Property

    <Category("Box"), _
     Description("Largeur de la partie 'date' du controle."), _
    DefaultValue(80), _
    Localizable(True)> _
    Public Property BoxWidth() As Integer
        Get
            Return _DateBoxWidth
        End Get
        Set(ByVal value As Integer)
            _DateBoxWidth = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), _
    Description("Largeur de la partie 'heure' du controle."), _
    DefaultValue(36), _
    Localizable(True)> _
    Public Property TimeBoxWidth() As Integer
        Get
            Return _TimeBoxWidth
        End Get
        Set(ByVal value As Integer)
            _TimeBoxWidth = value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Propriétés d'Alignement"

    <Category("Libellé"), _
     Description("Alignement horizontal du libellé."), _
    DefaultValue(GetType(StringAlignment), "Near")> _
     Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal value As StringAlignment)
            _LabelAlignment = value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Propriétés de couleurs"

    <Category("Couleurs"), _
    Description("Indique la couleur d'arrière-plan de la boite de saisie."), _
    DefaultValue(GetType(Color), "Window")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal value As Color)
            _BoxBackColor = value
            ' The colour is always stored but applied only while editable, and the ReadOnly setter
            ' applies it when editing is switched back on.
            If Not Me.TextBox1.ReadOnly Then
                Me.TextBox1.BackColor = value
                Me.TextBox2.BackColor = value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur du texte de la valeur dans la boite de saisie."), _
    DefaultValue(GetType(Color), "WindowText")> _
    Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal value As Color)
            _BoxForeColor = value
            If Not Me.TextBox1.ReadOnly Then
                Me.TextBox1.ForeColor = value
                Me.TextBox2.ForeColor = value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule."), _
    DefaultValue(GetType(Color), "LemonChiffon")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal value As Color)
            _BoxRoBackColor = value
            ' Stored always and applied only while read-only, and the ReadOnly setter applies it
            ' when switched on.
            If Me.TextBox1.ReadOnly Then
                Me.TextBox1.BackColor = value
                Me.TextBox2.BackColor = value
            End If
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule."), _
    DefaultValue(GetType(Color), "Black")> _
    Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal value As Color)
            _BoxRoForeColor = value
            If Me.TextBox1.ReadOnly Then
                Me.TextBox1.ForeColor = value
                Me.TextBox2.ForeColor = value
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
        Set(ByVal value As Color)
            _LineColor = value
            Invalidate()
        End Set
    End Property

    <Category("Couleurs"), _
    Description("indique la couleur d'arrière-plan du calendrier."), _
    DefaultValue(GetType(Color), "LemonChiffon")> _
    Public Property CalBackColor() As Color
        Get
            Return _CalBackColor
        End Get
        Set(ByVal value As color)
            _CalBackColor = value
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur du texte dans le calendrier."), _
    DefaultValue(GetType(Color), "Black")> _
    Public Property CalForeColor() As Color
        Get
            Return _CalForeColor
        End Get
        Set(ByVal value As color)
            _CalForeColor = value
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur d'arrière-plan du titre du calendrier."), _
    DefaultValue(GetType(Color), "Gold")> _
    Public Property CalTitleBackColor() As Color
        Get
            Return _CalTitleBackColor
        End Get
        Set(ByVal value As color)
            _CalTitleBackColor = value
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur du texte du titre dans le calendrier."), _
    DefaultValue(GetType(Color), "Black")> _
    Public Property CalTitleForeColor() As Color
        Get
            Return _CalTitleForeColor
        End Get
        Set(ByVal value As color)
            _CalTitleForeColor = value
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur des jours en dehors du mois affiché dans le calendrier."), _
    DefaultValue(GetType(Color), "Palegoldenrod")> _
    Public Property CalTrailingForeColor() As Color
        Get
            Return _CalTrailingForeColor
        End Get
        Set(ByVal value As color)
            _CalTrailingForeColor = value
        End Set
    End Property

    <Category("Couleurs"), _
    Description("Indique la couleur du texte affiché à gauche de la zone de saisie."), _
    DefaultValue(GetType(Color), "RoyalBlue")> _
   Public Property LeftTextForeColor() As Color
        Get
            Return _LeftTextForeColor
        End Get
        Set(ByVal value As color)
            _LeftTextForeColor = value
        End Set
    End Property


#End Region

    <Category("Box"), _
    Description("indique si la valeur est en lecture seule."), _
    DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return Me.TextBox1.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.TextBox1.ReadOnly = Value
            Me.TextBox2.ReadOnly = Value
            ' While read-only the control is also removed from the selectable set, alongside the
            ' colour swap.
            Me.SetStyle(ControlStyles.Selectable, Not Value)
            If Value Then
                Me.TextBox1.BackColor = _BoxRoBackColor
                Me.TextBox1.ForeColor = _BoxRoForeColor
                Me.TextBox2.BackColor = _BoxRoBackColor
                Me.TextBox2.ForeColor = _BoxRoForeColor
            Else
                Me.TextBox1.BackColor = _BoxBackColor
                Me.TextBox1.ForeColor = _BoxForeColor
                Me.TextBox2.BackColor = _BoxBackColor
                Me.TextBox2.ForeColor = _BoxForeColor
            End If
            Me.Invalidate()
            Me.Refresh()
        End Set
    End Property

    <Category("Box"), _
    Description("Indique si le nom du jour est affiché."), _
    DefaultValue(False)> _
    Public Property DayNameVisible() As Boolean
        Get
            Return Me._DayNameVisible
        End Get
        Set(ByVal value As Boolean)
            Me._DayNameVisible = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Box"), _
    Description("Indique si le bouton de picker des heures est visible."), _
    DefaultValue(True)> _
    Public Property TimeBtnVisible() As Boolean
        Get
            Return Me._TimeBtnVisible
        End Get
        Set(ByVal value As Boolean)
            Me._TimeBtnVisible = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Calendrier"), _
     Description("Indique si les boutons de raccourci seront affichés à coté du calendrier."), _
     DefaultValue(False)> _
     Public Property CalButtonsVisible() As Boolean
        Get
            Return Me._CalButtonsVisible
        End Get
        Set(ByVal Value As Boolean)
            Me._CalButtonsVisible = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Calendrier"), _
     Description("Indique si les numéros de semaine seront affichés."), _
     DefaultValue(False)> _
     Public Property CalShowWeekNumbers() As Boolean
        Get
            Return Me._CalShowWeekNumbers
        End Get
        Set(ByVal Value As Boolean)
            Me._CalShowWeekNumbers = Value

        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property CalendarOpened() As Boolean
        Get
            Return _CalendarOpened
        End Get
    End Property
#End Region

#End Region

#Region "Proprietés accessibles dans le concepteur"

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shared Property Msg_IncorrectTime() As String
        Get
            Return _Msg_IncorrectTime
        End Get
        Set(ByVal value As String)
            _Msg_IncorrectTime = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by all instances. Setting it once before use replaces the built-in French text.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Localizable(True)> _
    Public Shared Property Msg_IncorrectValue() As String
        Get
            Return _Msg_IncorrectValue
        End Get
        Set(ByVal value As String)
            _Msg_IncorrectValue = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Localizable(True)> _
    Public Shared Property Msg_MinMax() As String
        Get
            Return _Msg_MinMax
        End Get
        Set(ByVal value As String)
            _Msg_MinMax = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Localizable(True)> _
    Public Property Plages() As List(Of VSTimeSlot)
        Get
            Return _Plages
        End Get
        Set(ByVal value As List(Of VSTimeSlot))
            _Plages = value
        End Set
    End Property

    <Category("Box"), _
     Description("Le creneau horaire dans la liste de sélection d'une heure."), _
     DefaultValue(30)> _
    Public Property Creneau() As Int16
        Get
            Return Me._Creneau
        End Get
        Set(ByVal value As Int16)
            Me._Creneau = value
        End Set
    End Property

    <Category("Box"), _
     Description("Sélection automatique des textes sur la prise de focus"), _
     DefaultValue(False)> _
    Public Property SelectOnFocus() As Boolean
        Get
            Return _blnSelectFieldOnFocus
        End Get
        Set(ByVal value As Boolean)
            _blnSelectFieldOnFocus = value
        End Set
    End Property

    ''' <summary>
    ''' Disposes the colour manager and unhooks the binding handlers. Called from the
    ''' Dispose(Boolean) override.
    ''' </summary>
    Private Sub f_Liberer_Ressources()
        If _ColorMan Is Nothing = False Then
            _ColorMan.Dispose()
        End If
        If _BindData Is Nothing = False Then
            RemoveHandler _BindData.Format, AddressOf OnBindingFormat
            RemoveHandler _BindData.Parse, AddressOf OnBindingParse
        End If
    End Sub

#End Region

#Region "initialisation du contrôle"
    ''' <summary>
    ''' Font scaling compares with a 6x13 base and DPI scaling with 96. For example, a DPI-scaled
    ''' form at 144 gives 1.5, so a BoxWidth of 80 becomes 120 pixels. Without a parent form the
    ''' factors stay 1.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!
        ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Font Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0!
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0!
        ElseIf Me.ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0!
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0!
        Else
            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!
        End If
    End Sub

    ''' <summary>
    ''' Loads only the icons the mode needs and shares one ResourceManager between them. A missing
    ''' icon leaves Nothing, and that button is drawn as a plain rectangle.
    ''' </summary>
    Private Sub f_LoadIcons()
        Dim im As Image
        Dim objRM As Resources.ResourceManager = Nothing

        'Chargment de l'image du bouton du calendrier
        If _BoxDataType <> eDateTimeBoxDataType.Time Then
            'Sélection du jeu d'icones 16X16 marine vista
            objRM = New Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
            'Sélection de l'image à charger
            im = objRM.GetObject("cal_calendrier16")
            _DateBtnImage = im
        Else
            _DateBtnImage = Nothing
        End If

        'Chargement du bouton d'affichage de la plage horaire et du menu contextuel associé
        If _BoxDataType <> eDateTimeBoxDataType.Date Then
            If objRM Is Nothing Then
                'Sélection du jeu d'icones 16X16 marine vista
                objRM = New Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
            End If
            'Sélection de l'image à charger
            im = objRM.GetObject("clock16")
            _TimeBtnImage = im
        Else
            _TimeBtnImage = Nothing
        End If

        'Marque l'image comme chargée.
        _ImageLoaded = True

    End Sub

#End Region

#Region "Méthodes d'affichage"

    Private Sub f_DrawTextBox()

        'Déclaration des variables
        Dim TextBox1Left, TextBox1Width, TextBox2Width As Integer

        TextBox1Left = _BoxLeft * _XScaleFactor
        TextBox1Width = _DateBoxWidth * _XScaleFactor
        TextBox2Width = _TimeBoxWidth * _XScaleFactor

        Select Case _BoxDataType

            Case eDateTimeBoxDataType.Date
                With Me.TextBox1
                    .Visible = True
                    .Top = 0
                    .Width = TextBox1Width
                    If _BoxLeft > -1 Then
                        .Left = TextBox1Left
                    Else
                        ' With BoxLeft at -1 the fields are right-aligned, with a 3-pixel gap
                        ' before each button. For example, Width 300, a date field of 80 and a
                        ' 16-pixel button give x = 300-80-16-3 = 201.
                        .Left = (Me.Width - TextBox1Width - _DateBtnBounds.Width) - 3
                    End If
                    .Font = Me.Font
                End With
                Me.TextBox2.Visible = False

            Case eDateTimeBoxDataType.DateTime
                With Me.TextBox1
                    .Visible = True
                    .Top = 0
                    .Width = TextBox1Width
                    If _BoxLeft > -1 Then
                        .Left = TextBox1Left
                    ElseIf _TimeBtnVisible Then
                        ' From the right there is the time button, a gap, the time field, a gap,
                        ' the date button, a gap and then the date field, so three 3-pixel gaps
                        ' make 9. For example, 300-80-16-36-16-9 = 143.
                        .Left = Me.Width - TextBox1Width - _DateBtnBounds.Width - TextBox2Width - _TimeBtnBounds.Width - 9
                    Else
                        .Left = (Me.Width - TextBox1Width - _DateBtnBounds.Width - TextBox2Width) - 6
                    End If
                    .Font = Me.Font
                End With
                With Me.TextBox2
                    .Visible = True
                    .Top = 0
                    .Width = TextBox2Width
                    If _BoxLeft > -1 Then
                        ' The date field's right edge, plus the date button and its two 3-pixel
                        ' gaps.
                        .Left = TextBox1Left + TextBox1Width + _DateBtnBounds.Width + 6
                    ElseIf _TimeBtnVisible Then
                        .Left = Me.Width - .Width - _TimeBtnBounds.Width - 3
                    Else
                        .Left = Me.Width - .Width
                    End If
                    .Font = Me.Font
                End With

            Case eDateTimeBoxDataType.Time
                Me.TextBox1.Visible = False
                With Me.TextBox2
                    .Visible = True
                    .Top = 0
                    .Width = TextBox2Width
                    If _BoxLeft > -1 Then
                        .Left = TextBox1Left
                    ElseIf _TimeBtnVisible Then
                        .Left = Me.Width - .Width - _TimeBtnBounds.Width - 3
                    Else
                        .Left = Me.Width - .Width
                    End If
                    .Font = Me.Font
                End With

        End Select

    End Sub

    ''' <summary>
    ''' The label spans from the left edge to the visible field. In Time mode the date field is
    ''' hidden, so the time field sets the limit.
    ''' </summary>
    Private Sub f_DrawLabel(ByVal g As Graphics)
        Dim TextBrush As SolidBrush
        Dim LabelRect As Rectangle

        LabelRect = New Rectangle

        If Me.Enabled Then
            TextBrush = New SolidBrush(Me.ForeColor)
        Else
            TextBrush = New SolidBrush(SystemColors.GrayText)
        End If
        LabelRect.X = 0
        LabelRect.Y = 0
        If _BoxDataType = eDateTimeBoxDataType.Time Then
            LabelRect.Width = Me.TextBox2.Left
        Else
            LabelRect.Width = Me.TextBox1.Left
        End If
        LabelRect.Height = Me.Height

        _LabelFormat.Alignment = _LabelAlignment
        _LabelFormat.LineAlignment = StringAlignment.Center
        g.DrawString(_LabelText, _LabelFont, TextBrush, LabelRect, _LabelFormat)
        ' Dessine la ligne.
        If _LabelUnderline Then
            Dim w_StartPoint, w_EndPoint As Point
            Dim LinePen As Pen
            w_StartPoint = New Point(0, Me.Height - 1)
            w_EndPoint = New Point(LabelRect.Width, Me.Height - 1)
            LinePen = New Pen(_LineColor)
            g.DrawLine(LinePen, w_StartPoint, w_EndPoint)
            LinePen.Dispose()
        End If

        ' Liberation des ressources.
        TextBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Right-aligned so it ends at the visible field's left edge, inside the label area. Nothing is
    ''' drawn when the date is null or DayNameVisible is off.
    ''' </summary>
    Private Sub f_DrawDayNameText(ByVal g As Graphics)
        Dim TextBrush As SolidBrush
        Dim DayRect As Rectangle

        DayRect = New Rectangle

        If _DayNameText.Length = 0 Then
            Exit Sub
        End If
        TextBrush = New SolidBrush(_LeftTextForeColor)
        'Définir la largeur en fonction du nom du jour
        DayRect.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString(_DayNameText, Me.Font).Width))

        If _BoxDataType = eDateTimeBoxDataType.Time Then
            DayRect.X = Me.TextBox2.Left - DayRect.Width
        Else
            DayRect.X = Me.TextBox1.Left - DayRect.Width
        End If

        DayRect.Y = 2
        DayRect.Height = Me.Height - 2

        _LabelFormat.Alignment = StringAlignment.Far
        _LabelFormat.LineAlignment = StringAlignment.Near
        g.DrawString(_DayNameText, Me.Font, TextBrush, DayRect, _LabelFormat)
        ' Liberation des ressources.
        TextBrush.Dispose()

    End Sub

    ' Calcule les dimensions des rectangles associés aux boutons.
    Private Sub f_SetButtonsBounds()
        Dim sz As Size
        'Définition des dimensions des boutons
        '------------------------------------------------------------------
        If _DateBtnImage Is Nothing Then
            sz = New Size(Me.Height - 2, Me.Height - 2)
        Else
            sz = _DateBtnImage.Size
        End If
        sz.Width = sz.Width * _XScaleFactor
        sz.Height = sz.Height * _YScaleFactor
        ' Sizes are scaled but Height is not. For example, Height 20 with a 16x16 icon at scale 1
        ' gives Y = (20-16)\2-1 = 1. Without an icon the button is a square Height-2 wide.
        _DateBtnBounds.Y = (Me.Height - sz.Height) \ 2 - 1
        _DateBtnBounds.Width = sz.Width
        _DateBtnBounds.Height = sz.Height

        If _TimeBtnImage Is Nothing Then
            sz = New Size(Me.Height - 2, Me.Height - 2)
        Else
            sz = _TimeBtnImage.Size
        End If
        sz.Width = sz.Width * _XScaleFactor
        sz.Height = sz.Height * _YScaleFactor
        _TimeBtnBounds.Y = (Me.Height - sz.Height) \ 2 - 1
        _TimeBtnBounds.Width = sz.Width
        _TimeBtnBounds.Height = sz.Height

    End Sub

    ' Dessine les boutons et positionne leurs rectangles.
    Private Sub f_DrawButtons(ByVal g As Graphics)
        Dim TextBox1Width, TextBox2Width As Integer
        TextBox1Width = _DateBoxWidth * _XScaleFactor
        TextBox2Width = _TimeBoxWidth * _XScaleFactor

        'Dessin du bouton de date
        '------------------------------------------------------------------
        If _BoxDataType <> eDateTimeBoxDataType.Time Then

            ' Button X is set only here, after the fields are placed, so the mouse handlers
            ' hit-test against the positions from the last paint.
            _DateBtnBounds.X = (Me.TextBox1.Left + TextBox1Width) + 3

            If _DateBtnImage Is Nothing Then
                Dim BtnPen As Pen = New Pen(Color.Black, 1)
                g.DrawRectangle(BtnPen, _DateBtnBounds)
                BtnPen.Dispose()
            Else
                'Dessine le bouton en fond 3D
                If _DateBtnClic Then
                    Me._ColorMan.DrawButtonHighlight(g, _DateBtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If Not Me.TextBox1.ReadOnly Then
                    g.DrawImage(_DateBtnImage, _DateBtnBounds)
                Else
                    Me._ColorMan.DrawImageDisabled(g, _DateBtnImage, _DateBtnBounds, Me.BackColor)
                End If
            End If
        End If

        'Dessin du bouton heure
        '------------------------------------------------------------------
        If _BoxDataType <> eDateTimeBoxDataType.Date AndAlso _TimeBtnVisible Then
            _TimeBtnBounds.X = (Me.TextBox2.Left + TextBox2Width) + 3

            If _TimeBtnImage Is Nothing Then
                Dim BtnPen As Pen = New Pen(Color.Black, 1)
                g.DrawRectangle(BtnPen, _TimeBtnBounds)
                BtnPen.Dispose()
            Else
                'Dessine le bouton en fond 3D
                If _TimeBtnClic Then
                    Me._ColorMan.DrawButtonHighlight(g, _TimeBtnBounds, False, VSColorManager.HighlightMode.Pushed)
                End If

                If Not Me.TextBox2.ReadOnly Then
                    g.DrawImage(_TimeBtnImage, _TimeBtnBounds)
                Else
                    Me._ColorMan.DrawImageDisabled(g, _TimeBtnImage, _TimeBtnBounds, Me.BackColor)
                End If
            End If
        End If

    End Sub

#End Region

#Region "Traitments fonctionnels"

    Private Sub f_Init_BoxFormat()
        '------------------------------------------------------------------
        ' passer en texte de chaque format une fois pour toute.
        _BoxDateFormat = "d"
        ' A 24-hour format, matching the 0-23 hour limit used when parsing.
        _BoxTimeFormat = "HH:mm"
        _BoxDateTimeFormat = "g"
        _BoxTimeRegex = New System.Text.RegularExpressions.Regex("^[\s]{0,}((?<point>([\d]{1,})[\s]*:+[\s]*([\d]{1,})))?((?<heure>([\d]{1,})[\s]*[h|H][\s]{0,}([\d]{0,})))?((?<entier>[^h|H][\d^h^:]*))?$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Sub

    Private Sub f_Add_Separator()
        Dim TextV = Me.TextBox1.Text.Trim
        ' Eight characters with no separator are cut after the 2nd and 4th characters. For
        ' example, "12345678" becomes "12/34/5678" when the separator is "/". Other lengths are
        ' left as typed.
        If TextV.IndexOf(_DateTimeInfo.DateSeparator) = -1 AndAlso TextV.Length = 8 Then
            Me.TextBox1.Text = TextV.Substring(0, 2) & _DateTimeInfo.DateSeparator & TextV.Substring(2, 2) & _DateTimeInfo.DateSeparator & TextV.Substring(4, 4)
        End If
    End Sub

    Private Sub f_Changer_Date(ByVal p_Date As Date)

        ' DateChanged fires only on a real change, but the boxes are redrawn either way, so typed
        ' text such as "9" is replaced by its formatted form "09:00".
        If _BoxDate <> p_Date Then
            _BoxDate = p_Date
            f_Afficher_Date()
            RaiseEvent DateChanged(Me, New System.EventArgs)
        Else
            f_Afficher_Date()
        End If

    End Sub

    Public Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As Point
        Dim result As Point
        'effectuer les tests de calibrage par rapport à la taille de l'écran.
        Dim ToCalendarBtn As Rectangle, ScrInfo As Rectangle
        ' Keeps the pop-up on screen. If it would pass the working area's right or bottom edge it is
        ' pinned against that edge, otherwise it opens at the date button's top-left corner. For
        ' example, a working width of 1280, a pop-up 250 wide and the button at x 1100 give x
        ' 1030.
        ToCalendarBtn = Me.RectangleToScreen(_DateBtnBounds)
        ScrInfo = SystemInformation.WorkingArea

        If ToCalendarBtn.Left + FormSize.Width > ScrInfo.Right Then
            result.X = ScrInfo.Right - FormSize.Width
        Else
            result.X = ToCalendarBtn.Left
        End If
        If ToCalendarBtn.Top + FormSize.Height > ScrInfo.Bottom Then
            result.Y = ScrInfo.Bottom - FormSize.Height
        Else
            result.Y = ToCalendarBtn.Top
        End If

        Return result

    End Function

    ' Formate la date au format ISO
    Private Function f_Format_Date_ISO(ByVal p_Date As Date) As String
        ' A fixed pattern that does not depend on culture.
        Return p_Date.ToString("yyyy-MM-dd HH:mm:ss")
    End Function
    ' Affiche la date dans la zone TextBox1
    Private Sub f_Afficher_Date()

        ' Only the date part is tested, so a time stored on the sentinel day still shows in Time
        ' mode while the date field stays empty.
        If _BoxDate.Date = INTERNAL_NULLDATE Then
            ' La date n'est pas renseignée.
            ' On ne met rien dans la boite
            _DayNameText = ""
            Me.TextBox1.Text = ""
            If _BoxDataType = eDateTimeBoxDataType.Time Then
                Me.TextBox2.Text = _BoxDate.ToString(_BoxTimeFormat)
            Else
                Me.TextBox2.Text = ""
            End If
        Else
            _DayNameText = IIf(_DayNameVisible, _BoxDate.ToString("ddd"), "")
            Me.TextBox1.Text = _BoxDate.ToString(_BoxDateFormat)
            Me.TextBox2.Text = _BoxDate.ToString(_BoxTimeFormat)
        End If
        ' Forcage de l'affichage
        Me.Invalidate()

    End Sub

    ' Ouvre la fenêtre de calendrier contextuel
    Private Sub f_Ouvrir_calendrier()

        Dim bytMinutesApresChangement As Integer = 0

        ' A new calendar is built for each opening and disposed afterwards, so colour and
        ' week-number changes apply at the next opening.
        Me._oCalendar = New VSPickerCalendar
        With Me._oCalendar
            .ParentForm = Me.ParentForm
            .MinDate = _MinDate
            .MaxDate = _MaxDate
            .BackColor = _CalBackColor
            .ForeColor = _CalForeColor
            .TitleBackColor = _CalTitleBackColor
            .TitleForeColor = _CalTitleForeColor
            .TrailingForeColor = _CalTrailingForeColor
            .ButtonsVisible = _CalButtonsVisible
            .ShowWeekNumbers = _CalShowWeekNumbers
            'Définir le positionnement de la fenêtre par rapport au bouton de 
            'déclenchement.
            .Location = Me.RectangleToScreen(_DateBtnBounds).Location
            ' On doit vérifier que l'on a une date valide en cours.
            If Me.TextBox1.Text.Length = 0 Then
                .CurrentDate = Today
            Else
                ' An unparsable date field opens the calendar on today instead of failing.
                Try
                    .CurrentDate = Date.Parse(Me.TextBox1.Text, _DateTimeInfo, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
                Catch ex As Exception
                    .CurrentDate = Today
                End Try
            End If
            ' True only while the modal dialog is shown.
            _CalendarOpened = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' On change la valeur de la date affichée.
                Dim w_Date As Date
                w_Date = _oCalendar.CurrentDate
                ' Si l'heure est absente et que l'on possède une heure, on met l'heure.
                If _BoxDataType <> eDateTimeBoxDataType.Date AndAlso w_Date.TimeOfDay = TimeSpan.Zero Then
                    ' The calendar returns midnight, so the time from the time field is added, for
                    ' example "14:30" adds 870 minutes. An invalid time leaves midnight.
                    If f_Valider_Saisie_Heure(bytMinutesApresChangement) Then
                        w_Date = w_Date.AddMinutes(bytMinutesApresChangement)
                    End If
                End If

                f_Changer_Date(w_Date)
                If _BoxDataType <> eDateTimeBoxDataType.Date Then
                    Me.TextBox2.Focus()
                Else
                    ' ParentForm or its ActiveControl can be Nothing, in which case focus falls
                    ' back to the date field.
                    Try
                        Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                        Me.ParentForm.ActiveControl.Focus()
                    Catch
                        Me.TextBox1.Focus()
                    End Try
                End If
            Else
                Me.TextBox1.Focus()
                Me.TextBox1.SelectionLength = 0
            End If
            _CalendarOpened = False
            .Dispose()
            ' Raised whether the dialog was accepted or cancelled.
            RaiseEvent Validated(Me, System.EventArgs.Empty)
        End With

    End Sub

    'Affiche le menu contextuel des heures à partir de la données du textbox2
    Private Sub f_Ouvrir_Menu_Contextuel_Heures()
        ' In DateTime mode no menu opens while the date is null, since a time cannot be stored
        ' without a date. The caret goes to the end of the time field before the menu takes focus.
        Dim oTextBox As TextBox

        ' Dérivation spécifique date / heure
        If _BoxDataType = eDateTimeBoxDataType.DateTime Then

            ' Si la date n'est pas saisie, on ne peut ni avoir ni saisir l'heure.
            If _BoxDate = INTERNAL_NULLDATE Then Exit Sub

        End If

        oTextBox = Me.TextBox2
        oTextBox.Focus()
        oTextBox.SelectionStart = oTextBox.TextLength
        oTextBox.SelectionLength = 0
        oTextBox.ScrollToCaret()
        oTextBox = Nothing

        'Positionner le menu contextuel par rapport au contrôle 
        'Application des propriétés au contrôle et dessin
        Me.cms_Heure.Visible = True
        Me.cms_Heure.Show(Me, _TimeBtnBounds.X, _TimeBtnBounds.Y - 11)
        Me.cms_Heure.Focus()

    End Sub

    'Reconstruction du menu contextuel des plages horaires lorsque le nombre d'heures 
    'proposées a évolué
    Private Sub MenuContextuel_Heure_Construire(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Rebuilt on every Opening so the menu reflects the current Plages, Creneau and typed
        ' time. An unparsable time counts as 0 minutes, which can only match a 00:00 slot, and it
        ' gets no highlight.
        Dim HeureColoree As Boolean = False
        Dim HeureValide As Boolean = False
        Dim intHeureSaisie As Int32 = 0
        Dim Plage As VSTimeSlot

        'En premier, effacer toutes les entrées du menu.
        cms_Heure.Items.Clear()
        _First_cms_Item = Nothing
        _Last_cms_Item = Nothing
        _Current_cms_Item = Nothing
        _Nb_Items_After_Current = 0

        'Définir si l'heure saisie peut être positionnée dans une 
        'heure correcte
        HeureValide = f_Valider_Saisie_Heure(intHeureSaisie)
        If Not HeureValide Then
            'Si non, effacer le libellé
            intHeureSaisie = 0
        End If

        ' With no ranges registered, one default VSTimeSlot is offered.
        If _Plages.Count = 0 Then
            'Utiliser la plage horaire par défaut
            Plage = New VSTimeSlot
            'Construire les éléments du menu contextuel du champ Heure
            MenuContextuel_Heure_Ajouter_Plage(Plage, intHeureSaisie, HeureValide)
        Else
            'Pour chaque plage horaire enregistrées, construire les éléments 
            'du menu contextuel du champ Heure
            For Each Plage In _Plages
                ' A separator goes between consecutive ranges, never before the first one.
                If HeureColoree Then cms_Heure.Items.Add("-")
                HeureColoree = True
                MenuContextuel_Heure_Ajouter_Plage(Plage, intHeureSaisie, HeureValide)
            Next
        End If

        ' The first and last items bound the mouse-wheel scrolling.
        _First_cms_Item = cms_Heure.Items(0)
        _Last_cms_Item = cms_Heure.Items(cms_Heure.Items.Count - 1)

    End Sub

    'Ajoute une nouvelle plage au menu des heures possibles
    Private Sub MenuContextuel_Heure_Ajouter_Plage(ByVal p_Plage As VSTimeSlot, _
                            ByVal p_MinutesAvant As Int32, ByVal p_HeureCorrecte As Boolean)

        'Remplir le menu à partir des informations de la plage horaire
        '-----------------------------------------------------------
        Dim RegTime, TimeInterval As TimeSpan
        Dim MenuItem As ToolStripMenuItem
        Dim TextHeure As String

        RegTime = Nothing
        ' Slots run from FromTime to ToTime inclusive, Creneau minutes apart. For example, 08:00
        ' to 10:00 at 30 minutes gives 08:00, 08:30, 09:00, 09:30 and 10:00.
        TimeInterval = New TimeSpan(0, _Creneau, 0)
        RegTime = p_Plage.FromTime
        Do While RegTime <= p_Plage.ToTime
            TextHeure = RegTime.ToString("hh\:mm")
            ' The current item is the last slot at or before the typed time, across all ranges,
            ' and the slots after it are counted. For example, 09:10 typed with slots every 30
            ' minutes from 08:00 gives 09:00 as current and, up to 10:00, two items after it.
            MenuItem = cms_Heure.Items.Add(TextHeure, Nothing, AddressOf MenuContextuel_Heure_Changer)
            'Si l'heure ajoutée est inférieure ou égale à "minutes avant"
            If p_MinutesAvant >= RegTime.TotalMinutes Then
                'alors "current" vaut cette heure.
                _Current_cms_Item = MenuItem
                _Nb_Items_After_Current = 0
            Else
                'Si non et que "Current" est différent de Nothing, 
                ' alors incrémenter le nombre d'items après "current".
                If Not _Current_cms_Item Is Nothing Then
                    _Nb_Items_After_Current += 1
                End If
            End If
            ' Only an exact match with a valid typed time is highlighted.
            If p_HeureCorrecte AndAlso p_MinutesAvant = RegTime.TotalMinutes Then
                'Positionner la couleur d'arrière plan sur l'élément.
                MenuItem.BackColor = Color.LightGreen
            End If
            RegTime = RegTime.Add(TimeInterval)
        Loop

    End Sub

    'Action suite à un clic sur une heure du menu contextuel
    Private Sub MenuContextuel_Heure_Changer(ByVal sender As Object, ByVal e As EventArgs)
        Dim oTextBox As TextBox
        oTextBox = Me.TextBox2
        ' The clicked item's text (hh:mm) replaces the time field and is validated without the
        ' range test.
        oTextBox.Text = sender.ToString
        f_Valider_Saisie(True)
        oTextBox.Focus()
        oTextBox.SelectionStart = oTextBox.TextLength
        oTextBox.SelectionLength = 0
        oTextBox.ScrollToCaret()
        'Déclenchement de l'event en retour lors du clic
        RaiseEvent Validated(Me, System.EventArgs.Empty)
        oTextBox = Nothing
    End Sub

    ''' <summary>
    ''' True skips the range test. The Enter key and the slot menu pass True while the user is still
    ''' in the control, and the range is then checked by the Validating handlers when focus leaves.
    ''' </summary>
    Protected Overridable Overloads Function f_Valider_Saisie(ByVal p_Valider_MinMax As Boolean) As Boolean
        Return f_Valider_Saisie(p_Valider_MinMax, Nothing)
    End Function

    ''' <summary>
    ''' Passing True skips the MinDate/MaxDate test. There are three paths. Time mode keeps the date
    ''' part of the current value and replaces its time. A non-empty date field is parsed and, in
    ''' DateTime mode, combined with the typed time. An empty date field yields the null sentinel
    ''' and drops any typed time. On every failure a message is shown, the last accepted value is
    ''' put back in the boxes, False is returned and _BoxDate is left unchanged. p_Value is only
    ''' written on success.
    ''' </summary>
    Private Overloads Function f_Valider_Saisie(ByVal p_saut_date_heure As Boolean, ByRef p_Value As Object) As Boolean
        Dim bytMinutesApresChangement As Integer = 0 'Ajout du nombre de minutes avant le déclenchement de la mise à jour.
        Dim w_Date As Date

        If _BoxDataType = eDateTimeBoxDataType.Time Then
            ' ajout d'un contrôle supplémentaire lors du changement d'heure.
            If Not f_Valider_Saisie_Heure(bytMinutesApresChangement) Then
                f_Afficher_message(2)
                f_Afficher_Date()
                Return False
            End If
            ' on construit l'objet Time à partir de la chaine
            w_Date = _BoxDate.Date.AddMinutes(bytMinutesApresChangement)

        ElseIf Me.TextBox1.Text.Trim.Length > 0 Then
            ' On test si la chaine de caractère peut être convertie en une valeur Date
            Try
                'Essayer de rajouter les "/"
                f_Add_Separator()
                ' The separator was inserted just before this, so an eight-digit entry can parse.
                ' On failure the whole field is selected so it can be retyped.
                w_Date = Date.Parse(Me.TextBox1.Text, _DateTimeInfo, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
            Catch ex As Exception
                'Si non, changer la longueur de la sélection pour que toute la chaine soit 
                ' sélectionnée
                Me.TextBox1.Select(0, Me.TextBox1.Text.Length)
                f_Afficher_message(0)
                ' On raffiche l'ancienne valeur dans la boite.
                f_Afficher_Date()
                Return False
            End Try

            ' ajout d'un contrôle supplémentaire lors du changement d'heure.
            If _BoxDataType = eDateTimeBoxDataType.DateTime Then
                'Valider la saisie de l'heure
                If Not f_Valider_Saisie_Heure(bytMinutesApresChangement) Then
                    f_Afficher_message(2)
                    ' On raffiche l'ancienne valeur dans la boite.
                    f_Afficher_Date()
                    Return False
                End If
                w_Date = w_Date.AddMinutes(bytMinutesApresChangement)
            End If

            ' On test si la date est incluse dans l'interval, si cette opération est demandée.
            If p_saut_date_heure = False Then
                ' The time is already added when this compares, so a value on MaxDate's day but
                ' later than MaxDate itself is refused.
                If w_Date < _MinDate Or w_Date > _MaxDate Then
                    Me.TextBox1.Select(1, Me.TextBox1.Text.Length)
                    f_Afficher_message(1)
                    ' On raffiche l'ancienne valeur dans la boite.
                    f_Afficher_Date()
                    Return False
                End If
            End If
        Else 'Entrée d'une date nulle, réinitialisation de la date et affichage
            ' Clearing the date field is how the user empties the value, and it bypasses the range
            ' test.
            w_Date = INTERNAL_NULLDATE
        End If

        'Si l'opération a dû être executée avant la date, alors le changement de date
        ' n'a pas encore été fait.
        ' on enregistre la valeur dans la propriété
        f_Changer_Date(w_Date)
        p_Value = w_Date
        Return True

    End Function

    Private Function f_Valider_Saisie_Heure(ByRef p_intMinutes As Integer) As Boolean

        Dim res As System.Text.RegularExpressions.Match
        Dim strHeureSaisie, CharSep As String
        Dim IsEmpty, IsNumeric As Boolean

        ' The text is lowercased and every "h" becomes ":", so "8h30" is read exactly like "8:30".
        ' A value holding a colon lands in the "point" group, and a bare run of digits lands in
        ' "entier".
        res = _BoxTimeRegex.Match(Me.TextBox2.Text.ToLower.Replace("h", ":"))
        strHeureSaisie = res.Groups("entier").Value.Trim
        CharSep = res.Groups("point").Value.Trim

        'Durée en minutes entrée
        p_intMinutes = 0
        IsEmpty = False
        IsNumeric = False

        ' An empty time field is valid and means midnight, zero minutes.
        If Me.TextBox2.Text.Trim.Length = 0 Then
            'Valider un champ vide avec une heure nulle
            p_intMinutes = 0
            IsEmpty = True
            IsNumeric = True
        ElseIf strHeureSaisie <> String.Empty Then
            'Si la chaine transmise associe déjà les points, alors utiliser directement
            ' le script de conversion d'heures.
            If InStr(strHeureSaisie, ":") > 0 Then
                If f_Extraire_Saisie_Heure(p_intMinutes, strHeureSaisie) Then
                    If p_intMinutes = 0 Then
                        IsEmpty = True
                        IsNumeric = True
                    End If
                End If
            Else
                'Si le champ ne contient pas le séparateur d'heures alors
                ' - s'il fait 1 ou 2 caractères seulement, rajouter ":"
                ' - s'il fait 3 ou 4 caractères, couper puis rajouter le ":" (inversion 1 et 2 références)
                ' - sinon effacer la chaine
                Select Case strHeureSaisie.Length
                    ' Bare digits are split as H:MM or HH:MM. For example, "9" becomes "9:" (540
                    ' minutes), "830" becomes "8:30" (510) and "1745" becomes "17:45" (1065). Five
                    ' digits or more are refused.
                    Case 1, 2
                        strHeureSaisie &= ":"
                    Case 3
                        strHeureSaisie = strHeureSaisie.Substring(0, 1) & ":" & strHeureSaisie.Substring(1)
                    Case 4
                        strHeureSaisie = strHeureSaisie.Substring(0, 2) & ":" & strHeureSaisie.Substring(2)
                    Case Else
                        strHeureSaisie = String.Empty
                        p_intMinutes = 0
                End Select
                If strHeureSaisie <> String.Empty AndAlso f_Extraire_Saisie_Heure(p_intMinutes, strHeureSaisie) Then
                    If p_intMinutes = 0 Then
                        IsEmpty = True
                        IsNumeric = True
                    End If
                End If
            End If
        ElseIf CharSep <> String.Empty Then
            If f_Extraire_Saisie_Heure(p_intMinutes, CharSep) Then
                If p_intMinutes = 0 Then
                    IsEmpty = True
                    IsNumeric = True
                End If
            End If
        End If

        ' Zero minutes is ambiguous. It is accepted only when the input really meant midnight,
        ' which IsEmpty tracks (an empty field or an explicit 0:00). Every failed parse also
        ' leaves zero minutes, and those are refused here.
        If Not IsEmpty AndAlso p_intMinutes = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Converts "H:MM" into minutes since midnight: "17:45" gives 17*60+45 = 1065. Either part may
    ''' be empty, so "9:" gives 540 and ":15" gives 15. Hours above 23 or minutes above 59 return
    ''' False with zero minutes. The string must hold a colon, because index 1 is read.
    ''' </summary>
    Private Function f_Extraire_Saisie_Heure(ByRef p_intMinutes As Integer, ByVal p_chaine_points As String) As Boolean
        Dim strHeureSaisie() As String
        strHeureSaisie = p_chaine_points.Split(":"c)
        p_intMinutes = 0
        Dim w_Nombre As Integer
        For i As Integer = 0 To 1
            If strHeureSaisie(i).Length > 0 AndAlso Not Integer.TryParse(strHeureSaisie(i), w_Nombre) Then Return False
        Next
        'Si la partie heure est rensignée
        If strHeureSaisie(0).Length > 0 Then
            'Si la partie heure saisie est supérieure à 23 heures, 
            'on retourne une erreur.
            If Integer.Parse(strHeureSaisie(0).Trim) > 23 Then
                p_intMinutes = 0
                Return False
            Else   'calculer la part des heures
                p_intMinutes = Integer.Parse(strHeureSaisie(0)) * 60
            End If
        End If
        'Si la partie minutes est renseignée
        If strHeureSaisie(1).Length > 0 Then
            'Si la partie minutes saisie est supérieure à 59 minutes, 
            'on retourne une erreur.
            If Integer.Parse(strHeureSaisie(1).Trim) > 59 Then
                p_intMinutes = 0
                Return False
            Else   'calculer la part des minutes
                p_intMinutes += Integer.Parse(strHeureSaisie(1))
            End If
        End If
        Return True
    End Function

#End Region

#Region "Autres traitements"

    Private Sub f_Afficher_message(ByVal Index As Integer)
        'Affiche un message d'erreur. Provisoire.
        '---------------------------------------------------------------------
        'Pour surcharger les messages, procéder comme suit : 
        ' créer une classe de type vsDateTimeBox (héritée ou non)
        ' avant le premier appel au controle de type dateTimeBox surchargé, modifier le 
        ' rapprochement de classe de base comme suit : vsDateTimeBox.Msg_Minmax = "..."
        Dim typeDate, Msg As String
        ' Index 1 is the range message, 2 is the time-format message and anything else is the
        ' bad-date message. In a custom range text, %1 and %2 are replaced by MinDate and MaxDate,
        ' written in the date-time format in DateTime mode.
        Select Case Index
            Case 1
                'Message de d'intervalle de date incorrect
                If _BoxDataType = eDateTimeBoxDataType.DateTime Then
                    typeDate = _BoxDateTimeFormat
                Else
                    typeDate = _BoxDateFormat
                End If
                If _Msg_MinMax.Length > 0 Then
                    Msg = _Msg_MinMax.Replace("%1", _MinDate.ToString(typeDate))
                    Msg = Msg.Replace("%2", _MaxDate.ToString(typeDate))
                Else
                    Msg = "La date doit être comprise entre le " & _MinDate.ToString(typeDate) & " et le " & _MaxDate.ToString(typeDate) & "."
                End If

            Case 2
                'Message de format d'heures incorrect
                If _Msg_IncorrectTime.Length > 0 Then
                    Msg = _Msg_IncorrectTime
                Else
                    Msg = "Heure incorrecte. Veuillez saisir au format Heures:Minutes."
                End If
            Case Else
                'Message par défaut : date incorrecte
                If _Msg_IncorrectValue.Length > 0 Then
                    Msg = _Msg_IncorrectValue & " : " & Me.TextBox1.Text
                Else
                    Msg = "Date incorrecte : " & Me.TextBox1.Text
                End If
        End Select
        MsgBox(Msg, MsgBoxStyle.Exclamation, LabelText)
    End Sub

#End Region

#Region "Méthodes disponibles dans le code de programme"

    ''' <summary>
    ''' Binds the member to BoxDate through the Format and Parse handlers above, and Dispose unhooks
    ''' them.
    ''' </summary>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        _BindData = New Binding("BoxDate", DataSource, DataMember)
        Me.DataBindings.Add(_BindData)
        AddHandler _BindData.Format, AddressOf OnBindingFormat
        AddHandler _BindData.Parse, AddressOf OnBindingParse
    End Sub

    Public Function Get_LeftPopUp_Location(ByVal FormSize As Size) As Point
        Return f_Calculer_PopUp_Location(FormSize, _DateBtnBounds)
    End Function

    Public Sub SetNullDate()
        ' Bypasses the clamp and raises no DateChanged.
        _BoxDate = INTERNAL_NULLDATE
        f_Afficher_Date()
    End Sub

    Public Function IsNullDate() As Boolean
        ' Compares the full value, so a time-only value stored on the sentinel day does not count
        ' as null here.
        Return _BoxDate = INTERNAL_NULLDATE
    End Function

    ''' <summary>
    ''' For example, SetNewWidth(200) on a form scaled by 1.5 sets Width to 300.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = p_Width * _XScaleFactor
    End Sub

    Public Sub ClearPlages()
        _Plages.Clear()
    End Sub

    Public Sub AddPlage(ByVal p_Plage As VSTimeSlot)
        _Plages.Add(p_Plage)
    End Sub

#End Region

#Region "Déclarations des événements"


    Public Event LeftButtonClick As EventHandler
    ' Ajout, le l'event KeyPress typé comme celui du textBox
    Public Shadows Event KeyPress As KeyPressEventHandler
    ' Ajout, le l'event KeyDown typé comme celui du textBox
    Public Shadows Event KeyDown As KeyEventHandler
    ' Ajout, le l'event KeyUp typé comme celui du textBox
    Public Shadows Event KeyUp As KeyEventHandler

    ' Evènement pour la validation de la date
    Public Shadows Event Validating As CancelEventHandler
    ' Evènement pour la validation de la date avec valeur en retour
    Public Event ValidatingValue As VSCancelEventHandler
    ' Surcharge de l'évènement validated
    Public Shadows Event Validated As EventHandler
    ' Evènement pour le changement de date
    Public Event DateChanged As EventHandler
#End Region

#Region "Implémentation des Contrats et méthodes OnEventName"

#Region "Support de la directive aspNet_SetColor"
    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As EventArgs)
        'Force le rechargement de l'image et donc l'adaptation de l'icone après 
        ' l'adaptation de la barre
        _ImageLoaded = False
        Invalidate()
    End Sub
#End Region

    ''' <summary>
    ''' The order of steps matters. Scale factors come first and icons next, because the button size
    ''' depends on them. Then the height is locked to the date box height and button sizes are taken
    ''' from that height. Field positions are computed from button widths, and button X positions
    ''' last from field positions.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        MyBase.OnPaint(pe)

        ' Recomputed on each paint because the parent form, and so its scaling, can change.
        f_Init_ScaleFactor()

        If Not _ImageLoaded Then
            f_LoadIcons()
        End If

        'Récupération de la hauteur de la textbox pour répercussion sur MaskedTextBox
        Me.Height = Me.TextBox1.Height

        'Récupération des coordonnées des boutons.
        f_SetButtonsBounds()

        'Dessin de la boite
        f_DrawTextBox()

        'Dessin des libellés
        f_DrawLabel(pe.Graphics)
        f_DrawDayNameText(pe.Graphics)

        'Dessin des boutons
        f_DrawButtons(pe.Graphics)

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseDown(e)
        ' Si on est en mode conception, ca ne sert à rien de continuer
        If Me.DesignMode Then Exit Sub
        ' Changement d'affichage uniquement si on click dans la zone calendrier, et la zone boite n'est pas en lecture seule
        If _DateBtnBounds.Contains(e.X, e.Y) AndAlso _
        Not Me.TextBox1.ReadOnly AndAlso _
        _BoxDataType <> eDateTimeBoxDataType.Time Then
            ' The press is recorded here and acted on in OnMouseUp. Only a button present in the
            ' current mode and tied to an editable field reacts.
            _DateBtnClic = True
            Invalidate(_DateBtnBounds)
        ElseIf _TimeBtnVisible AndAlso _TimeBtnBounds.Contains(e.X, e.Y) AndAlso _
        Not Me.TextBox2.ReadOnly AndAlso _
        _BoxDataType <> eDateTimeBoxDataType.Date Then
            _TimeBtnClic = True
            Invalidate(_TimeBtnBounds)
        End If

    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If Me.DesignMode Then Exit Sub
        ' ActiveControl is Nothing when neither box holds focus, and the click then opens nothing.
        If Me.ActiveControl Is Nothing Then Exit Sub
        'Si le bouton de date a été enfoncé, ouvrir le calendrier.
        If _DateBtnClic And Not Me.TextBox1.ReadOnly Then
            _DateBtnClic = False
            Invalidate(_DateBtnBounds)
            f_Ouvrir_calendrier()
            'Si le bouton d'heure a été enfoncé, afficher le menu
        ElseIf _TimeBtnClic And Not Me.TextBox2.ReadOnly Then
            _TimeBtnClic = False
            Invalidate(_TimeBtnBounds)
            f_Ouvrir_Menu_Contextuel_Heures()
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' Same hit rule as OnMouseDown, so the hand cursor shows only over a button that can be
        ' clicked.
        If Not Me.TextBox1.ReadOnly AndAlso _DateBtnBounds.Contains(e.X, e.Y) AndAlso _
                _BoxDataType <> eDateTimeBoxDataType.Time Then
            Me.Cursor = Cursors.Hand
        ElseIf Not Me.TextBox2.ReadOnly AndAlso _TimeBtnVisible AndAlso _TimeBtnBounds.Contains(e.X, e.Y) AndAlso _
                _BoxDataType <> eDateTimeBoxDataType.Date Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Default
        End If

    End Sub


    ''' <summary>
    ''' Listeners get KeyDown first. If they set Handled, the built-in Escape, Enter and Ctrl+A
    ''' handling is skipped.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        ' déclenchement des listeners hors règles de gestion internes (sécurité)
        RaiseEvent KeyDown(Me, e)
        ' Gestion des touches spéciales
        If e.Handled Then Exit Sub

        Select Case e.KeyValue
            Case Windows.Forms.Keys.Escape
                ' on remet la valeur d'origine dans la boite
                If _BoxDate.Date = INTERNAL_NULLDATE Then
                    Me.TextBox1.Text = ""
                Else
                    Me.TextBox1.Text = _BoxDate.ToString(_BoxDateFormat)
                End If
                Me.TextBox1.SelectionLength = 0 ' Désélection du contenu du textbox

                e.Handled = True
            Case Windows.Forms.Keys.Enter
                ' Validates without the range test and moves on. The range is then tested by
                ' Validating as focus leaves. On failure focus stays in the field.
                If f_Valider_Saisie(True) Then
                    Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Else
                    Me.TextBox1.Focus()
                End If
                e.Handled = True
            Case Windows.Forms.Keys.A
                If e.Control Then
                    Me.TextBox1.SelectAll()
                    e.Handled = True
                End If
        End Select

    End Sub

    Private Sub TextBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown
        ' déclenchement des listeners hors règles de gestion internes (sécurité)
        RaiseEvent KeyDown(Me, e)
        ' Gestion des touches spéciales
        If e.Handled Then Exit Sub

        Select Case e.KeyValue
            Case Windows.Forms.Keys.Escape
                ' on remet la valeur d'origine dans la boite
                If _BoxDate.Date = INTERNAL_NULLDATE AndAlso _BoxDataType <> eDateTimeBoxDataType.Time Then
                    Me.TextBox2.Text = ""
                Else
                    Me.TextBox2.Text = _BoxDate.ToString(_BoxTimeFormat)
                End If
                Me.TextBox2.SelectionLength = 0 ' Désélection du contenu du textbox

                e.Handled = True
            Case Windows.Forms.Keys.Enter
                If f_Valider_Saisie(True) Then
                    Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Else
                    Me.TextBox2.Focus()
                End If
                e.Handled = True
            Case Windows.Forms.Keys.A
                If e.Control Then
                    Me.TextBox2.SelectAll()
                    e.Handled = True
                End If
        End Select

    End Sub


    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress

        ' Only digits, the culture's date separator and control keys reach the box. The filter
        ' runs before listeners, so they see Handled already set for refused keys.
        If Not Char.IsDigit(e.KeyChar) _
                AndAlso e.KeyChar <> _DateTimeInfo.DateSeparator _
                AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
        ' déclenchement des listeners hors règles de gestion internes (sécurité)
        RaiseEvent KeyPress(Me, e)

    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress

        ' Only digits, ":", "h", "H" and control keys are accepted. "h" is read as ":" when
        ' parsing.
        If Not Char.IsDigit(e.KeyChar) _
                AndAlso Not e.KeyChar = ":"c _
                AndAlso Not e.KeyChar = "h"c _
                AndAlso Not e.KeyChar = "H"c _
                AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
        ' déclenchement des listeners hors règles de gestion internes (sécurité)
        RaiseEvent KeyPress(Me, e)

    End Sub

    Private Sub TextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' Up and Down are swallowed and not forwarded to KeyUp listeners.
        Select Case e.KeyValue
            Case Windows.Forms.Keys.Up, Windows.Forms.Keys.Down
                e.Handled = True
            Case Else
                RaiseEvent KeyUp(Me, e)
        End Select
    End Sub

    Private Sub TextBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyUp
        Select Case e.KeyValue
            Case Windows.Forms.Keys.Up, Windows.Forms.Keys.Down
                e.Handled = True
            Case Else
                RaiseEvent KeyUp(Me, e)
        End Select
    End Sub

    Private Sub TextBox1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Enter
        If Not Me.TextBox1.ReadOnly Then
            If _blnSelectFieldOnFocus Then
                Me.TextBox1.Focus()         'FIX:Impossible de sélectionner le texte lors du passage par tab 
                Me.TextBox1.SelectAll()
            End If
        End If

    End Sub

    Private Sub TextBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Leave
        Me.TextBox1.SelectionStart = 0
        Me.TextBox1.SelectionLength = 0
    End Sub

    Private Sub TextBox2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Enter
        If Not Me.TextBox2.ReadOnly Then
            If _blnSelectFieldOnFocus Then
                Me.TextBox2.Focus()         'FIX:Impossible de sélectionner le texte lors du passage par tab 
                Me.TextBox2.SelectAll()
            End If
        End If
    End Sub

    Private Sub TextBox2_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Leave
        Me.TextBox2.SelectionStart = 0
        Me.TextBox2.SelectionLength = 0
    End Sub

    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        ' A read-only field hands focus to the next control so tabbing skips it. The Try covers a
        ' missing parent form.
        If Me.TextBox1.ReadOnly Then
            Try
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Me.ParentForm.ActiveControl.Focus()
            Catch
                'Do Nothing
            End Try
        ElseIf _blnSelectFieldOnFocus Then
            Me.TextBox1.SelectAll()
        End If
    End Sub

    Private Sub TextBox2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.GotFocus
        If Me.TextBox2.ReadOnly Then
            Try
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Me.ParentForm.ActiveControl.Focus()
            Catch
                'Do Nothing
            End Try
        ElseIf _BoxDataType = eDateTimeBoxDataType.DateTime AndAlso _BoxDate.Date = INTERNAL_NULLDATE Then
            'Si le controle est de type DateTime, le control est avant le premier champ 
            'et la date est nulle automatiquement déplacer le focus sur le controle suivant
            Me.ParentForm.SelectNextControl(Me, True, True, True, True)
            ' The same skip happens in DateTime mode while the date is null, because no time can
            ' be entered then.
            Me.ParentForm.ActiveControl.Focus()
            'Si le contenu du champ heure a déjà une valeur (ex: 22 heures) alors
            ' sélectionner le texte pour le rendre éditable immédiatement.
        ElseIf _blnSelectFieldOnFocus Then
            Me.TextBox2.SelectAll()
        End If
    End Sub

    Private Sub TextBox1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox1.Validating
        ' On arrête si la valeur est controlée par l'autre boite.
        Dim w_Value As Object = Nothing
        ' When focus moves between the two fields of this control, ActiveControl is already the
        ' other box. The range test and the outside Validating events are then skipped and run
        ' once focus leaves the whole control. A failed parse still cancels, which keeps focus in
        ' the box.
        Dim p_saut_date_heure As Boolean = (Me.ActiveControl Is Me.TextBox2)
        If f_Valider_Saisie(p_saut_date_heure, w_Value) Then
            If Not p_saut_date_heure Then
                RaiseEvent Validating(sender, e)

                If Not e.Cancel Then
                    ' ValidatingValue carries the parsed Date, or the null sentinel, so listeners
                    ' can refuse it without parsing the text again.
                    Dim w_E As New VSCancelEventArgs(e.Cancel, w_Value)
                    RaiseEvent ValidatingValue(Me, w_E)
                    e.Cancel = w_E.Cancel
                End If
            End If
        Else
            ' On force la validation à ne pas se dérouler
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBox2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBox2.Validating
        ' On test si le champ date est dans son intervalle.
        ' on arrête si la valeur est controlée par l'autre boite.
        Dim w_Value As Object = Nothing
        ' Same rule as TextBox1_Validating with the two boxes swapped.
        Dim p_saut_date_heure As Boolean = (Me.ActiveControl Is Me.TextBox1)
        If f_Valider_Saisie(p_saut_date_heure, w_Value) Then
            If Not p_saut_date_heure Then
                RaiseEvent Validating(sender, e)

                If Not e.Cancel Then
                    Dim w_E As New VSCancelEventArgs(e.Cancel, w_Value)
                    RaiseEvent ValidatingValue(Me, w_E)
                    e.Cancel = w_E.Cancel
                End If
            End If
        Else
            ' On force la validation à ne pas se dérouler
            e.Cancel = True
        End If
    End Sub

    Private Sub TextBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Validated
        ' Permet de ne pas provoquer deux fois du même event. ActiveControl et equivalent au contrôle si seconde box en cours.
        If Me.ActiveControl IsNot Me.TextBox2 Then
            RaiseEvent Validated(Me, e)
        End If
    End Sub

    Private Sub TextBox2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.Validated
        ' Permet de ne pas provoquer deux fois du même event. ActiveControl et equivalent au contrôle si seconde box en cours.
        If Me.ActiveControl IsNot Me.TextBox1 Then
            RaiseEvent Validated(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Runs after Opening has rebuilt the items. The current slot is selected, then the selection
    ''' is moved down by at most 3 slots with simulated arrow keys. For example, with 2 slots after
    ''' the current one it moves 2 down.
    ''' </summary>
    Private Sub cms_Heure_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cms_Heure.Opened
        If _Current_cms_Item Is Nothing = False Then
            _Current_cms_Item.Select()
            'Choisir le prochain créneau horaire à partir de l'heure sélectionnée
            If _Nb_Items_After_Current > 0 Then
                'Effectuer 3 flèches du bas au maximum, ou ne Net s'il y a moins de 3 
                ' lignes en dessous
                For i As Integer = 1 To Math.Min(3, _Nb_Items_After_Current)
                    System.Windows.Forms.SendKeys.SendWait("{DOWN}")
                Next
                System.Windows.Forms.SendKeys.Flush()
            End If
        End If
    End Sub

    Private Sub cms_Heure_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cms_Heure.Opening
        'Construit le menu contextuel avant son affichage à l'écran.
        MenuContextuel_Heure_Construire(sender, e)
    End Sub

    ''' <summary>
    ''' Scrolls one item per notch by selecting the item at the visible top or bottom edge and
    ''' sending an arrow key past it. Scrolling stops once the first or last item is the one at the
    ''' edge. Menus with fewer than 3 items are left alone.
    ''' </summary>
    Private Sub contextMenuStrip_MouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles cms_Heure.MouseWheel
        Dim cms As ContextMenuStrip = CType(sender, ContextMenuStrip)
        If cms Is Nothing = False Then
            'Ne rien faire si le menu contextuel est vide ou contient un item
            If cms.Items.Count < 3 Then Return
            Dim isUp As Boolean = e.Delta > 0
            Dim FirstItem, LastItem As ToolStripItem
            FirstItem = cms.GetItemAt(cms.DisplayRectangle.Left, cms.DisplayRectangle.Top + cms.Padding.Top)
            LastItem = cms.GetItemAt(cms.DisplayRectangle.Left, cms.DisplayRectangle.Bottom - cms.Padding.Bottom - 1)
            cms.[Select]() ' prevent execution during reaching the end items
            If isUp Then
                If FirstItem Is _First_cms_Item = False Then
                    FirstItem.Select()
                    System.Windows.Forms.SendKeys.SendWait("{UP}")
                    System.Windows.Forms.SendKeys.Flush()
                End If
            Else
                ' No item at the bottom edge: the whole menu shows, there is nothing to scroll.
                If LastItem IsNot Nothing AndAlso _Last_cms_Item Is LastItem = False Then
                    LastItem.Select()
                    System.Windows.Forms.SendKeys.SendWait("{DOWN}")
                    System.Windows.Forms.SendKeys.Flush()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Data source to control: DBNull and strings that are not dates become the null sentinel, so
    ''' BoxDate always receives a Date. Other values reach the setter, which clamps them.
    ''' </summary>
    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If IsDBNull(cevent.Value) Then
            cevent.Value = INTERNAL_NULLDATE
        ElseIf TypeOf cevent.Value Is String Then
            If Not IsDate(cevent.Value) Then
                cevent.Value = INTERNAL_NULLDATE
            Else
                cevent.Value = CDate(cevent.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Control to data source: the sentinel goes back as DBNull, and a string column receives the
    ''' fixed "yyyy-MM-dd HH:mm:ss" form whatever the display culture.
    ''' </summary>
    Private Sub OnBindingParse(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If cevent.Value = INTERNAL_NULLDATE Then
            cevent.Value = DBNull.Value
        ElseIf cevent.DesiredType Is GetType(String) Then
            cevent.Value = f_Format_Date_ISO(CDate(cevent.Value))
        End If
    End Sub

#End Region
End Class
