' A composite control that paints a label on the left, hosts an inner combo box (ComboBox1) and
' draws optional left and right image buttons that raise LeftButtonClick and RightButtonClick. All
' layout happens in OnPaint, in a fixed order: it computes the scale factor from the parent form,
' loads icons when _ImageLoaded is false, places the box, then sizes the label to the space left
' of it and draws the buttons. Most list, data and selection properties pass straight through to
' ComboBox1, while a Hashtable lets callers attach a key to each item and select by key. Inner
' combo events are re-raised with this control as sender. Setters that change appearance call
' Invalidate so the next paint lays the control out again.
Imports System.ComponentModel
Public Class VSComboBox

    Private _ColorMan As VSColorManager
#Region "private members"
    ''' <summary>
    ''' -1 means the box is right-aligned by f_DrawComboBox. Zero or more is a fixed left edge in
    ''' pixels, which is not scaled.
    ''' </summary>
    Private _BoxLeft As Int32 = -1
    ''' <summary>
    ''' Unscaled width of the box. f_DrawComboBox multiplies it by _XScaleFactor on every paint, so
    ''' 100 at a factor of 1.25 gives 125 pixels.
    ''' </summary>
    Private _BoxWidth As Int32 = 100

    Private _LabelText As String = ""
    Private _LabelAlignment As StringAlignment
    Private _LabelFormat As StringFormat
    Private _LabelUnderline As Boolean = True
    Private _LabelFont As Font
    Private _LineColor As Color

    Private _ImageList As ImageList
    ''' <summary>
    ''' Cleared by every button and image property setter and by an image list handle rebuild, so
    ''' the next OnPaint runs f_LoadIcons again. f_LoadIcons sets it back to True.
    ''' </summary>
    Private _ImageLoaded As Boolean = False
    Private _LbtnImage As Image
    Private _RbtnImage As Image
    Private _LbtnVisible As Boolean = False
    Private _RbtnVisible As Boolean = False
    Private _LbtnEnabled As Boolean = True
    Private _RbtnEnabled As Boolean = True
    Private _LbtnBounds As Rectangle
    Private _RbtnBounds As Rectangle

    ''' <summary>
    ''' Press state kept between OnMouseDown and OnMouseUp. While it is set, f_DrawButtons paints
    ''' the pushed highlight under the button image.
    ''' </summary>
    Private _LbtnClic As Boolean = False
    Private _RbtnClic As Boolean = False
    ''' <summary>
    ''' Index captured each time the inner combo gets focus, exposed through OriginalSelectedIndex.
    ''' </summary>
    Private _OriginalSelectedIndex As Int32 = 0
    Private _BoxBackColor As Color
    Private _BoxForeColor As Color
    Private _BoxRoBackColor As Color
    Private _BoxRoForeColor As Color
    Private _ReadOnly As Boolean = False

    ''' <summary>
    ''' Maps each list item (the hash key) to the caller's key (the hash value), filled by AddKey
    ''' and read by SelectedKey.
    ''' </summary>
    Private _ColKey As Hashtable

    ''' <summary>
    ''' Ratio between the parent form's current auto-scale dimensions and the base ones, recomputed
    ''' by f_Init_ScaleFactor on every paint and by SetNewWidth.
    ''' </summary>
    Private _XScaleFactor As Single = 1
    Private _YScaleFactor As Single = 1

    ''' <summary>
    ''' Holds only the most recent binding made by BindData, so f_Liberer_Ressources detaches the
    ''' Format handler from that one alone.
    ''' </summary>
    Private _BindData As Binding

    Private _DropDownAutoSize As Boolean
#End Region

    Public Sub New()
        MyBase.New()

        ' Written through the property before InitializeComponent, so the flag is already False
        ' when the designer-generated setup runs.
        Me.DropDownAutoSize = False

        InitializeComponent()

        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Disposes the colour manager and unhooks OnBindingFormat from the last binding that BindData
    ''' created.
    ''' </summary>
    Private Sub f_Liberer_Ressources()
        If Not _ColorMan Is Nothing Then _ColorMan.Dispose()
        If Not _BindData Is Nothing Then RemoveHandler _BindData.Format, AddressOf Me.OnBindingFormat
    End Sub

#Region " Méthodes privées "
    ''' <summary>
    ''' For Font scaling the current dimensions are divided by 6 and 13, so 7 by 15 gives factors of
    ''' about 1.167 and 1.154. For Dpi scaling they are divided by 96, so 120 gives 1.25. With no
    ''' parent form, empty dimensions or any other mode, both factors are 1.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()
        If Me.ParentForm Is Nothing OrElse Me.ParentForm.CurrentAutoScaleDimensions.IsEmpty = True Then
            _XScaleFactor = 1
            _YScaleFactor = 1
        ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Font Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 6.0F
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 13.0F
        ElseIf Me.ParentForm.AutoScaleMode = Windows.Forms.AutoScaleMode.Dpi Then
            _XScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Width / 96.0F
            _YScaleFactor = Me.ParentForm.CurrentAutoScaleDimensions.Height / 96.0F
        Else
            _XScaleFactor = 1
            _YScaleFactor = 1
        End If
    End Sub

    ''' <summary>
    ''' Supplies default button images from the resImages resources only when a button is visible
    ''' and has no image yet. A hidden button's image is set to Nothing, including one assigned
    ''' through LbtnImage or RbtnImage.
    ''' </summary>
    Private Sub f_LoadIcons()
        Dim rm As Resources.ResourceManager = Nothing
        Dim m_Icon As System.Drawing.Icon

        If _LbtnVisible Then
            If _LbtnImage Is Nothing Then
                ' The left default is stored as an icon and converted to a bitmap. A missing
                ' resource leaves the image Nothing, and f_DrawButtons then draws a plain
                ' rectangle instead.
                rm = New Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                m_Icon = CType(rm.GetObject("LeftButtonIcon"), System.Drawing.Icon)

                If m_Icon Is Nothing Then
                    _LbtnImage = Nothing
                Else
                    _LbtnImage = m_Icon.ToBitmap
                End If
            End If
        Else
            _LbtnImage = Nothing
        End If

        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                ' The resource manager is created once and shared when both buttons need a default
                ' image.
                If rm Is Nothing Then
                    rm = New Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                End If
                _RbtnImage = CType(rm.GetObject("picker"), System.Drawing.Image)
            End If
        Else
            _RbtnImage = Nothing
        End If

        _ImageLoaded = True
    End Sub

    Private Sub f_DrawComboBox()
        ' The product is converted to Int32 on assignment, so 100 × 1.167 gives 117.
        Dim m_Width As Int32 = CSng(_BoxWidth * _XScaleFactor)

        With ComboBox1
            .Top = 0
            .Width = m_Width
            .Font = Me.Font

            ' When right-aligned, the box sits against the right edge, or 3 pixels left of the
            ' right button. For example, a control width of 300, a box width of 125 and a 16-pixel
            ' button give Left = 300 - 125 - 16 - 3 = 156. OnPaint calls this before
            ' f_SetButtonsBounds, so _RbtnBounds here holds the value from the previous paint.
            If _BoxLeft > -1 Then
                .Left = _BoxLeft
            Else
                If _RbtnVisible Then
                    .Left = Me.Width - m_Width - _RbtnBounds.Width - 3
                Else
                    .Left = Me.Width - m_Width
                End If
            End If
        End With
    End Sub

    Private Sub f_DrawLabel(ByVal g As Graphics)
        Dim m_Brush As SolidBrush
        Dim m_LblRect As New Rectangle

        ' A disabled control, which includes ReadOnly mode, draws its label in GrayText.
        If Me.Enabled = True Then
            m_Brush = New SolidBrush(Me.ForeColor)
        Else
            m_Brush = New SolidBrush(SystemColors.GrayText)
        End If

        m_LblRect.X = 0
        m_LblRect.Y = 0

        If _LbtnVisible Then
            ' The label rectangle ends at the box's left edge, minus the left button width and a
            ' 3-pixel gap when that button shows. This is why OnPaint must place ComboBox1 before
            ' drawing the label.
            m_LblRect.Width = ComboBox1.Left - _LbtnBounds.Width - 3
        Else
            m_LblRect.Width = ComboBox1.Left
        End If
        m_LblRect.Height = Me.Height

        ' The shared StringFormat takes the current LabelAlignment on every paint, so changing
        ' LabelAlignment only needs a repaint.
        _LabelFormat.Alignment = _LabelAlignment

        g.DrawString(_LabelText, _LabelFont, m_Brush, m_LblRect, _LabelFormat)

        If _LabelUnderline Then
            ' The underline runs along the bottom pixel row, from x 0 to the label width, not
            ' under the box.
            Dim m_P1 As New Point(0, Me.Height - 1)
            Dim m_P2 As New Point(m_LblRect.Width, Me.Height - 1)

            Dim m_Pen = New System.Drawing.Pen(_LineColor)

            g.DrawLine(m_Pen, m_P1, m_P2)
            m_Pen.Dispose()
        End If

        m_Brush.Dispose()
    End Sub

    Private Sub f_DrawButtons(ByVal g As Graphics)
        Dim m_Pen As Pen

        If _LbtnVisible Then
            ' A visible button with no image is drawn as a black outline of its bounds.
            If _LbtnImage Is Nothing Then
                m_Pen = New Pen(Color.Black, 1)

                g.DrawRectangle(m_Pen, _LbtnBounds)
                m_Pen.Dispose()
            Else
                ' The pushed highlight is painted first so the image lands on top of it. A
                ' disabled button is drawn through DrawImageDisabled over the control's BackColor.
                If _LbtnClic Then _ColorMan.DrawButtonHighlight(g, _LbtnBounds, False, VSColorManager.HighlightMode.Pushed)
                If _LbtnEnabled Then
                    g.DrawImage(_LbtnImage, _LbtnBounds)
                Else
                    _ColorMan.DrawImageDisabled(g, _LbtnImage, _LbtnBounds, Me.BackColor)
                End If
            End If
        End If

        If _RbtnVisible Then
            If _RbtnImage Is Nothing Then
                m_Pen = New Pen(Color.Black, 1)

                g.DrawRectangle(m_Pen, _RbtnBounds)
                m_Pen.Dispose()
            Else
                If _RbtnClic Then _ColorMan.DrawButtonHighlight(g, _RbtnBounds, False, VSColorManager.HighlightMode.Pushed)
                If _RbtnEnabled Then
                    g.DrawImage(_RbtnImage, _RbtnBounds)
                Else
                    _ColorMan.DrawImageDisabled(g, _RbtnImage, _RbtnBounds, Me.BackColor)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The popup's top-left corner is aligned with the button's top-left corner in screen
    ''' coordinates. It is pulled back when it would pass WorkingArea.Right or WorkingArea.Bottom.
    ''' For example, a button at screen X 1800 with a popup 300 wide and a working width of 1920
    ''' gives X = 1620. A popup larger than the area yields a negative coordinate.
    ''' </summary>
    Public Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As Point
        ' The button bounds are in client coordinates and are converted to screen coordinates to
        ' compare with the work area of the primary display.
        Dim m_BtnBounds As Rectangle = Me.RectangleToScreen(BtnBounds)
        Dim m_WorkingArea As Rectangle = SystemInformation.WorkingArea

        f_Calculer_PopUp_Location = New Point

        ' Only the right and bottom edges are checked. A button near the left or top edge is never
        ' pushed inward.
        If m_BtnBounds.Left + FormSize.Width > m_WorkingArea.Right Then
            f_Calculer_PopUp_Location.X = m_WorkingArea.Right - FormSize.Width
        Else
            f_Calculer_PopUp_Location.X = m_BtnBounds.Left
        End If

        ' For example, a button top of 1000, a popup height of 200 and a work-area bottom of 1040
        ' give Y = 840.
        If m_BtnBounds.Top + FormSize.Height > m_WorkingArea.Bottom Then
            f_Calculer_PopUp_Location.Y = m_WorkingArea.Bottom - FormSize.Height
        Else
            f_Calculer_PopUp_Location.Y = m_BtnBounds.Top
        End If
    End Function
