' A composite control that paints a caption on its left and hosts a rich text box inside pan_Box
' on its right, with a toolstrip of editing and formatting actions above it. Layout is driven by
' painting. Each OnPaint recomputes scale factors from the parent form, then places pan_Box from
' BoxLeft and BoxWidth, then draws the caption in the space left of the panel. Setters that affect
' layout or the caption call Invalidate so the next paint picks them up. Focus changes on the rich
' text box swap the toolstrip with a caption label, and ReadOnly disables the editing actions.
Option Explicit On

Imports System.ComponentModel

Public Class VSNotePad

#Region "Propriétés"

    'propriétés privées locales
    Private _BoxLeft As Integer = -1
    ''' <summary>
    ''' Width of the box in unscaled pixels. It is multiplied by _XScaleFactor during layout and is
    ''' ignored for the width under Dock=Fill.
    ''' </summary>
    Private _BoxWidth As Integer = 100
    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment  'Alignement du label
    ''' <summary>
    ''' Reused on every paint; f_Draw_Label overwrites its Alignment from _LabelAlignment and its
    ''' LineAlignment with Near before drawing.
    ''' </summary>
    Private _LabelFormat As StringFormat        'Format StringFormat pour dessiner le label (Alignement du label et autres options)
    Private _LabelUnderline As Boolean = True   'Indique si le label est souligné
    Private _LabelFont As Font                  'Fonte du label
    Private _BoxRoBackColor As Color            'Couleur de background de la box en lecture seule
    ''' <summary>
    ''' Default is SystemColors.Window, set in InitializeProperties to match the LineColor
    ''' DefaultValue attribute.
    ''' </summary>
    Private _LineColor As Color                 'Couleur de la ligne
    Private _AutoScaling As Boolean = True      'Indique si l'autoscaling est actif
    Private _ReadOnly As Boolean = False        'Indique si le controle est en lecture seule
    Private _ShowAlwaysToolBar As Boolean = False
    Private _ToolTip As New ToolTip
    ''' <summary>
    ''' Horizontal and vertical scale factors, where 1 means no scaling. They are recomputed by
    ''' f_Init_ScaleFactor at every paint and in SetNewWidth.
    ''' </summary>
    Private _XScaleFactor As Single = 1
    Private _YScaleFactor As Single = 1


#End Region

#Region "Evènements publics"
    ''' <summary>
    ''' Declared with Shadows, so it hides the inherited KeyDown for code that refers to the control
    ''' through this type.
    ''' </summary>
    Public Shadows Event KeyDown As KeyEventHandler
#End Region

