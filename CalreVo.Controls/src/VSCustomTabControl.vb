''' <summary>
''' Custom TabControl
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.TabControl))> _
Public Class VSCustomTabControl
    Inherits TabControl

    ''' <summary>
    ''' Framework turns on UserPaint so that the OnPaint override draws the tabs. Default hands
    ''' drawing back to Windows; the DisplayManager setter makes that switch.
    ''' </summary>
    Public Enum TabControlDisplayManager
        [Default]
        Framework
    End Enum
    ''' <summary>
    ''' Chooses the outline that GetPath builds for each tab. Default yields an empty path, so the
    ''' background fill and border draw nothing, while the text and image are still drawn.
    ''' </summary>
    Public Enum eTabStyle
        [Default]
        FloatLeft
        Rounded
    End Enum
    ''' <summary>
    ''' Chooses the background painter in PaintTabBackground. Default and WindowsThemed run
    ''' identical fill code; only Gradient reads the page's TabState and CouleurSpecifique.
    ''' </summary>
    Public Enum eTabColorManager
        [Default]
        WindowsThemed
        Gradient
    End Enum

    ''' <summary>
    ''' Field initializers run before the constructor body, so the constructor's check sees
    ''' Framework and takes the user-paint branch.
    ''' </summary>
    Private _DisplayManager As TabControlDisplayManager = TabControlDisplayManager.Framework
    ''' <summary>
    ''' Without an initializer, this and _TabColorManager start at their first enum member, Default.
    ''' </summary>
    Private _TabStyle As eTabStyle
    Private _TabColorManager As eTabColorManager
    ''' <summary>
    ''' Holds hidden pages so Find_Tab_By_* and VisibilityChange can still reach them. It is a list
    ''' of its own: a TabPageCollection of this control would add the page back to its tabs.
    ''' </summary>
    Private _InvisibleTabPages As New List(Of VSCustomTabPage)

#Region "Fonts"
    ''' <summary>
    ''' These Win32 message numbers are sent through NativeMethods.SendMessage in OnFontChanged to
    ''' push the managed Font into the native tab control.
    ''' </summary>
    Private Const WM_SETFONT As Integer = 48
    Private Const WM_FONTCHANGE As Integer = (&H1D)

    ''' <summary>
    ''' Holds the user32 SendMessage import used by OnFontChanged.
    ''' </summary>
    Friend Class NativeMethods
        <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SendMessage")> _
        Public Shared Function SendMessage(ByVal hWnd As System.IntPtr, ByVal Msg As Integer, ByVal wParam As System.IntPtr, ByVal lParam As System.IntPtr) As System.IntPtr
        End Function
    End Class
#End Region

#Region "Propriétés"
    ''' <summary>
    ''' Setting this switches between self-drawn tabs (UserPaint on, padding 9,0) and native drawing
    ''' (UserPaint off, padding 6,3, the stock TabControl padding).
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(GetType(TabControlDisplayManager), "Framework")> _
    Public Property DisplayManager() As TabControlDisplayManager
        Get
            DisplayManager = _DisplayManager
        End Get
        Set(ByVal value As TabControlDisplayManager)
            _DisplayManager = value
            ' With UserPaint on, the extra horizontal padding widens every tab so the slanted or
            ' rounded edges and the bold selected text fit.
            If _DisplayManager.Equals(TabControlDisplayManager.Framework) Then
                Me.SetStyle(ControlStyles.UserPaint, True) ' Prise en charge des customizations
                Me.Padding = New Point(9, 0)
            Else
                Me.Padding = New Point(6, 3)
                Me.SetStyle(ControlStyles.UserPaint, False) ' défaut Windows
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter calls Refresh so that a new outline shape is drawn at once.
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(eTabStyle), "[Default]"), System.ComponentModel.Category("Appearance")> _
    Public Property TabStyle() As eTabStyle
        Get
            Return _TabStyle
        End Get
        Set(ByVal value As eTabStyle)
            _TabStyle = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value without repainting, so a change shows at the next paint.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(GetType(eTabColorManager), "[Default]")> _
    Public Property ColorTabManager() As eTabColorManager
        Get
            Return _TabColorManager
        End Get
        Set(ByVal value As eTabColorManager)
            _TabColorManager = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Constructeur 
    ''' </summary>
    Public Sub New()
        ' The same user-paint setup as the DisplayManager setter, applied here because field
        ' initializers do not run that setter.
        If _DisplayManager.Equals(TabControlDisplayManager.Framework) Then
            Me.SetStyle(ControlStyles.UserPaint, True) ' Prise en charge des customizations
            Me.Padding = New Point(9, 0)
        End If

        ' Paramétrage des différents styles
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' Double buffering and ResizeRedraw repaint the whole control on each resize, which the
        ' parent-based background in PaintTransparentBackground needs to stay aligned.
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.ResizeRedraw = True
    End Sub