#End Region

#Region " Properties "
    <Description("Indique si la liste déroulante se redimensionne automatiquement pour s'ajuster à son contenu."), _
    DefaultValue(False), Category("Comportement")>
    Public Property DropDownAutoSize() As Boolean
        Get
            ' Only read by the DropDown handler, which measures the items when this is True.
            Return _DropDownAutoSize
        End Get
        Set(ByVal Value As Boolean)
            _DropDownAutoSize = Value
        End Set
    End Property

    <Description("Hauteur de la liste déroulante."), _
    DefaultValue(False), Category("Comportement")>
    Public Property DropDownHeight() As Integer
        Get
            Return CInt(ComboBox1.DropDownHeight)
        End Get
        Set(ByVal Value As Integer)
            ComboBox1.DropDownHeight = Value
        End Set
    End Property

    <Description("Largeur de la liste déroulante."), _
    DefaultValue(False), Category("Comportement")>
    Public Property DropDownWidth() As Integer
        Get
            Return CInt(ComboBox1.DropDownWidth)
        End Get
        Set(ByVal Value As Integer)
            ComboBox1.DropDownWidth = Value
        End Set
    End Property

    <Description("Style de la liste déroulante."), _
    DefaultValue(False), Category("Comportement")>
    Public Property DropDownStyle() As ComboBoxStyle
        Get
            Return CType(ComboBox1.DropDownStyle, ComboBoxStyle)
        End Get
        Set(ByVal Value As ComboBoxStyle)
            ComboBox1.DropDownStyle = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property SelectedDisplayMember() As Object
        Get
            If DataSource Is Nothing Then Return Nothing
            If DisplayMember.Length = CInt(0) Then Return Nothing
            ' Reads the DisplayMember column of the DataTable row at the same position as the
            ' combo's SelectedIndex. It returns Nothing when there is no data source or the member
            ' name is empty.
            Return CType(DataSource, DataTable).Rows(ComboBox1.SelectedIndex)(DisplayMember)
        End Get
    End Property

    <Browsable(False), _
    Bindable(True)>
    Public ReadOnly Property SelectedValueMember() As Object
        Get
            If DataSource Is Nothing Then Return Nothing
            If ValueMember.Length = CInt(0) Then Return Nothing
            ' Same lookup as SelectedDisplayMember, but for the ValueMember column.
            Return CType(DataSource, DataTable).Rows(ComboBox1.SelectedIndex)(ValueMember)
        End Get
    End Property

    <Browsable(False), _
    Bindable(True), _
    DefaultValue(GetType(Object), Nothing)>
    Public Property SelectedValue() As Object
        Get
            Return ComboBox1.SelectedValue
        End Get
        Set(ByVal value As Object)
            ComboBox1.SelectedValue = value
        End Set
    End Property

    <Browsable(False), _
    DefaultValue(CInt(-1))>
    Public Property SelectedIndex() As Int32
        Get
            Return ComboBox1.SelectedIndex
        End Get
        Set(ByVal Value As Int32)
            ComboBox1.SelectedIndex = Value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property SelectedItem() As Object
        Get
            Return ComboBox1.SelectedItem
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property Items() As ComboBox.ObjectCollection
        Get
            Return ComboBox1.Items
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OriginalSelectedIndex() As Int32
        Get
            ' Set in ComboBox1_GotFocus, so callers can compare the current selection with the one
            ' that was showing when the user entered the box.
            Return _OriginalSelectedIndex
        End Get
    End Property

    <DefaultValue(""), _
    Description("Texte du libellé devant la boite de saisie de la valeur."), _
    Localizable(True), _
    Category("Libellé")>
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Me.Invalidate()
        End Set
    End Property

    <Description("Alignement horizontal du libellé."), _
    Category("Libellé"), _
    DefaultValue(GetType(StringAlignment), "Near")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _LabelAlignment = Value
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(""), _
    Description("Fonte du libellé."), _
    Category("Libellé")>
    Public Property LabelFont() As Font
        Get
            Return _LabelFont
        End Get
        Set(ByVal Value As Font)
            _LabelFont = Value
            Me.Invalidate()
        End Set
    End Property

