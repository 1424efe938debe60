' A user control that pairs an inner CheckBox1 with a label it paints itself, an optional
' underline, a dotted focus frame and an optional right-hand button that raises RightButtonClick.
' Property setters only store a field and call Invalidate, so all drawing happens in OnPaint.
' OnPaint reloads the button image when _ImageLoaded is False, then sizes the check box, draws the
' label and draws the button. A press is recorded in OnMouseDown and completed in OnMouseUp, where
' a label press flips the check state. BindData ties Checked to a data source and converts values
' both ways.
Imports System.ComponentModel

Public Class VSCheckBox

    ''' <summary>
    ''' Draws the pushed and disabled looks of the right button; disposed in f_Liberer_Ressources.
    ''' </summary>
    Dim _ColorMan As VSColorManager
    Dim _LabelText As String = ""
    Dim _LabelAlignment As StringAlignment
    Dim _LabelFormat As StringFormat
    Dim _LabelUnderline As Boolean = True
    ''' <summary>
    ''' Area the label text is drawn in; also used for hit-testing the mouse, so drawing and
    ''' clicking use the same rectangle.
    ''' </summary>
    Dim _LabelBounds As Rectangle
    ''' <summary>
    ''' Pending-press flags: OnMouseDown sets them and OnMouseUp clears them, acting only if the
    ''' press is still pending.
    ''' </summary>
    Dim _LabelClic As Boolean = False
    Dim _ImageList As ImageList
    ''' <summary>
    ''' False forces f_LoadIcons on the next paint; every setter that can change the button image
    ''' resets it.
    ''' </summary>
    Dim _ImageLoaded As Boolean = False
    ''' <summary>
    ''' -1 means the button uses the icon from the assembly resources instead of an ImageList entry.
    ''' </summary>
    Dim _RbtnImageIndex As Integer = -1
    Dim _RbtnImage As Image
    Dim _RbtnVisible As Boolean = False
    Dim _RbtnEnabled As Boolean = True
    Dim _RbtnBounds As Rectangle
    Dim _RbtnClic As Boolean = False
    Dim _LineColor As Color
    Dim _IsSelected As Boolean = False
    Dim _RoForeColor As Color
    Dim _ReadOnly As Boolean = False
    ''' <summary>
    ''' Ratios set by f_Init_ScaleFactor, 1.0 when the parent form gives no usable scaling.
    ''' </summary>
    Dim _XScaleFactor As Single = 1.0F
    Dim _YScaleFactor As Single = 1.0F
    Dim _blnLabelAutosize As Boolean = False
    Dim _CheckBoxHPosition As ContentAlignment
    'Data Binding
    Dim _BindData As Binding

    Public Sub New()
        MyBase.New()
        'This is required by the Windows Form Designer.
        InitializeComponent()
        InitializeProperties()
    End Sub

    ''' <summary>
    ''' Disposes the color manager and detaches the binding handlers added in BindData.
    ''' </summary>
    Private Sub f_Liberer_Ressources()
        If Not _ColorMan Is Nothing Then _ColorMan.Dispose()
        If Not _BindData Is Nothing Then
            RemoveHandler _BindData.Format, AddressOf OnBindingFormat
            RemoveHandler _BindData.Parse, AddressOf OnBindingParse
        End If
    End Sub
    ''' <summary>
    ''' Font mode divides by the 6 x 13 base font cell and Dpi mode divides by 96. For example, Font
    ''' mode with dimensions 7 x 15 gives X = 7 / 6 ≈ 1.167 and Y = 15 / 13 ≈ 1.154. Dpi mode at 120
    ''' gives 1.25 on both axes.
    ''' </summary>
    Private Sub f_Init_ScaleFactor()

        'Synchronise le facteur d'echelle
        If ParentForm Is Nothing OrElse ParentForm.CurrentAutoScaleDimensions.IsEmpty Then
            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!
        ElseIf ParentForm.AutoScaleMode = AutoScaleMode.Font Then
            _XScaleFactor = ParentForm.CurrentAutoScaleDimensions.Width / 6.0!
            _YScaleFactor = ParentForm.CurrentAutoScaleDimensions.Height / 13.0!
        ElseIf ParentForm.AutoScaleMode = AutoScaleMode.Dpi Then
            _XScaleFactor = ParentForm.CurrentAutoScaleDimensions.Width / 96.0!
            _YScaleFactor = ParentForm.CurrentAutoScaleDimensions.Height / 96.0!
        Else
            _XScaleFactor = 1.0!
            _YScaleFactor = 1.0!
        End If
    End Sub

    Private Sub f_LoadIcons()
        'Charge les icones
        Dim linfo As System.Drawing.Icon
        Dim lresMan As System.Resources.ResourceManager

        ' The previous image is released before a new one is chosen, so repeated reloads do not
        ' keep old bitmaps.
        If Not _RbtnImage Is Nothing Then _RbtnImage.Dispose()
        If _RbtnVisible Then
            ' With no ImageList, or with index -1, the "RightButtonIcon" icon from the resources
            ' is used and converted to a bitmap. The icon itself is disposed once the bitmap copy
            ' exists.
            If _ImageList Is Nothing OrElse _RbtnImageIndex = -1 Then
                lresMan = New System.Resources.ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
                linfo = CType(lresMan.GetObject("RightButtonIcon"), System.Drawing.Icon)
                lresMan.ReleaseAllResources()
                If linfo Is Nothing Then
                    _RbtnImage = Nothing
                Else
                    _RbtnImage = linfo.ToBitmap()
                    linfo.Dispose()
                End If
            Else
                _RbtnImage = _ImageList.Images.Item(_RbtnImageIndex)
            End If
        Else
            _RbtnImage = Nothing
        End If
        ' Set even when no image was found, so the load is not retried on every paint; the button
        ' then paints as a plain black frame.
        _ImageLoaded = True
    End Sub

    ''' <summary>
    ''' Re-applies a fixed layout on every paint: 20 px wide at (2, 1) and 3 px shorter than the
    ''' control. The control's font is copied onto it so resizing and font changes carry over.
    ''' </summary>
    Private Sub f_DrawCheckBox()
        With CheckBox1
            .Top = 1
            .Left = 2
            .Width = 20
            .Height = Me.Height - 3
        End With
        CheckBox1.Font = Me.Font
    End Sub
    Private Sub f_DrawLabel(ByVal g As System.Drawing.Graphics)
        Dim bshText As System.Drawing.SolidBrush = Nothing
        Dim ppUnderline As System.Drawing.Pen = Nothing

        ' Brush priority: a disabled control uses GrayText, then read-only uses RoForeColor,
        ' otherwise ForeColor.
        If Not Me.Enabled Then
            bshText = New System.Drawing.SolidBrush(SystemColors.GrayText)
        ElseIf _ReadOnly Then
            bshText = New System.Drawing.SolidBrush(_RoForeColor)
        Else
            bshText = New System.Drawing.SolidBrush(Me.ForeColor)
        End If
        _LabelFormat.Alignment = _LabelAlignment
        _LabelFormat.LineAlignment = StringAlignment.Center
        ' Autosize anchors the text at the top from Y = 3 and turns off clipping, so long text can
        ' run past the bounds instead of being cut.
        If _blnLabelAutosize Then
            _LabelFormat.LineAlignment = StringAlignment.Near
            _LabelFormat.FormatFlags = StringFormatFlags.NoClip
            _LabelBounds.Y = 3
            _LabelBounds.Height = Me.Height - 4

        End If
        g.DrawString(_LabelText, Me.Font, bshText, _LabelBounds, _LabelFormat)

        ' The underline runs along the control's bottom pixel row, from x = 0 to the right edge of
        ' the label bounds, so it also passes under the check box.
        If _LabelUnderline Then
            Dim ptStart As New System.Drawing.Point(0, Me.Height - 1)
            Dim ptEnd As New System.Drawing.Point(_LabelBounds.Right, Me.Height - 1)
            ppUnderline = New Pen(_LineColor)
            g.DrawLine(ppUnderline, ptStart, ptEnd)
            ppUnderline.Dispose()
        End If

        ' Focus cue while the inner check box has focus: a dotted frame sized to the measured
        ' text, starting at the label's top-left. Its width is the text width, not the label
        ' width.
        If _IsSelected Then
            ppUnderline = New System.Drawing.Pen(bshText)
            ppUnderline.DashStyle = Drawing2D.DashStyle.Dot
            Dim sizeText As System.Drawing.SizeF = g.MeasureString(_LabelText, Me.Font)
            Dim rectText As New System.Drawing.Rectangle
            rectText.X = _LabelBounds.Left
            rectText.Y = _LabelBounds.Top
            rectText.Width = CInt(sizeText.Width)
            rectText.Height = CInt(sizeText.Height + 1)
            g.DrawRectangle(ppUnderline, rectText)
            ppUnderline.Dispose()
        End If
        If Not bshText Is Nothing Then
            bshText.Dispose()
        End If
    End Sub

    Private Sub f_DrawButtons(ByVal g As System.Drawing.Graphics)
        If _RbtnVisible Then
            ' With no image available, a 1 px black outline stands in for the button.
            If _RbtnImage Is Nothing Then
                Dim ppBtn As System.Drawing.Pen
                ppBtn = New System.Drawing.Pen(Color.Black, 1!)
                g.DrawRectangle(ppBtn, _RbtnBounds)
                ppBtn.Dispose()
            Else
                ' The pushed highlight is drawn first so the image lands on top of it.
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
    ''' Keeps a popup of FormSize inside the screen working area, starting at the button's top-left
    ''' in screen coordinates. For example, with the button left at 1800, a width of 300 and a
    ''' working-area right edge of 1920, 1800 + 300 exceeds 1920, so X = 1920 - 300 = 1620. The same
    ''' rule applies vertically.
    ''' </summary>
    Function f_Calculer_PopUp_Location(ByVal FormSize As Size, ByVal BtnBounds As Rectangle) As System.Drawing.Point
        Dim ptRes As System.Drawing.Point
        Dim rcRightBtn As System.Drawing.Rectangle
        Dim rcScreenBounds As System.Drawing.Rectangle
        rcRightBtn = RectangleToScreen(_RbtnBounds)
        rcScreenBounds = System.Windows.Forms.SystemInformation.WorkingArea
        ptRes = New Point
        'Horizontal
        If rcRightBtn.Left + FormSize.Width > rcScreenBounds.Right Then
            ptRes.X = rcScreenBounds.Right - FormSize.Width
        Else
            ptRes.X = rcRightBtn.Left
        End If
        'Vertical
        If rcRightBtn.Top + FormSize.Height > rcScreenBounds.Bottom Then
            ptRes.Y = rcScreenBounds.Bottom - FormSize.Height
        Else
            ptRes.Y = rcRightBtn.Top
        End If
        Return ptRes
    End Function
    Public Property Check_FlatStyle() As System.Windows.Forms.FlatStyle
        Get
            Return CheckBox1.FlatStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.FlatStyle)
            CheckBox1.FlatStyle = Value
            Invalidate()
        End Set
    End Property
    Public Property Check_Position() As ContentAlignment
        Get
            Return CheckBox1.CheckAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            CheckBox1.CheckAlign = Value
            Invalidate()
        End Set
    End Property
    Property LabelAutoSize() As Boolean
        Get
            Return _blnLabelAutosize
        End Get
        Set(ByVal Value As Boolean)
            _blnLabelAutosize = Value
            Invalidate()
        End Set
    End Property