#Region "Dessin de l'onglet"
    ''' <summary>
    ''' Returns a new path owned by the caller; PaintTab disposes it after drawing. For
    ''' eTabStyle.Default it stays empty.
    ''' </summary>
    Private Function GetPath(ByVal index As Integer) As System.Drawing.Drawing2D.GraphicsPath
        Dim p_Path As New System.Drawing.Drawing2D.GraphicsPath

        p_Path.Reset()

        Select Case _TabStyle
            Case eTabStyle.Default
                Exit Select
            Case eTabStyle.FloatLeft
                GetPathFramework(index, p_Path)
                Exit Select
            Case eTabStyle.Rounded
                GetPathRounded(index, p_Path)
                Exit Select
        End Select

        Return p_Path
    End Function
    ''' <summary>
    ''' Builds a tab with a slanted left edge. AddLine joins each segment to the previous one in the
    ''' same figure. Example with GetTabRect = (Left 100, Top 2, Width 80, Height 20): tab 0 runs
    ''' from (101,23) up to (120,4), then along the top from (124,2) to (177,2), then down
    ''' (179,4)-(179,23). The slant spans a width equal to the tab height.
    ''' </summary>
    Private Function GetPathFramework(ByVal index As Integer, ByRef p_Path As System.Drawing.Drawing2D.GraphicsPath) As System.Drawing.Drawing2D.GraphicsPath
        Dim recI As Rectangle = Me.GetTabRect(index)

        If index = 0 Then
            p_Path.AddLine(recI.Left + 1, recI.Bottom + 1, recI.Left + recI.Height, recI.Top + 2)
            p_Path.AddLine(recI.Left + recI.Height + 4, recI.Top, recI.Right - 3, recI.Top)
            p_Path.AddLine(recI.Right - 1, recI.Top + 2, recI.Right - 1, recI.Bottom + 1)
        ElseIf index = Me.SelectedIndex Then
            ' The selected, non-first tab starts Height-5 pixels left of its own rectangle. With
            ' Left 100 and Height 20 that is x=85, so it overlaps its left neighbour. The fourth
            ' segment closes the outline along the bottom.
            p_Path.AddLine(recI.Left + 5 - recI.Height, recI.Bottom + 1, recI.Left + 4, recI.Top + 2)
            p_Path.AddLine(recI.Left + 8, recI.Top, recI.Right - 3, recI.Top)
            p_Path.AddLine(recI.Right - 1, recI.Top + 2, recI.Right - 1, recI.Bottom + 1)
            p_Path.AddLine(recI.Right - 1, recI.Bottom + 1, recI.Left + 5 - recI.Height, recI.Bottom + 1)
        Else
            ' Unselected tabs other than the first get only a 4-pixel bevel at the top-left corner
            ' and stay within their own rectangle.
            p_Path.AddLine(recI.Left, recI.Top + 6, recI.Left + 4, recI.Top + 2)
            p_Path.AddLine(recI.Left + 8, recI.Top, recI.Right - 3, recI.Top)
            p_Path.AddLine(recI.Right - 1, recI.Top + 2, recI.Right - 1, recI.Bottom + 1)
            p_Path.AddLine(recI.Right - 1, recI.Bottom + 1, recI.Left, recI.Bottom + 1)
        End If

        Return p_Path
    End Function
    ''' <summary>
    ''' Builds a tab with rounded top corners, using arcs of diameter d=8. Tab 0 is inset one pixel
    ''' on the left. The selected tab reaches the rectangle's top, while the others start one pixel
    ''' lower (Top+1), so the selected tab looks raised. Example with Left 100, Top 2, Right 180:
    ''' the top-left arc sits in (101,2,8,8) for tab 0 and (101,3,8,8) for an unselected tab.
    ''' </summary>
    Private Function GetPathRounded(ByVal index As Integer, ByRef p_Path As System.Drawing.Drawing2D.GraphicsPath) As System.Drawing.Drawing2D.GraphicsPath
        Dim recI As Rectangle = Me.GetTabRect(index)

        Dim d As Integer = 8

        If index = 0 Then
            p_Path.AddLine(recI.Left + 1, recI.Bottom + 1, recI.Left + 1, recI.Top + d)
            p_Path.AddArc(recI.Left + 1, recI.Top, d, d, 180.0F, 90.0F)

            p_Path.AddLine(recI.Left + 1 + d, recI.Top, recI.Right - 1 - d, recI.Top)
            p_Path.AddArc(recI.Right - d, recI.Top, d, d, 270, 90.0F)

            p_Path.AddLine(recI.Right, recI.Top + d, recI.Right, recI.Bottom + 1)

        ElseIf index = Me.SelectedIndex Then
            p_Path.AddLine(recI.Left, recI.Bottom + 1, recI.Left, recI.Top + d)
            p_Path.AddArc(recI.Left, recI.Top, d, d, 180.0F, 90.0F)

            p_Path.AddLine(recI.Left + 1 + d, recI.Top, recI.Right - 1 - d, recI.Top)
            p_Path.AddArc(recI.Right - d, recI.Top, d, d, 270.0F, 90.0F)

            p_Path.AddLine(recI.Right, recI.Top + d, recI.Right, recI.Bottom + 1)
        Else
            p_Path.AddLine(recI.Left + 1, recI.Bottom + 1, recI.Left + 1, recI.Top + 1 + d)
            p_Path.AddArc(recI.Left + 1, recI.Top + 1, d, d, 180.0F, 90.0F)
            p_Path.AddLine(recI.Left + 1 + d, recI.Top + 1, recI.Right - d, recI.Top + 1)
            p_Path.AddArc(recI.Right - d, recI.Top + 1, d, d, 270.0F, 90.0F)
            p_Path.AddLine(recI.Right, recI.Top + 1 + d, recI.Right, recI.Bottom + 1)
        End If

        Return p_Path
    End Function