#Region " Couleurs "
    <Description("Indique la couleur d'arrière-plan de la boite de saisie."), _
    Category("Couleurs"), _
    DefaultValue(GetType(Color), "Window")>
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxBackColor = Value
            ' Both colour pairs are stored, but only the pair matching the current ReadOnly state
            ' reaches ComboBox1. The ReadOnly setter swaps in the other pair.
            If Not _ReadOnly Then ComboBox1.BackColor = Value
        End Set
    End Property

    <Description("Indique la couleur du texte de la valeur dans la boite de saisie."), _
    Category("Couleurs"), _
    DefaultValue(GetType(Color), "WindowText")>
    Public Property BoxForeColor() As Color
        Get
            Return _BoxForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxForeColor = Value
            If Not _ReadOnly Then ComboBox1.ForeColor = Value
        End Set
    End Property

    <Description("Indique la couleur d'arrière-plan de la boite de saisie lorsque le controle est en lecture seule."), _
    Category("Couleurs"), _
    DefaultValue(GetType(Color), "LemonChiffon")>
    Public Property BoxRoBackColor() As Color
        Get
            Return _BoxRoBackColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoBackColor = Value
            ' Applied immediately only while read-only. Otherwise it is kept until ReadOnly is set
            ' to True.
            If _ReadOnly Then ComboBox1.BackColor = Value
        End Set
    End Property

    <Description("Indique la couleur du texte de la valeur dans la boite de saisie lorsque le controle est en lecture seule."), _
    Category("Couleurs"), _
    DefaultValue(GetType(Color), "Black")>
    Public Property BoxRoForeColor() As Color
        Get
            Return _BoxRoForeColor
        End Get
        Set(ByVal Value As Color)
            _BoxRoForeColor = Value
            If _ReadOnly Then ComboBox1.ForeColor = Value
        End Set
    End Property