#Region "Constructeur"
    ''' <summary>
    ''' InitializeComponent must run first, because InitializeProperties touches designer-created
    ''' children such as lbl_ToolBar, ts_NotePad and the colour pickers.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' Initialisation des propriétés
        InitializeProperties()
    End Sub

    Private Sub InitializeProperties()
        'Outil de formattage du libellé et initialisation des valeurs par défaut
        _LabelFormat = New StringFormat()
        _LabelAlignment = StringAlignment.Near
        ' The reference to the control's font is captured once here, so a later change to Font
        ' does not reach the caption unless LabelFont is set.
        _LabelFont = Me.Font

        'Configuration du StringFormat pour l'écriture du libellé
        With _LabelFormat
            .Alignment = StringAlignment.Near                           'Alignement horizontal du texte à gauche du rectangle
            ' This centre value does not last: f_Draw_Label replaces it with Near on every paint.
            .LineAlignment = StringAlignment.Center                     'Alignement vertical du texte au centre du rectangle
            .Trimming = StringTrimming.EllipsisCharacter                'Si trop grand (ne rentre pas dans le rectangle), on le limite avec un ...
            .FormatFlags = StringFormatFlags.NoWrap                     'Pas d'autowrap
        End With

        'Configuration du tooltip...
        _ToolTip.AutomaticDelay = 200
        _ToolTip.ShowAlways = True
        _ToolTip.IsBalloon = True

        lbl_ToolBar.Text = ""

        'Couleurs du controle. Quand on est en lecture seule, la boite peut prendre une couleur différente
        'par rapport à si elle est en saisie
        _LineColor = SystemColors.Window
        ' Matches the LemonChiffon DefaultValue on BoxRoBackColor, so the designer treats this
        ' colour as the default.
        _BoxRoBackColor = Color.LemonChiffon

        'Initialisation des propriétés par défaut
        _ReadOnly = False
        VsRichTextBox1.AllowDrop = True
        _ShowAlwaysToolBar = False
        ' The toolstrip stays hidden until the rich text box gets focus; the caption label stands
        ' in for it until then.
        Me.ts_NotePad.Visible = False
        lbl_ToolBar.Visible = True

        f_Initialiser_ColorPicker()

    End Sub

    Private Sub f_Initialiser_ColorPicker()

        ' Palette for the background picker, whose ColorClick sets SelectionBackColor. For both
        ' pickers the colours are added before InitializeColorPicker is called.
        With btn_BackColor.Colors
            .Add(Color.White)
            .Add(Color.Yellow)
            .Add(Color.Orange)
            .Add(Color.LightGreen)
            .Add(Color.Cyan)
            .Add(Color.LightPink)
        End With

        btn_BackColor.InitializeColorPicker()

        ' Palette for the text colour picker, whose ColorClick sets SelectionColor.
        With btn_ForeColor.Colors
            .Add(Color.Black)
            .Add(Color.Gray)
            .Add(Color.Blue)
            .Add(Color.Red)
            .Add(Color.DarkOrange)
            .Add(Color.Green)
        End With

        btn_ForeColor.InitializeColorPicker()

    End Sub

#End Region

#Region "Propriétés publiques"
    ''' <summary>
    ''' A value of -1 means no explicit position. Layout then puts the box at 0 under Dock=Fill, or
    ''' right-aligns it otherwise. Any other value is scaled, so BoxLeft 120 at factor 1.25 gives a
    ''' panel Left of 150.
    ''' </summary>
    <Category("Box")> _
    <Description("Position gauche de la partie 'boite' du controle. Obligatoire si Dock=Fill")> _
    <DefaultValue(-1)> _
    Public Property BoxLeft() As Integer
        Get
            Return _BoxLeft
        End Get
        Set(ByVal Value As Integer)
            _BoxLeft = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    <Category("Box")> _
    <Description("Largeur de la partie 'boite' du controle. N'est pas pris en compte si Dock=Fill")> _
    <DefaultValue(100)> _
    Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Integer)
            _BoxWidth = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' When False, f_Init_ScaleFactor forces both factors to 1, so BoxLeft and BoxWidth are used as
    ''' raw pixels.
    ''' </summary>
    <Category("Box")> _
    <Description("Active ou non la mise à l'échelle automatique par rapport aux propriétés d'affichage de l'ordinateur.")> _
    <DefaultValue(True)> _
    Public Property Autoscaling() As Boolean
        Get
            Return _AutoScaling
        End Get
        Set(ByVal Value As Boolean)
            _AutoScaling = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    <Category("Libellé")> _
    <Description("Texte du libellé devant la boite de saisie de la valeur.")> _
    <DefaultValue("")> _
    <Localizable(True)> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Setting this replaces the font captured from Me.Font at construction.
    ''' </summary>
    <Category("Libellé")> _
    <Description("Fonte du libellé.")> _
    <DefaultValue("")> _
    Public Overloads Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal Value As Font)
            _LabelFont = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' No backing field: the text is stored in lbl_ToolBar itself.
    ''' </summary>
    <Category("Barre d'outils")> _
    <Description("Texte du libellé dans la barre d'outils.")> _
    <Localizable(True)> _
    <DefaultValue("")> _
    Public Property ToolBarText() As String
        Get
            Return lbl_ToolBar.Text
        End Get
        Set(ByVal Value As String)
            lbl_ToolBar.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting True shows the toolstrip at once. Setting False hides it only when the rich text box
    ''' is not focused; otherwise the LostFocus handler hides it later.
    ''' </summary>
    <Category("Barre d'outils")> _
    <Description("Indique que la barre d'outils est toujours visible.")> _
    <DefaultValue(False)> _
    Public Property ShowAlwaysToolBar() As Boolean
        Get
            Return _ShowAlwaysToolBar
        End Get
        Set(ByVal value As Boolean)
            _ShowAlwaysToolBar = value
            If value = True Then
                ts_NotePad.Visible = True
                lbl_ToolBar.Visible = False
            Else
                If Not Me.VsRichTextBox1.Focused Then
                    ts_NotePad.Visible = False
                    lbl_ToolBar.Visible = True
                End If

            End If
        End Set
    End Property

    <Category("Libellé")> _
    <Description("Indique si le libellé doit être souligné.")> _
    <DefaultValue(True)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Takes effect at the next paint, when f_Draw_Label copies it into _LabelFormat.
    ''' </summary>
    <Category("Libellé")> _
    <Description("Alignement horizontal du libellé.")> _
    <DefaultValue(GetType(StringAlignment), "Near")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _LabelAlignment = Value
            ' On redessine le controle
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Applied immediately only while read-only; otherwise it is stored until ReadOnly is set to
    ''' True.
    ''' </summary>
    <Category("Couleurs")> _
    <Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule.")> _
    <DefaultValue(GetType(Color), "LemonChiffon")> _
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoBackColor = Value
            If _ReadOnly Then VsRichTextBox1.BackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter does not invalidate, so the new colour appears on the next repaint.
    ''' </summary>
    <Category("Couleurs")> _
    <Description("Indique la couleur de la ligne sous le libellé.")> _
    <DefaultValue(GetType(Color), "Window")> _
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            _LineColor = Value
        End Set
    End Property

    <Category("Box")> _
    <Description("La valeur contenue dans ce controle (en format TEXT).")> _
    <DefaultValue("")> _
    <Bindable(True)> _
    Public Property BoxText() As String
        Get
            Return VsRichTextBox1.Text
        End Get
        Set(ByVal Value As String)
            VsRichTextBox1.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' A value beginning with "{\rtf" is loaded as RTF; anything else, for example "hello", is
    ''' loaded as plain text. The getter always returns the box's RTF.
    ''' </summary>
    <Category("Box")> _
    <Description("La valeur contenue dans ce controle (en format RTF).")> _
    <DefaultValue("")> _
    <Bindable(True)> _
    Public Property BoxRtf() As String
        Get
            Return VsRichTextBox1.Rtf
        End Get
        Set(ByVal Value As String)
            If Value.StartsWith("{\rtf") Then
                VsRichTextBox1.Rtf = Value
            Else
                VsRichTextBox1.Text = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Propagates the flag to the rich text box, changes its colour, toggles the toolstrip buttons
    ''' and makes the control itself unselectable while read-only.
    ''' </summary>
    <Category("Box")> _
    <Description("indique si la valeur est en lecture seule.")> _
     <DefaultValue(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Dim tsbutton As ToolStripItem

            _ReadOnly = Value
            VsRichTextBox1.ReadOnly = Value

            Me.SetStyle(ControlStyles.Selectable, Not Value)
            If Value Then
                VsRichTextBox1.BackColor = _BoxRoBackColor
                ' Every toolstrip item is disabled first, then the caption and Copy are
                ' re-enabled, so text can still be copied from a read-only note.
                For Each tsbutton In Me.ts_NotePad.Items
                    tsbutton.Enabled = False
                Next
                Me.lbl_ToolBar.Enabled = True
                Me.btn_Copy.Enabled = True
            Else
                ' Leaving read-only mode sets White rather than restoring an earlier back colour.
                VsRichTextBox1.BackColor = Color.White
                For Each tsbutton In Me.ts_NotePad.Items
                    tsbutton.Enabled = True
                Next
            End If
            Me.Invalidate()
        End Set
    End Property
#End Region

#Region "Méthodes Publiques"
    ''' <summary>
    ''' Scales a design width by the current horizontal factor. For example, 200 on a Dpi-scaled
    ''' form at 120 DPI gives 200 × 1.25 = 250.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Me.Width = CInt(p_Width * _XScaleFactor)
    End Sub

    ''' <summary>
    ''' Each member's name must equal the Name of a toolstrip item, because SetToolTip looks items
    ''' up by the member name. Values start at 1.
    ''' </summary>
    Public Enum eVSNotePadControl
        cbo_Style = 1
        btn_Bold
        btn_Italic
        btn_Underline
        btn_BackColor
        btn_ForeColor
        btn_Bullet
        btn_Delete
        btn_Paste
        btn_Copy
        btn_Cut
        btn_InsertLink
    End Enum

    ''' <summary>
    ''' The enum value is turned into its name and used as a key into ts_NotePad.Items; a value with
    ''' no matching item is ignored without error.
    ''' </summary>
    Public Sub SetToolTip(ByVal p_Control As eVSNotePadControl, ByVal p_tooltiptext As String)
        Dim l_toolstripbutton As ToolStripItem
        Dim l_control As Object

        l_control = [Enum].GetName(GetType(eVSNotePadControl), p_Control)
        If ts_NotePad.Items.ContainsKey(CStr(l_control)) Then
            l_toolstripbutton = ts_NotePad.Items.Item(l_control)
            l_toolstripbutton.ToolTipText = p_tooltiptext
        End If
    End Sub

    ''' <summary>
    ''' Only the button texts change; the visible effect depends on each item's display style.
    ''' </summary>
    Public Sub SetFontText(ByVal p_Bold As String, ByVal p_Italic As String, ByVal p_Underlined As String)
        btn_Bold.Text = p_Bold
        btn_Italic.Text = p_Italic
        btn_Underline.Text = p_Underlined
    End Sub

    ''' <summary>
    ''' Expects at least three drop-down items. Item 0 gets p_Normal, and items 1 and 2 get p_Titre
    ''' plus " 1" or " 2", so "Title" yields "Title 1" and "Title 2".
    ''' </summary>
    Public Sub SetStyleText(ByVal p_Bar As String, ByVal p_Normal As String, ByVal p_Titre As String)
        cbo_Style.Text = p_Bar
        cbo_Style.DropDownItems(0).Text = p_Normal
        cbo_Style.DropDownItems(1).Text = p_Titre & " 1"
        cbo_Style.DropDownItems(2).Text = p_Titre & " 2"
    End Sub

#End Region

#Region "Méthodes privées"
    'Calcule les facteurs d'échelles du controle
    Private Sub f_Init_ScaleFactor()
        If Not _AutoScaling Then
            _XScaleFactor = 1
            _YScaleFactor = 1
            Return
        End If

        ' With no parent form, or no scale dimensions yet, the control falls back to factor 1
        ' rather than dividing by empty values.
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1
            _YScaleFactor = 1
            Return
        End If
        ' In Font mode the current dimensions are divided by 6 × 13, the size the code treats as
        ' unscaled. A form reporting 7 × 15 gives X ≈ 1.167 and Y ≈ 1.154.
        If Me.ParentForm.AutoScaleMode = AutoScaleMode.Font Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13
            Return
        End If
        ' In Dpi mode the base is 96 on both axes, so a 144 DPI form gives factors of 1.5.
        If Me.ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96
            Return
        End If

        ' Any other AutoScaleMode, such as None or Inherit, means no scaling.
        _XScaleFactor = 1
        _YScaleFactor = 1
    End Sub

    'Positionne les différents composants du controle à partir de l'origine du controle
    Private Sub f_Position_Composants()
        Dim lKey1 As Integer
        Dim lKey2 As Integer

        'Propriétés computées par rapport à l'autoscaling
        lKey1 = CInt(_BoxLeft * _XScaleFactor)
        ' CInt rounds to even at .5, and the -1 sentinel is scaled too. At factor 1.5, BoxLeft -1
        ' becomes CInt(-1.5) = -2, which still feeds the width formulas below.
        lKey2 = CInt(_BoxWidth * _XScaleFactor)

        '//------------------------------------
        '//  Positionne la box
        '//------------------------------------
        With pan_Box
            ' The panel always spans the full height of the control; only its horizontal extent
            ' depends on the properties.
            .Top = 0
            .Height = Me.Height
            If Me.Dock = DockStyle.Fill Then
                If _BoxLeft > -1 Then
                    .Left = lKey1
                Else
                    .Left = 0
                End If
                ' Under Fill the box takes everything right of lKey1. With the -1 sentinel at
                ' factor 1, Left is 0 and Width is Me.Width + 1.
                .Width = Me.Width - lKey1
            Else
                If _BoxLeft > -1 Then
                    .Left = lKey1
                Else
                    .Left = Me.Width - lKey2
                End If
                ' The width is clipped to the control's right edge. Take a 300 px control with
                ' BoxWidth 100. BoxLeft -1 gives Left 200 and Width 100. BoxLeft 250 gives Left
                ' 250 and Width min(100, 50) = 50.
                .Width = Math.Min(lKey2, Me.Width - lKey1)
            End If
        End With

    End Sub

    'dessin du libellé
    Private Sub f_Draw_Label(ByVal g As Graphics)
        'Objet rectangle contenant le texte affiché par le label, et sur lequel on dessine la ligne le cas échéant
        Dim _Brush As SolidBrush
        ' The caption occupies the strip from X 0 up to pan_Box.Left, so f_Position_Composants
        ' must run before this method.
        Dim _TextRectangle As Rectangle = New Rectangle

        ' A disabled control draws its caption in the system grey text colour.
        If Me.Enabled Then
            _Brush = New SolidBrush(Me.ForeColor)
        Else
            _Brush = New SolidBrush(SystemColors.GrayText)
        End If

        With _TextRectangle
            .X = 0
            ' The caption top sits 3 px below the rich text box top, which lines it up with the
            ' box's first line.
            .Y = VsRichTextBox1.Top + 3
            .Width = pan_Box.Left
            .Height = Me.Height
        End With

        'Par sécurité on reconfigure le format du StringFormat
        _LabelFormat.Alignment = _LabelAlignment
        ' Near places the text at the rectangle top, so the underline offset below stays a fixed
        ' distance from the text.
        _LabelFormat.LineAlignment = StringAlignment.Near

        'On écrit le libellé
        g.DrawString(_LabelText, _LabelFont, _Brush, _TextRectangle, _LabelFormat)

        'Calcul des coordonnées de la ligne et dessin
        If _LabelUnderline Then
            Dim _Point1 As Point
            Dim _Point2 As Point
            Dim _Pen As Pen
            ' The underline is drawn 16 px below the rectangle top, unscaled, and runs from 0 to
            ' the panel's left edge.
            _Point1 = New Point(0, _TextRectangle.Y + 16)
            _Point2 = New Point(_TextRectangle.Width, _Point1.Y)
            _Pen = New Pen(_LineColor)
            g.DrawLine(_Pen, _Point1, _Point2)
            _Pen.Dispose()
        End If
        If Not _Brush Is Nothing Then _Brush.Dispose()
    End Sub

    Private Sub f_Modifier_FontStyle(ByVal p_FontStyle As FontStyle)
        ' SelectionFont is Nothing when the selection mixes fonts; no style is then changed.
        If VsRichTextBox1.SelectionFont Is Nothing Then Return
        ' Toggles one style bit while keeping the others. With Bold|Italic selected, Bold is
        ' already set, so Xor leaves Italic; with Italic only, Or adds Bold.
        If (VsRichTextBox1.SelectionFont.Style And p_FontStyle) = p_FontStyle Then
            VsRichTextBox1.SelectionFont = New Font(VsRichTextBox1.SelectionFont.Name, VsRichTextBox1.SelectionFont.Size, VsRichTextBox1.SelectionFont.Style Xor p_FontStyle)
        Else
            VsRichTextBox1.SelectionFont = New Font(VsRichTextBox1.SelectionFont.Name, VsRichTextBox1.SelectionFont.Size, VsRichTextBox1.SelectionFont.Style Or p_FontStyle)
        End If
    End Sub

    Private Sub f_Inserer_Lien()

        Const TypeAttachement As String = "file"
        Dim Chemin As String = ""
        Dim Appel As Integer
        Dim Cadre As New OpenFileDialog

        With Cadre
            .InitialDirectory = System.IO.Directory.GetCurrentDirectory
            .Filter = "All files (*.*)|*.*"
            .FilterIndex = 1
            .RestoreDirectory = False
            .Multiselect = True
            ' The dialog title comes from the Insert Link tooltip, so SetToolTip on btn_InsertLink
            ' also changes this title.
            .Title = btn_InsertLink.ToolTipText

            If .ShowDialog() = DialogResult.OK Then
                If .FileNames.Length > 0 Then

                    For Appel = 0 To .FileNames.GetUpperBound(0)
                        If Appel = 0 Then
                            Chemin = "<" & TypeAttachement & "://" & .FileNames(Appel) & ">"
                        Else
                            Chemin = Chemin & vbCrLf & "<" & TypeAttachement & "://" & .FileNames(Appel) & ">"
                        End If
                    Next
                    f_Inserer_Texte(Chemin)
                End If
            End If

        End With

    End Sub

    Private Sub f_Inserer_Texte(ByVal p_Texte As String)
        Dim TextetoInsert As String

        ' A separating space is added unless the text already ends with a line break, so following
        ' input does not run into the inserted text.
        If p_Texte.EndsWith(vbCrLf) Then
            TextetoInsert = p_Texte
        Else
            TextetoInsert = p_Texte & " "
        End If

        With Me.VsRichTextBox1
            ' Collapsing the selection first makes the text go in at the caret instead of
            ' replacing selected text.
            .SelectionLength = 0
            .SelectedText = TextetoInsert
            ' The caret, left just after the inserted text, is scrolled into view and given focus.
            .SelectionLength = 0
            .ScrollToCaret()
            .Focus()
        End With

    End Sub

#End Region

#Region "Evènements"

#Region "Evènements standard des outils standard"
    ''' <summary>
    ''' Cutting requires edit mode and a non-empty selection.
    ''' </summary>
    Private Sub btn_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cut.Click
        If Not Me._ReadOnly Then
            If Me.VsRichTextBox1.SelectedText.Length > 0 Then
                Me.VsRichTextBox1.Cut()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copy has no read-only check, which matches the ReadOnly setter keeping btn_Copy enabled.
    ''' </summary>
    Private Sub btn_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Copy.Click
        If Me.VsRichTextBox1.SelectedText.Length > 0 Then
            Me.VsRichTextBox1.Copy()
        End If
    End Sub

    Private Sub btn_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Paste.Click
        If Not Me._ReadOnly Then Me.VsRichTextBox1.Paste()
    End Sub

    ''' <summary>
    ''' Clearing SelectedText removes the selection without touching the clipboard, unlike Cut.
    ''' </summary>
    Private Sub btn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click
        If Not Me._ReadOnly Then
            If Me.VsRichTextBox1.SelectedText.Length > 0 Then
                Me.VsRichTextBox1.SelectedText = ""
            End If
        End If
    End Sub

    Private Sub btn_Bold_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Bold.Click
        f_Modifier_FontStyle(FontStyle.Bold)
    End Sub

    Private Sub btn_Italic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Italic.Click
        f_Modifier_FontStyle(FontStyle.Italic)
    End Sub

    Private Sub btn_Underline_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Underline.Click
        f_Modifier_FontStyle(FontStyle.Underline)
    End Sub

    ''' <summary>
    ''' Flips the bullet state of the paragraphs in the selection.
    ''' </summary>
    Private Sub btn_Bullet_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Bullet.Click
        Me.VsRichTextBox1.SelectionBullet = Not Me.VsRichTextBox1.SelectionBullet
    End Sub

    ''' <summary>
    ''' The three style items apply their own Font, so each item's designer font defines what that
    ''' style looks like.
    ''' </summary>
    Private Sub item_StyleX_Click(ByVal sender As Object, ByVal e As EventArgs) Handles item_Style0.Click, item_Style1.Click, item_Style2.Click
        Me.VsRichTextBox1.SelectionFont = CType(sender, ToolStripMenuItem).Font
    End Sub

    ''' <summary>
    ''' No read-only check here; in read-only mode the ReadOnly setter disables the picker with the
    ''' rest of the toolstrip.
    ''' </summary>
    Private Sub btn_backColor_Click(ByVal sender As Object, ByVal color As Color) Handles btn_BackColor.ColorClick
        Me.VsRichTextBox1.SelectionBackColor = color
    End Sub

    Private Sub btn_ForeColor_Click(ByVal sender As Object, ByVal Color As Color) Handles btn_ForeColor.ColorClick
        Me.VsRichTextBox1.SelectionColor = Color
    End Sub

#End Region

#Region "Evènements spécifiques"
    ''' <summary>
    ''' Guarded by _ReadOnly because inserting a reference changes the text.
    ''' </summary>
    Private Sub btn_InsertLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_InsertLink.Click
        If Not Me._ReadOnly Then f_Inserer_Lien()

    End Sub
#End Region

#Region "Evènements du controle et de ses composants"
    'Peinture du label du controle
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        ' The order matters: scale factors feed positioning, and the caption rectangle reads
        ' pan_Box.Left, which positioning sets.
        f_Init_ScaleFactor()
        f_Position_Composants()
        f_Draw_Label(pe.Graphics)
    End Sub

    'Redimensionnement du controle
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Layout is recomputed only in OnPaint, so invalidating is what repositions the box after
        ' a resize.
        Me.Invalidate()
    End Sub

    Private Sub VsRichTextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles VsRichTextBox1.GotFocus
        Me.lbl_ToolBar.Visible = False
        Me.ts_NotePad.Visible = True
        ' Refresh repaints the newly shown toolstrip at once rather than waiting for a later
        ' paint.
        Me.ts_NotePad.Refresh()
    End Sub

    Private Sub VsRichTextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles VsRichTextBox1.LostFocus
        If Not Me._ShowAlwaysToolBar Then
            Me.ts_NotePad.Visible = False
            Me.lbl_ToolBar.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Marking keystrokes handled in read-only mode stops typed characters from reaching the box.
    ''' The method is Overridable, so a subclass can replace it.
    ''' </summary>
    Protected Overridable Sub VsRichTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles VsRichTextBox1.KeyPress
        If Me._ReadOnly Then
            e.Handled = True
            Return
        End If
    End Sub
#End Region

#End Region

End Class