#End Region

#Region "Dessin du control"
    ''' <summary>
    ''' Paints in layers: the parent's image as background, then each tab whose
    ''' VSCustomTabPage.Visible is set, then a border around the page area, then a light line over
    ''' the selected tab's bottom edge that joins it to its page.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Dessin du background
        PaintTransparentBackground(e.Graphics, Me.ClientRectangle)

        ' Dessin des tabs
        If Me.TabCount > 0 Then
            For index As Integer = 0 To Me.TabCount - 1
                ' The CType requires every page to be a VSCustomTabPage; any other TabPage makes
                ' the cast fail here.
                If CType(Me.TabPages(index), VSCustomTabPage).Visible() Then PaintTab(e, index)
            Next
        End If

        If Me.TabCount > 0 Then
            ' Falls back to the first page's bounds when nothing is selected. Inflate(1,1) puts
            ' the border just outside the page so it does not cover the page's own pixels.
            Dim recChild As Rectangle = Me.TabPages(0).Bounds
            If Me.SelectedTab IsNot Nothing Then
                recChild = Me.SelectedTab.Bounds
            End If

            recChild.Inflate(1, 1)
            ControlPaint.DrawBorder(e.Graphics, recChild, VSThemedColors.ToolBorder, ButtonBorderStyle.Solid)
        End If

        ' The start of the joining line follows the FloatLeft outline. For tab 0 it starts at
        ' Left+2. For later tabs it starts at Left+6-Height: with Left 100 and Height 20 that is
        ' x=86, one pixel inside the path's bottom-left point at 85.
        Select Case Me.SelectedIndex
            Case -1
                Exit Select
            Case 0
                Dim recI As Rectangle = Me.GetTabRect(Me.SelectedIndex)
                Dim intI As Integer = recI.Right

                e.Graphics.DrawLine(System.Drawing.SystemPens.ControlLightLight, recI.Left + 2, recI.Bottom + 1, intI - 2, recI.Bottom + 1)
                Exit Select
            Case Else
                ' Clamps an out-of-range selection to the last tab before GetTabRect is called
                ' with it.
                If Me.SelectedIndex > Me.TabCount - 1 Then Me.SelectedIndex = Me.TabCount - 1
                Dim recI As Rectangle = Me.GetTabRect(Me.SelectedIndex)
                Dim intI As Integer = recI.Right

                e.Graphics.DrawLine(System.Drawing.SystemPens.ControlLightLight, recI.Left + 6 - recI.Height, recI.Bottom + 1, intI - 2, recI.Bottom + 1)
                Exit Select
        End Select
    End Sub

    ''' <summary>
    ''' In the designer a vertical light gradient is drawn. At run time the parent's painting shows
    ''' through instead.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        If DesignMode Then
            Dim backBrush As New Drawing2D.LinearGradientBrush(Me.Bounds, SystemColors.ControlLightLight, SystemColors.ControlLight, Drawing2D.LinearGradientMode.Vertical)
            pevent.Graphics.FillRectangle(backBrush, Me.Bounds)
            backBrush.Dispose()
        Else
            PaintTransparentBackground(pevent.Graphics, Me.ClientRectangle)
        End If
    End Sub
    ''' <summary>
    ''' Imitates transparency by having the parent paint its background and content into this
    ''' control's Graphics. The clip rectangle is moved into parent coordinates, and the Graphics is
    ''' translated by -Location so the parent's drawing lines up under this control. Save/Restore in
    ''' Finally puts back the transform and smoothing mode, even if the parent's paint throws.
    ''' Without a parent it falls back to the gradient fill.
    ''' </summary>
    Protected Sub PaintTransparentBackground(ByVal g As Graphics, ByVal clipRect As Rectangle)
        If (Parent Is Nothing) Then
            Dim backBrush As New Drawing2D.LinearGradientBrush(Me.Bounds, SystemColors.ControlLightLight, SystemColors.ControlLight, Drawing2D.LinearGradientMode.Vertical)
            g.FillRectangle(backBrush, Me.Bounds)
            backBrush.Dispose()
        Else
            clipRect.Offset(Location)
            Dim e As New PaintEventArgs(g, clipRect)
            Dim state As Drawing2D.GraphicsState = g.Save()
            g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            Try
                g.TranslateTransform(-Location.X, -Location.Y)
                Me.InvokePaintBackground(Me.Parent, e)
                Me.InvokePaint(Me.Parent, e)
            Finally
                g.Restore(state)
                clipRect.Offset(-Location.X, -Location.Y)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws one tab in order: background, border on top of it, then text and image over both. A
    ''' fresh path is built and disposed for each tab.
    ''' </summary>
    Private Sub PaintTab(ByVal e As PaintEventArgs, ByVal index As Integer)
        Dim p_GraphicsPath As System.Drawing.Drawing2D.GraphicsPath = GetPath(index)

        PaintTabBackground(e.Graphics, index, p_GraphicsPath)
        PaintTabBorder(e.Graphics, index, p_GraphicsPath)

        ' -- Texte de l'onglet --
        PaintTabText(e.Graphics, index)

        ' -- Image --
        PaintTabImage(e.Graphics, index)

        ' -- Libération de la ressource --
        p_GraphicsPath.Dispose()
    End Sub
    ''' <summary>
    ''' When ColorTabManager has none of the three listed values, no background is drawn.
    ''' </summary>
    Private Sub PaintTabBackground(ByVal graph As System.Drawing.Graphics, ByVal index As Integer, ByVal path As System.Drawing.Drawing2D.GraphicsPath)
        Select Case ColorTabManager
            Case eTabColorManager.Default
                PaintTabBackgroundDefault(graph, index, path)
                Exit Select

            Case eTabColorManager.Gradient
                PaintTabBackgroundGradient(graph, index, path)
                Exit Select

            Case eTabColorManager.WindowsThemed
                PaintTabBackgroundWindowsThemed(graph, index, path)
                Exit Select
        End Select
        
    End Sub
    ''' <summary>
    ''' Unselected tabs get a vertical gradient; the selected tab gets a flat ControlLightLight that
    ''' matches the joining line drawn in OnPaint. The size check skips tabs of one pixel or less,
    ''' since a gradient brush needs a rectangle with area.
    ''' </summary>
    Private Sub PaintTabBackgroundDefault(ByVal graph As System.Drawing.Graphics, ByVal index As Integer, ByVal path As System.Drawing.Drawing2D.GraphicsPath)
        Dim recTabRect As Rectangle = GetTabRect(index)
        If recTabRect.Height > 1 AndAlso recTabRect.Width > 1 Then
            ' Background de l'onglet
            Dim brushBackground As Drawing.Brush
            brushBackground = New System.Drawing.Drawing2D.LinearGradientBrush(recTabRect, SystemColors.ControlLightLight, SystemColors.ControlLight, Drawing.Drawing2D.LinearGradientMode.Vertical)
            If index = Me.SelectedIndex Then
                brushBackground = New System.Drawing.SolidBrush(System.Drawing.SystemColors.ControlLightLight)
            End If

            graph.FillPath(brushBackground, path)
            brushBackground.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Colours come from the page: CouleurSpecifique, when set, wins over TabState. Pages whose
    ''' type is not exactly VSCustomTabPage keep the ControlLightLight to ControlLight defaults.
    ''' </summary>
    Private Sub PaintTabBackgroundGradient(ByVal graph As System.Drawing.Graphics, ByVal index As Integer, ByVal path As System.Drawing.Drawing2D.GraphicsPath)
        Dim recTabRect As Rectangle = GetTabRect(index)

        Dim couleur1, couleur2 As Color
        couleur1 = SystemColors.ControlLightLight
        couleur2 = SystemColors.ControlLight

        ' This compares exact types, so a subclass of VSCustomTabPage also keeps the default
        ' colours.
        If Me.TabPages(index).[GetType]() Is GetType(VSCustomTabPage) Then
            ' -1 is the initial value of the page's colour field and is read here as "no specific
            ' colour".
            If CType(Me.TabPages(index), VSCustomTabPage).CouleurSpecifique = Color.FromArgb(-1) Then
                Select Case (CType(Me.TabPages(index), VSCustomTabPage)).TabState
                    Case VSCustomTabPage.eTabState.Default
                        couleur1 = SystemColors.ControlLightLight
                        couleur2 = SystemColors.ControlLight
                        Exit Select

                    Case VSCustomTabPage.eTabState.Information
                        couleur1 = Color.LightGreen
                        couleur2 = Color.Green
                        Exit Select

                    Case VSCustomTabPage.eTabState.Warning
                        couleur1 = Color.LightYellow
                        couleur2 = Color.Yellow
                        Exit Select

                    Case VSCustomTabPage.eTabState.Alert
                        couleur1 = Color.FromArgb(255, 128, 128)
                        couleur2 = Color.Red
                        Exit Select
                End Select

                ' The selected tab brightens its dark colour by 75 per channel, capped at 255, and
                ' starts from white. For example, Warning Yellow (255,255,0) becomes (255,255,75),
                ' Alert Red becomes (255,75,75), and Information Green (0,128,0) becomes
                ' (75,203,75).
                If index = SelectedIndex Then
                    couleur1 = Color.White
                    couleur2 = Color.FromArgb(Math.Min(255, couleur2.R + 75), Math.Min(255, couleur2.G + 75), Math.Min(255, couleur2.B + 75))
                End If
            Else
                ' A specific colour runs from that colour to white, whether or not the tab is
                ' selected.
                couleur2 = CType(Me.TabPages(index), VSCustomTabPage).CouleurSpecifique
                couleur1 = System.Drawing.Color.White
            End If
        End If

        If recTabRect.Height > 1 AndAlso recTabRect.Width > 1 Then
            ' TileFlipXY mirrors the gradient outside recTabRect. A FloatLeft selected outline
            ' reaches past the rectangle's left side, and that part then gets mirrored colour
            ' instead of a hard band.
            Dim brushBackground As Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(recTabRect, couleur2, couleur1, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
            brushBackground.WrapMode = System.Drawing.Drawing2D.WrapMode.TileFlipXY
            graph.FillPath(brushBackground, path)
            brushBackground.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Fills exactly as PaintTabBackgroundDefault does: gradient when unselected, flat
    ''' ControlLightLight when selected, nothing for tabs of one pixel or less.
    ''' </summary>
    Private Sub PaintTabBackgroundWindowsThemed(ByVal graph As System.Drawing.Graphics, ByVal index As Integer, ByVal path As System.Drawing.Drawing2D.GraphicsPath)
        Dim recTabRect As Rectangle = GetTabRect(index)
        If recTabRect.Height > 1 AndAlso recTabRect.Width > 1 Then
            ' Background de l'onglet
            Dim brushBackground As Drawing.Brush
            brushBackground = New System.Drawing.Drawing2D.LinearGradientBrush(recTabRect, SystemColors.ControlLightLight, SystemColors.ControlLight, Drawing.Drawing2D.LinearGradientMode.Vertical)
            If index = Me.SelectedIndex Then
                brushBackground = New System.Drawing.SolidBrush(System.Drawing.SystemColors.ControlLightLight)
            End If

            graph.FillPath(brushBackground, path)
            brushBackground.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Unselected tabs are outlined in ControlDark. The selected tab uses
    ''' VSThemedColors.ToolBorder, the same colour as the page border drawn in OnPaint, so the two
    ''' outlines meet.
    ''' </summary>
    Private Sub PaintTabBorder(ByVal graph As System.Drawing.Graphics, ByVal index As Integer, ByVal path As System.Drawing.Drawing2D.GraphicsPath)
        ' Dessin de la bordure
        Dim penBorder As System.Drawing.Pen = _
            New System.Drawing.Pen(System.Drawing.SystemColors.ControlDark)
        If index = Me.SelectedIndex Then penBorder = New System.Drawing.Pen(VSThemedColors.ToolBorder)
        graph.DrawPath(penBorder, path)
        penBorder.Dispose()
    End Sub
    ''' <summary>
    ''' The image is drawn as a square of side Height-2 at the right end of the tab, at fixed y=4.
    ''' For example, a tab with Right 180 and Height 20 gets an 18x18 image at x=156.
    ''' </summary>
    Private Sub PaintTabImage(ByVal graph As System.Drawing.Graphics, ByVal index As Integer)
        ' -- Image --
        Dim objImg As System.Drawing.Image = Nothing

        ' ImageIndex is used before ImageKey; nothing is drawn without an ImageList. Trim() also
        ' takes the Nothing that Mono returns for a key never set.
        If Me.TabPages.Item(index).ImageIndex > -1 AndAlso _
            Me.ImageList IsNot Nothing Then
            objImg = Me.ImageList.Images(Me.TabPages.Item(index).ImageIndex)
        ElseIf Trim(Me.TabPages.Item(index).ImageKey).Length > 0 AndAlso _
            Me.ImageList IsNot Nothing Then
            objImg = Me.ImageList.Images(Me.TabPages.Item(index).ImageKey)
        End If

        If objImg IsNot Nothing Then
            Dim recTabRect As Rectangle = Me.GetTabRect(index)
            graph.DrawImage(objImg, recTabRect.Right - recTabRect.Height - 4, 4, recTabRect.Height - 2, recTabRect.Height - 2)
        End If
    End Sub
    ''' <summary>
    ''' Text starts 8 pixels into the tab. Tab 0 starts Height pixels in instead, to clear its
    ''' slanted FloatLeft edge. Text is vertically centred and ends in an ellipsis when it does not
    ''' fit.
    ''' </summary>
    Private Sub PaintTabText(ByVal graph As System.Drawing.Graphics, ByVal index As Integer)
        Dim recTabRect As Rectangle = Me.GetTabRect(index)
        Dim recText As Rectangle = New Rectangle(recTabRect.Left + 8, recTabRect.Top + 1, recTabRect.Width - 6, recTabRect.Height)
        If index = 0 Then recText = New Rectangle(recTabRect.Left + recTabRect.Height, recTabRect.Top + 1, recTabRect.Width - recTabRect.Height, recTabRect.Height)

        Dim strText As String = Me.TabPages(index).Text
        Dim fmt As New System.Drawing.StringFormat
        fmt.Alignment = StringAlignment.Near
        fmt.LineAlignment = StringAlignment.Center
        fmt.Trimming = StringTrimming.EllipsisCharacter

        Dim brushForeground As System.Drawing.Brush = Nothing
        ' Disabled pages draw their caption in ControlDark, so it looks greyed out.
        If Not Me.TabPages(index).Enabled Then
            brushForeground = System.Drawing.SystemBrushes.ControlDark
        Else
            brushForeground = System.Drawing.SystemBrushes.ControlText
        End If

        Dim fntTab As System.Drawing.Font = Me.Font
        ' The selected tab is drawn bold. For tab 0 the text area is widened by 5 pixels to make
        ' room for the wider bold glyphs.
        If index = Me.SelectedIndex Then
            fntTab = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)

            If (index = 0) Then
                recText = New Rectangle(recTabRect.Left + recTabRect.Height, recTabRect.Top + 1, recTabRect.Width - recTabRect.Height + 5, recTabRect.Height)
            End If
        End If

        graph.DrawString(strText, fntTab, brushForeground, recText, fmt)
    End Sub