#End Region

    <DefaultValue(CInt(-1)), _
    Description("Position gauche de la partie 'boite' du controle."), _
    Category("Box")>
    Public Property BoxLeft() As Int32
        Get
            Return _BoxLeft
        End Get
        Set(ByVal Value As Int32)
            _BoxLeft = Value
            Me.Invalidate()
        End Set
    End Property

    <Description("Largeur de la partie 'combo' du controle."), _
    Localizable(True), _
    DefaultValue(CInt(100)), _
    Category("Box")>
    Public Property BoxWidth() As Int32
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Int32)
            _BoxWidth = Value
            Me.Invalidate()
        End Set
    End Property

    <Description("indique si le combobox est en lecture seule."), _
    DefaultValue(False), _
    Category("Box")>
    Public Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnly = Value
            ' Read-only disables the whole control, so the buttons stop responding and the label
            ' turns grey, and it also removes the Selectable style.
            Me.Enabled = Not (Value)
            Me.SetStyle(ControlStyles.Selectable, Not (Value))

            ' Swaps the box colours to the pair stored for the new mode.
            If Value Then
                ComboBox1.BackColor = _BoxRoBackColor
                ComboBox1.ForeColor = _BoxRoForeColor
            Else
                ComboBox1.BackColor = _BoxBackColor
                ComboBox1.ForeColor = _BoxForeColor
            End If
        End Set
    End Property

    <Description("Indique la couleur de la ligne sous le libellé."), _
    Category("Couleurs"), _
    DefaultValue(GetType(Color), "Window")>
    Public Property LineColor() As Color
        Get
            Return _LineColor
        End Get
        Set(ByVal Value As Color)
            _LineColor = Value
            Invalidate()
        End Set
    End Property


    <DefaultValue(True), _
    Description("Indique si le libellé doit être souligné."), _
    Category("Libellé")>
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Me.Invalidate()
        End Set
    End Property

    <Description("Le nombre maximal d'entrées à afficher dans la liste déroulante."), _
    DefaultValue(CInt(8)), _
    Category("Box")>
    Public Property MaxDropDownItems() As Int32
        Get
            Return ComboBox1.MaxDropDownItems
        End Get
        Set(ByVal Value As Int32)
            ComboBox1.MaxDropDownItems = Value
        End Set
    End Property

    <Description("Indique si une image doit être dessinée devant chaque élément."), _
    Category("Box"), _
    DefaultValue(False)>
    Public Property ImageItemVisible() As Boolean
        Get
            Return ComboBox1.ImageItemVisible
        End Get
        Set(ByVal Value As Boolean)
            ComboBox1.ImageItemVisible = Value
            Me.Invalidate()
        End Set
    End Property

    <Description("Indique le texte forcé de l'élément dont ValueMember='0'."), _
    DefaultValue(""), _
    Localizable(True), _
    Category("Box")>
    Public Property Item0Text() As String
        Get
            Return ComboBox1.Item0Text
        End Get
        Set(ByVal Value As String)
            ComboBox1.Item0Text = Value
        End Set
    End Property

    <Description("Indique la couleur du texte de l'élément dont ValueMember='0'."), _
    Category("Box"), _
    DefaultValue("")>
    Public Property Item0ForeColor() As Color
        Get
            Return ComboBox1.Item0ForeColor
        End Get
        Set(ByVal Value As Color)
            ComboBox1.Item0ForeColor = Value
        End Set
    End Property

    <Description("Le contrôle ImageList associé."), _
    Category("Box")>
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal Value As ImageList)
            ' The handler is removed from the old list before replacing it, so a list no longer
            ' assigned can't keep invalidating this control.
            If Not _ImageList Is Nothing Then
                RemoveHandler _ImageList.RecreateHandle, AddressOf Me.OnImageListHandleRecreated
            End If

            _ImageList = Value
            ' The same list is passed to ComboBox1 for its item images. This control only listens
            ' for handle rebuilds so it can reload and repaint.
            ComboBox1.ImageList = Value

            If Not _ImageList Is Nothing Then
                AddHandler _ImageList.RecreateHandle, AddressOf Me.OnImageListHandleRecreated
            End If
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(System.Drawing.Image), "nothing"), _
    Category("Boutons"), _
    Description("Image du bouton gauche.")>
    Public Property LbtnImage() As System.Drawing.Image
        Get
            Return _LbtnImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _LbtnImage = Value
            ' Clearing the flag makes the next paint call f_LoadIcons. That only replaces a
            ' Nothing image, so an assigned image is kept while the button is visible.
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(System.Drawing.Image), "nothing"), _
    Description("Image du bouton droit."), _
    Category("Boutons")>
    Public Property RbtnImage() As System.Drawing.Image
        Get
            Return _RbtnImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            _RbtnImage = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(False), _
    Description("Indique si le bouton gauche doit etre visible."), _
    Category("Boutons")>
    Public Property LbtnButtonVisible() As Boolean
        Get
            Return _LbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            ' Showing a button makes the next f_LoadIcons supply a default image if none is set.
            ' Hiding it discards the image.
            _LbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(False), _
    Description("Indique si le bouton droit doit etre visible."), _
    Category("Boutons")>
    Public Property RbtnButtonVisible() As Boolean
        Get
            Return _RbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            _RbtnVisible = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(True), _
    Description("Indique si le bouton gauche doit etre Enabled."), _
    Category("Boutons")>
    Public Property LbtnButtonEnabled() As Boolean
        Get
            Return _LbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _LbtnEnabled = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(True), _
    Description("Indique si le bouton droit doit etre Enabled."), _
    Category("Boutons")>
    Public Property RbtnButtonEnabled() As Boolean
        Get
            Return _RbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RbtnEnabled = Value
            _ImageLoaded = False
            Me.Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Object), Nothing), _
    TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design"), _
    Description("La source de données que le controle utilisera pour charger la liste déroulante."), _
    Category("Données")>
    Public Property DataSource() As Object
        Get
            Return ComboBox1.DataSource
        End Get
        Set(ByVal Value As Object)
            ComboBox1.DataSource = Value
        End Set
    End Property

    <Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", _
    GetType(Drawing.Design.UITypeEditor)), _
    Description("La colonne que le controle affichera dans la liste déroulante."), _
    DefaultValue(""), _
    Category("Données")>
    Public Property DisplayMember() As String
        Get
            Return ComboBox1.DisplayMember
        End Get
        Set(ByVal Value As String)
            ComboBox1.DisplayMember = Value
        End Set
    End Property

    <Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", _
    GetType(Drawing.Design.UITypeEditor)), _
    Description("La colonne que le controle utilisera pour lier la liste déroulante avec le contexte de données du formulaire."), _
    DefaultValue(""), _
    Category("Données")>
    Public Property ValueMember() As String
        Get
            Return ComboBox1.ValueMember
        End Get
        Set(ByVal Value As String)
            ComboBox1.ValueMember = Value
        End Set
    End Property