#Region "Propriétés Masquées"
    ''' <summary>
    ''' Hidden from the designer and not serialized: the getter returns Nothing and the setter
    ''' ignores the value. The caption is set through LabelText instead.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Text() As String
        Get
            Return Nothing
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
#Region "BOX"
    <Description("Indique si la case est cochée ou n'est pas cochée."), Category("Box"), Bindable(True), DefaultValueAttribute(False)> _
    Public Property Checked() As Boolean
        Get
            ' Stored only in CheckBox1; the control keeps no copy of its own.
            Return CheckBox1.Checked
        End Get
        Set(ByVal Value As Boolean)
            CheckBox1.Checked = Value
        End Set
    End Property
    <Description("indique si la case est en lecture seule."), Category("Box"), DefaultValueAttribute(False)> _
    Overloads Property [ReadOnly]() As Boolean
        Get
            Return _ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            _ReadOnly = Value
            ' Read-only removes the Selectable style and disables the inner box, so neither focus
            ' nor clicks can change the value. CheckedChanged is also suppressed while read-only.
            SetStyle(ControlStyles.Selectable, Not Value)
            CheckBox1.Enabled = Not _ReadOnly
            Invalidate()
        End Set
    End Property
#End Region
#Region "Libellé"
    <Description("Texte du libellé devant la boite de saisie de la valeur."), Category("Libellé"), DefaultValueAttribute(""), Localizable(True)> _
    Public Property LabelText() As String
        Get
            Return _LabelText
        End Get
        Set(ByVal Value As String)
            _LabelText = Value
            Invalidate()
        End Set
    End Property
    <Description("Indique si le libellé doit être souligné."), Category("Libellé"), DefaultValueAttribute(True)> _
    Public Property LabelUnderLine() As Boolean
        Get
            Return _LabelUnderline
        End Get
        Set(ByVal Value As Boolean)
            _LabelUnderline = Value
            Invalidate()
        End Set
    End Property
    <Description("Alignement horizontal du libellé."), Category("Libellé"), DefaultValueAttribute(GetType(StringAlignment), "Near")> _
    Public Property LabelAlignment() As StringAlignment
        Get
            Return _LabelAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _LabelAlignment = Value
            Invalidate()
        End Set
    End Property
    <Description("Indique la couleur de la ligne sous le libellé."), Category("Libellé"), DefaultValueAttribute(GetType(Color), "Window")> _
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
#End Region
#Region "Couleurs"
    <Description("Indique la couleur du libellé lorsque le controle est en lecture seule."), Category("Couleurs"), DefaultValueAttribute(GetType(Color), "Black")> _
    Public Property RoForeColor() As Color
        Get
            Return _RoForeColor
        End Get
        Set(ByVal Value As Color)
            _RoForeColor = Value
            ' Repaints only when read-only, since the label uses this color only in that state.
            If _ReadOnly Then Invalidate()
        End Set
    End Property
#End Region
#Region "Boutons"
    <Description("Le contrôle ImageList associé."), Category("Boutons")> _
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal Value As ImageList)
            ' The RecreateHandle handler moves from the old list to the new one, so recreating a
            ' list's handle triggers an image reload. Clearing the list resets the index to -1 so
            ' the resource icon is used again.
            If Not _ImageList Is Nothing Then
                RemoveHandler _ImageList.RecreateHandle, AddressOf OnImageListHandleRecreated
            End If
            _ImageList = Value
            If Not _ImageList Is Nothing Then
                AddHandler _ImageList.RecreateHandle, AddressOf OnImageListHandleRecreated
            Else
                _RbtnImageIndex = -1
            End If
            _ImageLoaded = False
            Invalidate()
        End Set
    End Property

    <Description("Index de l'image du bouton droit."), Category("Boutons"), DefaultValueAttribute(-1), Editor("System.Windows.Forms.Design.ImageIndexEditor", GetType(System.Drawing.Design.UITypeEditor)), TypeConverterAttribute(GetType(System.Windows.Forms.ImageIndexConverter))> _
    Public Property RbtnImageIndex() As Integer
        Get
            Return _RbtnImageIndex
        End Get
        Set(ByVal Value As Integer)
            ' The index is stored only while an ImageList is assigned; otherwise the stored index
            ' stays unchanged.
            If Not _ImageList Is Nothing Then
                _RbtnImageIndex = Value
            Else
                Value = -1
            End If
            _ImageLoaded = False
            Invalidate()
        End Set
    End Property
    <Description("Indique si le bouton droit doit etre visible."), Category("Boutons"), DefaultValueAttribute(False)> _
    Public Property RbtnButtonVisible() As Boolean
        Get
            Return _RbtnVisible
        End Get
        Set(ByVal Value As Boolean)
            _RbtnVisible = Value
            _ImageLoaded = False
            Invalidate()
        End Set
    End Property
    <Description("Indique si le bouton droit doit etre Enabled."), Category("Boutons"), DefaultValueAttribute(True)> _
    Public Property RbtnButtonEnabled() As Boolean
        Get
            Return _RbtnEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RbtnEnabled = Value
            _ImageLoaded = False
            Invalidate()
        End Set
    End Property
#End Region
#Region "Méthodes Publiques"
    ''' <summary>
    ''' Binds the Checked property; OnBindingFormat and OnBindingParse convert between the source
    ''' values and Boolean.
    ''' </summary>
    Public Sub BindData(ByVal DataSource As Object, ByVal DataMember As String)
        _BindData = New Binding("Checked", DataSource, DataMember)
        DataBindings.Add(_BindData)
        AddHandler _BindData.Format, AddressOf OnBindingFormat
        AddHandler _BindData.Parse, AddressOf OnBindingParse
    End Sub
    Public Function Get_RightPopUp_Location(ByVal FormSize As Size) As System.Drawing.Point
        Return f_Calculer_PopUp_Location(FormSize, _RbtnBounds)
    End Function

    ''' <summary>
    ''' p_Width is in unscaled units. For example, 200 on a 120 Dpi form gives 200 × 1.25 = 250 px.
    ''' </summary>
    Public Sub SetNewWidth(ByVal p_Width As Integer)
        f_Init_ScaleFactor()
        Width = CInt(p_Width * _XScaleFactor)
    End Sub