#End Region

#Region "Overridings"
    ''' <summary>
    ''' Blocks selecting a disabled page. There are two special cases. When the disabled page is the
    ''' only one, a Form hosted as its first control is closed and the page is removed. When the
    ''' disabled page is the first of several, the selection is allowed, and OnSelected then moves
    ''' it off that page.
    ''' </summary>
    Protected Overrides Sub OnSelecting(ByVal e As System.Windows.Forms.TabControlCancelEventArgs)
        If e.Action = TabControlAction.Selecting AndAlso e.TabPage IsNot Nothing AndAlso Not e.TabPage.Enabled Then
            e.Cancel = True
            If e.TabPageIndex = 0 AndAlso TabPages.Count = 1 Then
                If TabPages(0).Controls.Count > 0 Then
                    Dim p_frmTmp As System.Windows.Forms.Form = TryCast(TabPages(0).Controls(0), System.Windows.Forms.Form)
                    If p_frmTmp IsNot Nothing Then p_frmTmp.Close()
                End If
                TabPages.RemoveAt(0)
            ElseIf e.TabPageIndex = 0 AndAlso TabPages.Count > 1 Then
                e.Cancel = False
            End If
        End If

        MyBase.OnSelecting(e)
    End Sub
    ''' <summary>
    ''' Moves off a disabled page that was just selected: to the next page, or to the previous one
    ''' when it is the last. A lone page stays selected. Invalidate after the base call so the new
    ''' selection is drawn.
    ''' </summary>
    Protected Overrides Sub OnSelected(ByVal e As System.Windows.Forms.TabControlEventArgs)
        If e.Action = TabControlAction.Selected AndAlso e.TabPage IsNot Nothing AndAlso Not e.TabPage.Enabled Then
            If TabPages.Count > e.TabPageIndex + 1 Then
                Me.SelectedIndex = e.TabPageIndex + 1
            ElseIf e.TabPageIndex > 0 Then
                Me.SelectedIndex = e.TabPageIndex - 1
            End If
        End If

        MyBase.OnSelected(e)

        Invalidate()
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
    End Sub

    ''' <summary>
    ''' After the base handling, the font is pushed to the native control. WM_SETFONT with a nonzero
    ''' lParam asks it to redraw. WM_FONTCHANGE and UpdateStyles follow, so the native control picks
    ''' up the new font.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)

        Dim hFont As IntPtr = Me.Font.ToHfont()
        NativeMethods.SendMessage(Me.Handle, WM_SETFONT, hFont, CType(-1, IntPtr))
        NativeMethods.SendMessage(Me.Handle, WM_FONTCHANGE, IntPtr.Zero, IntPtr.Zero)
        Me.UpdateStyles()


    End Sub

    ''' <summary>
    ''' Only pages whose type is exactly VSCustomTabPage are tracked. OriginalIndex is set only
    ''' while it is still -1, so a page shown again after hiding keeps its first position. Each
    ''' tracked page gets its VisibilityChange wired to this control.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If e.Control.[GetType]() Is GetType(VSCustomTabPage) Then
            If CType(e.Control, VSCustomTabPage).OriginalIndex = -1 Then CType(e.Control, VSCustomTabPage).OriginalIndex = Me.TabPages.IndexOf(e.Control)
            AddHandler CType(e.Control, VSCustomTabPage).VisibilityChange, New VSCustomTabPage.VisibilityChangeEventHandler(AddressOf VisibilityChange)
        End If
    End Sub

    ''' <summary>
    ''' Unhooks VisibilityChange. A new delegate to the same method and target compares equal, so
    ''' RemoveHandler finds the handler that was added.
    ''' </summary>
    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        If e.Control.[GetType]() Is GetType(VSCustomTabPage) Then
            RemoveHandler CType(e.Control, VSCustomTabPage).VisibilityChange, New VSCustomTabPage.VisibilityChangeEventHandler(AddressOf VisibilityChange)
        End If
        MyBase.OnControlRemoved(e)
    End Sub
#End Region

    ''' <summary>
    ''' Trouve un onglet (affiché ou non) en fonction de son Tag
    ''' </summary>
    ''' <param name="p_oTag">Tag à rechercher</param>
    ''' <returns>L'onglet trouvé, ou Nothing</returns>
    Public Function Find_Tab_By_Tag(ByVal p_oTag As Object) As VSCustomTabPage
        ' Searches shown pages first, then hidden ones, and returns the first match. Object.Equals
        ' treats two Nothing values as equal, so passing Nothing finds the first page without a
        ' Tag.
        For Each l_ctlTMP As VSCustomTabPage In TabPages
            If Object.Equals(l_ctlTMP.Tag, p_oTag) Then Return l_ctlTMP
        Next

        For Each l_ctlTMP As VSCustomTabPage In Me._InvisibleTabPages
            If Object.Equals(l_ctlTMP.Tag, p_oTag) Then Return l_ctlTMP
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Trouve un onglet (affiché ou non) en fonction de son Name
    ''' </summary>
    ''' <param name="p_strName">Name à rechercher</param>
    ''' <returns>L'onglet trouvé, ou Nothing</returns>
    Public Function Find_Tab_By_Name(ByVal p_strName As String) As VSCustomTabPage
        ' The VB string = operator treats Nothing and "" as equal, so an empty name also matches a
        ' page whose Name is Nothing.
        For Each l_ctlTMP As VSCustomTabPage In TabPages
            If l_ctlTMP.Name = p_strName Then Return l_ctlTMP
        Next

        For Each l_ctlTMP As VSCustomTabPage In Me._InvisibleTabPages
            If l_ctlTMP.Name = p_strName Then Return l_ctlTMP
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Trouve un onglet (affiché ou non) en fonction de son Text
    ''' </summary>
    ''' <param name="p_strText">Text à rechercher</param>
    ''' <returns>L'onglet trouvé, ou Nothing</returns>
    Public Function Find_Tab_By_Text(ByVal p_strText As String) As VSCustomTabPage
        ' Same search order and string comparison as Find_Tab_By_Name, applied to Text.
        For Each l_ctlTMP As VSCustomTabPage In TabPages
            If l_ctlTMP.Text = p_strText Then Return l_ctlTMP
        Next

        For Each l_ctlTMP As VSCustomTabPage In Me._InvisibleTabPages
            If l_ctlTMP.Text = p_strText Then Return l_ctlTMP
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Evenement déclenché quand la propriété Visible d'une VSCustomTabPage change
    ''' </summary>
    ''' <param name="sender">Référence du tab qui a changé</param>
    ''' <param name="p_blnVisible">New value</param>
    Private Sub VisibilityChange(ByRef sender As Object, ByVal p_blnVisible As Boolean)
        Dim l_tabTMP As VSCustomTabPage = sender
        Dim l_i As Short = 0
        Dim l_blnFound As Boolean = False
        ' Reading Handle creates the native window if it does not exist yet, before any page is
        ' moved.
        Dim l_hndTMP As IntPtr = Me.Handle

        If p_blnVisible = False Then
            For Each l_tabTMP2 As VSCustomTabPage In Me.TabPages
                If l_tabTMP2 Is l_tabTMP Then
                    If l_tabTMP.OriginalIndex = -1 Then l_tabTMP.OriginalIndex = l_i
                    TabPages.RemoveAt(l_i)
                    _InvisibleTabPages.Add(l_tabTMP)
                    ' The removal detached the handler; the hidden page keeps it until shown again.
                    AddHandler l_tabTMP.VisibilityChange, AddressOf VisibilityChange
                    Exit For
                End If
                l_i += 1
            Next
        Else
            For Each l_tabTMP2 As VSCustomTabPage In Me._InvisibleTabPages
                If l_tabTMP2 Is l_tabTMP Then
                    l_blnFound = True
                    Exit For
                End If
            Next

            If l_blnFound = True Then
                Me._InvisibleTabPages.Remove(l_tabTMP)
                ' The handler is removed before the page goes back into TabPages, because
                ' OnControlAdded adds it again on insertion; without this the page would be wired
                ' twice.
                RemoveHandler l_tabTMP.VisibilityChange, AddressOf VisibilityChange
                Dim l_blnIncrementSelectedIndex As Boolean = False
                ' Only a selection on the last tab is shifted. For example, with three tabs and
                ' tab 2 selected, inserting at 1 pushes the selected page to index 3, and the
                ' increment follows it.
                If Me.SelectedIndex = Me.TabPages.Count - 1 Then l_blnIncrementSelectedIndex = True
                l_i = l_tabTMP.OriginalIndex
                ' Insert at an index equal to Count appends at the end. When the recorded index is
                ' larger than Count, the page is added at the end instead. For example,
                ' OriginalIndex 3 with two shown pages lands at index 2.
                If Me.TabPages.Count >= l_i Then
                    Me.TabPages.Insert(l_i, l_tabTMP)
                Else
                    Me.TabPages.Add(l_tabTMP)
                End If

                If l_blnIncrementSelectedIndex = True Then
                    Me.SelectedIndex += 1
                End If
            End If
        End If

    End Sub
End Class

''' <summary>
''' A tab page that carries a TabState colour, an optional specific colour, and its own Visible
''' flag. Changing that flag raises VisibilityChange, which VSCustomTabControl uses to move the page
''' in or out of its tabs.
''' </summary>
Public Class VSCustomTabPage
    Inherits TabPage

    Dim components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, then registers the page with the given
        ' container, when one is passed, so the container disposes it.
        MyClass.New()

        If Not (container Is Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'TabPage overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer component container only on an explicit Dispose. The base TabPage
        ' is always disposed, through Finally.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Read by PaintTabBackgroundGradient to choose the tab's gradient colours when no specific
    ''' colour is set.
    ''' </summary>
    Public Enum eTabState
        [Default]
        Information
        Warning
        Alert
    End Enum

    Private _TabState As eTabState
    Private _blnVisible As Boolean = True
    ''' <summary>
    ''' -1 means no position recorded yet; OnControlAdded and VisibilityChange set it only in that
    ''' state.
    ''' </summary>
    Private _shtOriginalIndex As Integer = -1
    ''' <summary>
    ''' Held as an ARGB integer; the initial value -1 is what PaintTabBackgroundGradient treats as
    ''' unset.
    ''' </summary>
    Private _intCouleurSpecifique As Integer = -1

    Public Event VisibilityChange(ByRef sender As Object, ByVal p_blnVisible As Boolean)

    ''' <summary>
    ''' The setter refreshes the owning control so the new state colour is painted.
    ''' </summary>
    Public Property TabState() As eTabState
        Get
            Return _TabState
        End Get
        Set(ByVal value As eTabState)
            _TabState = value
            If Me.Parent IsNot Nothing Then Me.Parent.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Hides TabPage.Visible with a flag of its own and does not change the base visibility. Hiding
    ''' works because the owner removes the page from its tabs. The event is raised only on an
    ''' actual change, so setting the same value twice does nothing.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return (_blnVisible)
        End Get
        Set(ByVal value As Boolean)
            If _blnVisible <> value Then
                _blnVisible = value
                RaiseEvent VisibilityChange(Me, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept out of designer serialization, so the index is worked out again at run time.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property OriginalIndex() As Integer
        Get
            Return (_shtOriginalIndex)
        End Get
        Set(ByVal value As Integer)
            _shtOriginalIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The getter rebuilds the Color from the stored ARGB value. The setter refreshes the owning
    ''' control so the new colour shows.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property CouleurSpecifique() As System.Drawing.Color
        Get
            Return (Color.FromArgb(_intCouleurSpecifique))
        End Get
        Set(ByVal value As Color)
            _intCouleurSpecifique = value.ToArgb()
            If Me.Parent IsNot Nothing Then Me.Parent.Refresh()
        End Set
    End Property

End Class