#End Region

    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        ' Binds this control's SelectedValue to DataMember of the given source. The Format handler
        ' turns a database null into -1 for Int32 targets.
        _BindData = New Binding("SelectedValue", DataSource, DataMember)
        Me.DataBindings.Add(_BindData)
        AddHandler _BindData.Format, AddressOf Me.OnBindingFormat
    End Sub

    Public Function Get_LeftPopUp_Location(ByVal FormSize As Size) As Point
        ' The popup anchors on the left button's bounds from the last paint.
        Return f_Calculer_PopUp_Location(FormSize, _LbtnBounds)
    End Function

    Public Function Get_RightPopUp_Location(ByVal FormSize As Size) As Point
        Return f_Calculer_PopUp_Location(FormSize, _RbtnBounds)
    End Function

    ''' <summary>
    ''' Linear search comparing the string form of each item. It returns the first matching index,
    ''' or -1 when nothing matches or the list is empty.
    ''' </summary>
    Public Function GetIndexOf(ByVal Item As String) As Int32
        GetIndexOf = -1

        For i As Int32 = 0 To ComboBox1.Items.Count - 1
            If CStr(ComboBox1.Items(i)) = Item Then
                GetIndexOf = i
                Exit For
            End If
        Next i
    End Function

    <DefaultValue("-1"), _
    Browsable(False)> _
    Public Property SelectedKey() As String
        Get
            ' "-1" is returned when no key was ever added, or when the lookup throws, as it does
            ' when nothing is selected and SelectedItem is Nothing.
            Dim _Retour As String = "-1"

            If Not _ColKey Is Nothing Then
                Try
                    _Retour = CStr(_ColKey.Item(ComboBox1.SelectedItem))
                Catch
                    _Retour = "-1"
                End Try
            End If

            Return _Retour
        End Get
        Set(ByVal Value As String)
            ' Scans the map for the entry whose key equals Value and selects its item. AddKey
            ' never records a key twice, so at most one entry matches. With no match the selection
            ' is left as it was.
            Dim _Enum As IDictionaryEnumerator

            If Not _ColKey Is Nothing Then
                _Enum = _ColKey.GetEnumerator

                While _Enum.MoveNext
                    If _Enum.Value = Value Then
                        ComboBox1.SelectedItem = _Enum.Key
                        Exit While
                    End If
                End While
            End If
        End Set
    End Property

    Public Sub ClearKeys()
        ' Items and keys are cleared together so the map never refers to items no longer in the
        ' list.
        ComboBox1.Items.Clear()
        If Not _ColKey Is Nothing Then _ColKey.Clear()
    End Sub

    Public Function AddKey(ByVal Item As Object, ByVal Key As Object) As Object

        If _ColKey Is Nothing Then
            _ColKey = New Hashtable
        End If

        ' The item is always added to the list, and the index from Items.Add is returned.
        AddKey = ComboBox1.Items.Add(Item)

        ' The mapping is recorded only when neither the item nor the key is already present. A
        ' duplicate item or key is therefore listed without a key of its own, and SelectedKey
        ' can't reach it.
        If Not _ColKey.ContainsKey(Item) And Not _ColKey.ContainsValue(Key) Then
            _ColKey.Add(Item, Key)
        End If
    End Function

    Public Sub SetNewWidth(ByVal p_Width As Int32)
        f_Init_ScaleFactor()

        ' Scales a width given in base units, so 200 at a factor of 1.25 sets Width to 250.
        Me.Width = CInt(p_Width * _XScaleFactor)
    End Sub