#End Region
#Region "Evenements"
    ''' <summary>
    ''' Shadows keeps the base events out of the way; CheckedChanged is re-raised from the inner
    ''' check box with this control as sender.
    ''' </summary>
    Public Shadows Event RightButtonClick()
    Public Shadows Event CheckedChanged As EventHandler

    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As System.EventArgs)
        _ImageLoaded = False
        Invalidate()
    End Sub
    ''' <summary>
    ''' Order matters: the image must be loaded before the button is drawn, and the bounds must be
    ''' set before the label and button use them.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)
        If Not _ImageLoaded Then f_LoadIcons()
        f_SetButtonsBounds()
        f_DrawCheckBox()
        f_DrawLabel(pe.Graphics)
        f_DrawButtons(pe.Graphics)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If DesignMode Then Exit Sub
        'Le clic est sur le libellé
        If _LabelBounds.Contains(e.X, e.Y) Then _LabelClic = True : Exit Sub
        'Le clic est sur le bouton droit
        If _RbtnBounds.Contains(e.X, e.Y) Then
            If _RbtnEnabled Then
                _RbtnClic = True
                Invalidate(_RbtnBounds)
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If DesignMode Then Exit Sub
        ' While read-only, any pending press is dropped and the button is repainted unpushed, so
        ' neither toggling nor RightButtonClick can happen.
        If _ReadOnly Then _LabelClic = False : _RbtnClic = False : Invalidate(_RbtnBounds) : Exit Sub
        ' Mouse up only clears a pending press unless a child control has focus.
        If Me.ActiveControl Is Nothing Then _LabelClic = False : _RbtnClic = False : Invalidate(_RbtnBounds) : Exit Sub
        If _LabelClic Then
            _LabelClic = False
            ' Flipping CheckBox1 raises its CheckedChanged, which is relayed through
            ' CheckBox1_CheckedChanged.
            CheckBox1.Checked = Not CheckBox1.Checked
        ElseIf _RbtnClic Then
            _RbtnClic = False
            Invalidate(_RbtnBounds)
            RaiseEvent RightButtonClick()
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Nothing is relayed while read-only, even if code changes Checked.
        If _ReadOnly Then Exit Sub
        CheckBox1.Invalidate()
        RaiseEvent CheckedChanged(Me, e)
    End Sub

    ''' <summary>
    ''' DBNull becomes False. The strings "true" and "false" match in any case, and any other string
    ''' counts as True when Val gives a non-zero number: "2" gives True, "abc" and "0" give False.
    ''' Values that are not strings are left unchanged.
    ''' </summary>
    Private Sub OnBindingFormat(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        ' Sets the value of the data to False if the data is DBNull. 
        If IsDBNull(cevent.Value) Then
            cevent.Value = False
        Else ' Traduction des valeurs alpha num par une valeur Boolean
            If TypeOf cevent.Value Is String Then
                Dim strval As String = CStr(cevent.Value)
                If strval.ToLower = "false" Then
                    cevent.Value = False
                ElseIf strval.ToLower = "true" Then
                    cevent.Value = True
                Else ' Considere true si val <> 0 
                    cevent.Value = (Val(cevent.Value) <> 0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the source column is a string, True is written back as "1" and False as "0"; for other
    ''' target types the value passes through unchanged.
    ''' </summary>
    Private Sub OnBindingParse(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If cevent.DesiredType Is GetType(String) Then
            cevent.Value = IIf(CBool(cevent.Value), "1", "0")
        End If
    End Sub

    ''' <summary>
    ''' Enter and Leave drive _IsSelected, which makes f_DrawLabel draw or remove the dotted focus
    ''' frame.
    ''' </summary>
    Private Sub CheckBox1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.Enter
        _IsSelected = True
        Invalidate()
    End Sub

    Private Sub CheckBox1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.Leave
        _IsSelected = False
        Invalidate()
    End Sub

    Private Sub CheckBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        ' Flips the check state once more only while this control has an active child control.
        If Not Me.ActiveControl Is Nothing Then CheckBox1.Checked = Not CheckBox1.Checked
    End Sub
#End Region
End Class