#Region " Evènements "
#Region " Déclarations d'évènements "
    Public Event LeftButtonClick As EventHandler
    Public Event RightButtonClick As EventHandler
    ''' <summary>
    ''' These Shadows events hide the base control's events of the same name. Listeners receive them
    ''' re-raised from ComboBox1 with this control as sender.
    ''' </summary>
    Public Shadows Event SelectedIndexChanged As EventHandler
    Public Shadows Event Validating As ComponentModel.CancelEventHandler
    Public Shadows Event Validated As EventHandler
    Public Shadows Event GotFocus As EventHandler
#End Region

    Private Sub ComboBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.GotFocus
        ' Recorded before the event is raised, so GotFocus handlers can already read
        ' OriginalSelectedIndex.
        _OriginalSelectedIndex = ComboBox1.SelectedIndex
        RaiseEvent GotFocus(Me, e)
    End Sub

    Private Sub ComboBox1_Validating(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles ComboBox1.Validating
        RaiseEvent Validating(Me, e)
    End Sub

    Private Sub ComboBox1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.Validated
        RaiseEvent Validated(Me, e)
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            ' After a selection, focus moves to the next tab stop of the parent form, going
            ' forward into nested containers and wrapping at the end. Any exception from this is
            ' swallowed so the event below is still raised, after focus has moved.
            If Not Me.Parent Is Nothing Then
                Me.ParentForm.SelectNextControl(Me, True, True, True, True)
                Me.ParentForm.ActiveControl.Focus()
            End If
        Catch
        End Try

        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

    Private Sub ComboBox1_DropDown(sender As Object, e As EventArgs) Handles ComboBox1.DropDown
        Dim _Graph As Graphics
        Dim _Enum As IEnumerator
        Dim _Size As Single
        Dim _Width As Single

        ' Runs only when DropDownAutoSize is set, and then sets the drop-down width to the widest
        ' item text measured in the combo's font. For example, a widest item of 123.6 pixels gives
        ' 124.
        If Not _DropDownAutoSize Then Exit Sub
        _Graph = ComboBox1.CreateGraphics()
        _Enum = ComboBox1.Items.GetEnumerator
        Try
            Do While _Enum.MoveNext
                _Width = _Graph.MeasureString(_Enum.Current.ToString, ComboBox1.Font).Width
                If _Size < _Width Then _Size = _Width
            Loop
            ' With no items the measured width stays 0. An exception while measuring or assigning
            ' is swallowed, and the width stays as it was.
            ComboBox1.DropDownWidth = CInt(_Size)
        Catch
        Finally
            ' The Graphics object is disposed whether measuring succeeds or not.
            _Graph.Dispose()
        End Try

    End Sub
#End Region

    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A rebuilt image list handle forces the icons to be reloaded and the control repainted.
        _ImageLoaded = False
        Me.Invalidate()
    End Sub

#Region " Implémentations de méthodes héritées "
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        ' The scale factor must be current before f_DrawComboBox uses it. The box is placed before
        ' the label because the label width depends on ComboBox1.Left. The button bounds are set
        ' before the buttons are drawn.
        f_Init_ScaleFactor()

        If Not _ImageLoaded Then f_LoadIcons()
        ' The inner combo always takes the full height of this control.
        ComboBox1.Height = Me.Height

        f_DrawComboBox()
        f_DrawLabel(pe.Graphics)
        f_SetButtonsBounds()
        f_DrawButtons(pe.Graphics)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Layout happens only in OnPaint, so a resize just requests a repaint.
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseDown(e)
        ' Button presses are ignored in the designer.
        If Me.DesignMode Then Exit Sub

        ' The left button is tested first. Only an enabled button records a press, and only its
        ' own rectangle is repainted to show the pushed state.
        If _LbtnBounds.Contains(e.X, e.Y) AndAlso _LbtnEnabled Then
            _LbtnClic = True
            Me.Invalidate(_LbtnBounds)
            Exit Sub
        End If

        If _RbtnBounds.Contains(e.X, e.Y) AndAlso _RbtnEnabled Then
            _RbtnClic = True
            Me.Invalidate(_RbtnBounds)
            Exit Sub
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseUp(e)
        If Me.DesignMode Then Exit Sub

        ' The click is raised on any release after a press on the button, even when the pointer
        ' has moved off it. Only one button can hold a press at a time.
        If _LbtnClic Then
            _LbtnClic = False
            Me.Invalidate(_LbtnBounds)
            RaiseEvent LeftButtonClick(Me, New System.EventArgs)
        ElseIf _RbtnClic Then
            _RbtnClic = False
            Me.Invalidate(_RbtnBounds)
            RaiseEvent RightButtonClick(Me, New System.EventArgs)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseMove(e)
        ' Only a visible, enabled left button shows the hand cursor. Everywhere else, including
        ' over the right button, the default cursor is set.
        If _LbtnVisible AndAlso _LbtnEnabled AndAlso _LbtnBounds.Contains(e.X, e.Y) Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub
#End Region

    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Only conversions to Int32 are touched. A database null becomes -1, and all other values
        ' and target types pass through unchanged.
        If Not cevent.DesiredType Is GetType(Int32) Then Return
        If IsDBNull(cevent.Value) Then cevent.Value = -1
    End Sub
End Class
