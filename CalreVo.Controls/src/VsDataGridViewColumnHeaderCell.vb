' Draws and handles a custom DataGridView column header cell that can show an optional "+" add
' button, a sort glyph, vertical caption text and a 30-pixel group band above the caption. Paint
' shifts the cell rectangle below the band whenever the owning VSDataGridView reports a group, and
' stores the resulting rectangle in _CurrentBounds. OnClick and OnMouseDown test the grid's click
' position against those saved bounds, so a click is routed correctly only after at least one
' paint. Mouse movement toggles hover flags, and invalidating the header then redraws the button,
' the group or the cell background through Paint. A click outside the button and the group band
' cycles the column through ascending, descending and unsorted, or updates column selection.
Imports System.Drawing.Drawing2D

Public Class VsDataGridViewColumnHeaderCell
    Inherits DataGridViewColumnHeaderCell


#Region "Membres"
#Region "Propriétés"
    ''' <summary>
    ''' Group whose band is drawn above this header. It stays Nothing when the column belongs to no
    ''' group, which turns off every group hit test and group paint path.
    ''' </summary>
    Dim _oGroupe As VSDatagridViewHeaderGroup
    ''' <summary>
    ''' Caption drawn by DrawButton and DrawButtonPressed on top of the rounded add button.
    ''' </summary>
    Dim _strTexte As String = "+"
    Dim _blnDrawTextVertical As Boolean
    Dim _blnAddButtonVisible As Boolean
    ''' <summary>
    ''' Cell rectangle from the last Paint, already shifted below any group band; click hit tests
    ''' read it, so it is empty until the cell has been painted once.
    ''' </summary>
    Dim _CurrentBounds As Rectangle
    ''' <summary>
    ''' Cast to PushButtonState in PaintButton; only the copy constructor assigns it, and otherwise
    ''' it keeps the enum's default value.
    ''' </summary>
    Private _EtatBouton As ButtonState
  
#End Region
#Region "Variables"
#Region "Variable Color"
    ''' <summary>
    ''' Gray palette for the add button in its normal and hovered states. FromHex parses these when
    ''' each instance is created.
    ''' </summary>
    Private ButtonSelectedGlossyNorth As Color = FromHex("#A5A5A5")
    Private ButtonSelectedGlossySouth As Color = FromHex("#E5E5E5")
    Private ButtonSelectedBgOut As Color = FromHex("#D8D8D8")
    Private ButtonSelectedBgCenter As Color = FromHex("#B7B7B7")
    Private ButtonSelectedBorderOut As Color = FromHex("#787878")
    Private ButtonSelectedBorderIn As Color = FromHex("#D3D3D3")

    ''' <summary>
    ''' Palette used by DrawButtonPressed; these fields are public, so a caller can recolour the
    ''' pressed button on each cell.
    ''' </summary>
    Public ButtonPressedBgOut As Color = FromHex("#DBDBFF")
    Public ButtonPressedBgCenter As Color = FromHex("#93A5FF")
    Public ButtonPressedBorderOut As Color = FromHex("#4765FF")
    Public ButtonPressedBorderIn As Color = FromHex("#ADBDFF")
    Public ButtonPressedGlossyNorth As Color = FromHex("#7880C1")
    Public ButtonPressedGlossySouth As Color = FromHex("#C9D2FF")
#End Region
    ''' <summary>
    ''' Holds a SortOrder as its integer inside a ListSortDirection field, and the property casts it
    ''' back unchanged, so a new cell reads SortOrder.None (0).
    ''' </summary>
    Private _SortGlyphDirection As System.ComponentModel.ListSortDirection
    ''' <summary>
    ''' Set when the pointer is over the header body (not the button or group band); Paint then uses
    ''' a blue gradient and skips the gray selected fill.
    ''' </summary>
    Dim _blnHighLight As Boolean
    ''' <summary>
    ''' True while the pointer is over the add button; OnMouseMove invalidates the header only when
    ''' this value changes.
    ''' </summary>
    Private _blnButtonHighLight As Boolean
    ''' <summary>
    ''' Set by OnMouseDown on the button and cleared by OnMouseUp; while true, Paint draws the
    ''' pressed look whatever the hover state.
    ''' </summary>
    Private _blnButtonPressed As Boolean

    ''' <summary>
    ''' Lower limit in pixels for the preferred height before the group band is added; both
    ''' constructors set it to 25.
    ''' </summary>
    Private _minHeight As Integer
#End Region
#End Region
    ''' <summary>
    ''' Raised from OnClick; the add button event replaces all sorting and selection for that click,
    ''' while the group event fires before base click handling.
    ''' </summary>
    Public Event ButtonAddClick(ByRef sender As Object, ByRef e As DataGridViewCellEventArgs)
    Public Event GroupClick(ByRef sender As Object, ByRef e As DataGridViewCellEventArgs)
#Region "Constructeur et Destructeur"
    ''' <summary>
    ''' Copy constructor used by Clone; it carries over only the vertical text and add button flags,
    ''' so the group, sort direction, bounds and hover state start fresh.
    ''' </summary>
    Public Sub New(ByRef p_Header As VsDataGridViewColumnHeaderCell)
        DrawTextVertical = p_Header.DrawTextVertical
        AddButtonVisible = p_Header.AddButtonVisible
        _EtatBouton = ButtonState.Normal
        _minHeight = 25
    End Sub
    Public Sub New()
        _minHeight = 25
    End Sub
    ''' <summary>
    ''' Shadows rather than overrides, so it runs only when called through this type; it just drops
    ''' the group reference.
    ''' </summary>
    Public Shadows Sub Dispose()
        _oGroupe = Nothing
    End Sub
#End Region
#Region "Proprietes"
    Public Property DrawTextVertical() As Boolean
        Get
            Return _blnDrawTextVertical
        End Get
        Set(ByVal value As Boolean)
            _blnDrawTextVertical = value
        End Set
    End Property
    Public Property AddButtonVisible() As Boolean
        Get
            Return _blnAddButtonVisible
        End Get
        Set(ByVal value As Boolean)
            _blnAddButtonVisible = value

        End Set
    End Property
    ''' <summary>
    ''' Throws InvalidCastException if the cell sits in a grid that is not a VSDataGridView; most
    ''' members here rely on that grid.
    ''' </summary>
    Public ReadOnly Property VSDataGridView() As VSDataGridView
        Get
            Return DirectCast(Me.DataGridView, VSDataGridView)
        End Get
    End Property
    Public Property Groupe() As VSDatagridViewHeaderGroup
        Get
            Return _oGroupe
        End Get
        Set(ByVal value As VSDatagridViewHeaderGroup)
            _oGroupe = value
        End Set
    End Property
    ''' <summary>
    ''' Rectangle recorded by the last Paint; see _CurrentBounds.
    ''' </summary>
    Public ReadOnly Property CurrentBounds() As Rectangle
        Get
            Return _CurrentBounds
        End Get
    End Property
    ''' <summary>
    ''' Shadows the base property, so the grid's own sort glyph is never touched; OnClick and Paint
    ''' use only this stored value.
    ''' </summary>
    Public Shadows Property SortGlyphDirection() As SortOrder
        Get
            Return CType(_SortGlyphDirection, SortOrder)
        End Get
        Set(ByVal value As SortOrder)
            _SortGlyphDirection = CType(value, System.ComponentModel.ListSortDirection)
        End Set
    End Property
    ''' <summary>
    ''' Typed view of the owning column; it fails the same way as VSDataGridView if the column is
    ''' some other type.
    ''' </summary>
    Public Shadows ReadOnly Property OwningColumn() As VSDataGridViewColumn
        Get
            Return DirectCast(MyBase.OwningColumn, VSDataGridViewColumn)
        End Get
    End Property
#End Region
#Region "Évènements Redéfinis"
    Protected Overrides Sub OnContentClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnContentClick(e)
    End Sub
    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
    End Sub
    Protected Overrides Sub OnLeave(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnLeave(rowIndex, throughMouseClick)
    End Sub
    ''' <summary>
    ''' Routes one click to one of three zones: the add button, the group band, or the rest of the
    ''' header, which sorts and selects.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim pt As Point = Me.VSDataGridView.CurrentClickPosition
        Dim CurCellSortGlyphDirection As SortOrder
        If TestButtonBounds(pt, _CurrentBounds) Then
            RaiseEvent ButtonAddClick(Me, e)
        ElseIf TestGroupeBounds(pt, _CurrentBounds) Then

            ' The group band click also runs column selection, but it never sorts.
            RaiseEvent GroupClick(Me, e)
            MyBase.OnClick(e)
            If Me.VSDataGridView.ActivateColumnSelectionOnClick Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    Me.VSDataGridView.ColumnSelectionAdd(Me.ColumnIndex)
                ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                    Me.VSDataGridView.ColumnSelectionRange(Me.ColumnIndex)
                Else
                    Me.VSDataGridView.ColumnSelectionChange(Me.ColumnIndex)
                End If
            End If
        Else

            ' Base click handling runs before the sort checks, so it still happens when the resize
            ' exit below returns early.
            MyBase.OnClick(e)

            Dim bAddSort As Boolean
            ' Alt makes the click add or remove this column as an extra sort key instead of
            ' replacing the grid's sort.
            bAddSort = My.Computer.Keyboard.AltKeyDown

            ' A click that ends a column resize (cursor still SizeWE) must not sort or change
            ' selection.
            If Me.VSDataGridView.Cursor = Cursors.SizeWE Then Exit Sub

            ' Ctrl and Shift are kept for selection, so they skip sorting; columns marked
            ' NotSortable or with an active relation are skipped too.
            If Not My.Computer.Keyboard.CtrlKeyDown AndAlso Not My.Computer.Keyboard.ShiftKeyDown _
                AndAlso Me.OwningColumn.SortMode <> DataGridViewColumnSortMode.NotSortable _
                AndAlso Not Me.OwningColumn.RelationActive Then
                ' Sorting needs bound data or a linked sort column; -1 means no link.
                If Me.OwningColumn.IsDataBound OrElse Me.OwningColumn.SortedLinkColumn <> -1 Then
#Region "Tri"
                    ' The stored glyph drives a three-step cycle: None to Ascending to Descending
                    ' and back to None. The glyph is updated after the grid call, so it shows the
                    ' new state on the next paint.
                    CurCellSortGlyphDirection = Me.SortGlyphDirection
                    Select Case CurCellSortGlyphDirection
                        Case SortOrder.None
                            ' Programmatic mode lets the grid's own Sort/AddSort calls run while
                            ' this cell manages the glyph.
                            Me.OwningColumn.SortMode = DataGridViewColumnSortMode.Programmatic
                            If bAddSort Then
                                Me.VSDataGridView.AddSort(Me.OwningColumn, System.ComponentModel.ListSortDirection.Ascending)
                            Else
                                Me.VSDataGridView.Sort(Me.OwningColumn, System.ComponentModel.ListSortDirection.Ascending)
                            End If
                            Me.SortGlyphDirection = SortOrder.Ascending
                        Case SortOrder.Ascending
                            Me.OwningColumn.SortMode = DataGridViewColumnSortMode.Programmatic
                            If bAddSort Then
                                Me.VSDataGridView.AddSort(Me.OwningColumn, System.ComponentModel.ListSortDirection.Descending)
                            Else
                                Me.VSDataGridView.Sort(Me.OwningColumn, System.ComponentModel.ListSortDirection.Descending)
                            End If
                            Me.SortGlyphDirection = SortOrder.Descending
                        ' Leaving descending either removes only this column's key (Alt) or clears
                        ' every sort in the grid.
                        Case SortOrder.Descending
                            If bAddSort Then
                                Me.VSDataGridView.RemoveSort(Me.OwningColumn)
                            Else
                                Me.VSDataGridView.UnSort()
                            End If
                            Me.SortGlyphDirection = SortOrder.None
                    End Select
#End Region
                End If
            End If

            ' Selection follows sorting on the same click: Ctrl adds this column, Shift extends a
            ' range to it, and a plain click replaces the selection.
            If Me.VSDataGridView.ActivateColumnSelectionOnClick Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    Me.VSDataGridView.ColumnSelectionAdd(Me.ColumnIndex)
                ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                    Me.VSDataGridView.ColumnSelectionRange(Me.ColumnIndex)
                Else
                    Me.VSDataGridView.ColumnSelectionChange(Me.ColumnIndex)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Marks the add button as pressed for Paint. Presses in the group band are swallowed so the
    ''' base header does not react; all other presses go to the base.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        Dim pt As Point = Me.VSDataGridView.CurrentClickPosition
        If TestButtonBounds(pt, _CurrentBounds) Then
            _blnButtonPressed = True
        ElseIf TestGroupeBounds(pt, _CurrentBounds) Then

        Else
            MyBase.OnMouseDown(e)
        End If

    End Sub
    ''' <summary>
    ''' Clears the body highlight on enter and leave; OnMouseMove sets it again once the pointer's
    ''' zone is known.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter(ByVal rowIndex As Integer)
        _blnHighLight = False
        MyBase.OnMouseEnter(rowIndex)
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal rowIndex As Integer)
        _blnHighLight = False
        MyBase.OnMouseLeave(rowIndex)
    End Sub
    ''' <summary>
    ''' Clears the pressed look on any release, whether or not the pointer is still over the button.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        _blnButtonPressed = False
        MyBase.OnMouseUp(e)
    End Sub
    ''' <summary>
    ''' Works out which zone is under the pointer and invalidates only when a hover state changes,
    ''' so plain movement does not repaint on every event.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        ' While a column is being resized, hover tracking is skipped so highlights stay as they
        ' were.
        If Me.VSDataGridView.Resizing Then
            MyBase.OnMouseMove(e)
            Return
        End If

        ' e.Location is relative to the cell, so the test uses a rectangle at the origin with the
        ' cell's size rather than _CurrentBounds.
        Dim blnUpdateNeeded As Boolean = TestButtonBounds(e.Location, New Rectangle(0, 0, Me.Size.Width, Me.Size.Height))
        _blnHighLight = False
        ' Invalidate only on a change: leaving the button clears its highlight, and entering it
        ' sets the highlight.
        If _blnButtonHighLight Then
            If Not blnUpdateNeeded Then
                _blnButtonHighLight = False
                Me.VSDataGridView.InvalidateCell(OwningColumn.HeaderCell)
            End If
        ElseIf blnUpdateNeeded Then
            _blnButtonHighLight = True
            Me.VSDataGridView.InvalidateCell(OwningColumn.HeaderCell)
        End If

        ' Outside the button, the group band (top 30 pixels) is tested next; otherwise the pointer
        ' is over the header body.
        If Not blnUpdateNeeded Then
            blnUpdateNeeded = TestGroupeBounds(e.Location, New Rectangle(0, 0, Me.Size.Width, Me.Size.Height))
            If Groupe IsNot Nothing Then
                If blnUpdateNeeded Then
                    If Not Groupe.HighLight Then
                        Groupe.HighLight = True
                        Me.VSDataGridView.Groupes.Invalidate()
                    End If
                Else
                    If Groupe.HighLight Then
                        Groupe.HighLight = False
                        Me.VSDataGridView.Groupes.Invalidate()
                    End If
                    ' In the body with a group present: the group highlight is dropped and the
                    ' header is invalidated so the body gradient appears.
                    _blnHighLight = True
                    Me.VSDataGridView.InvalidateCell(OwningColumn.HeaderCell)
                End If
            Else
                ' With no group, the body flag is set but the cell is not invalidated here; it
                ' takes effect on the next repaint.
                _blnHighLight = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' These unshare hooks also reset the body highlight, so any row-unsharing decision by the grid
    ''' starts with no highlight.
    ''' </summary>
    Protected Overrides Function MouseLeaveUnsharesRow(ByVal rowIndex As Integer) As Boolean
        _blnHighLight = False
        Return MyBase.MouseLeaveUnsharesRow(rowIndex)
    End Function
    Protected Overrides Function MouseMoveUnsharesRow(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) As Boolean
        _blnHighLight = False
        Return MyBase.MouseMoveUnsharesRow(e)
    End Function
    Protected Overrides Function EnterUnsharesRow(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean) As Boolean
        Return MyBase.EnterUnsharesRow(rowIndex, throughMouseClick)
    End Function
    Protected Overrides Function LeaveUnsharesRow(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean) As Boolean
        Return MyBase.LeaveUnsharesRow(rowIndex, throughMouseClick)
    End Function
    Protected Overrides Function MouseEnterUnsharesRow(ByVal rowIndex As Integer) As Boolean
        _blnHighLight = False
        Return MyBase.MouseEnterUnsharesRow(rowIndex)
    End Function
#End Region
    ''' <summary>
    ''' Hit test for the 16x16 add button, placed 2 pixels in from the right and bottom edges.
    ''' Example: bounds X=100, W=80, Y=30, H=25 gives a button at (162,37) covering x 162–177 and y
    ''' 37–52. It is always false when the button is hidden.
    ''' </summary>
    Private Function TestButtonBounds(ByVal p_Point As Point, ByVal bounds As Rectangle) As Boolean
        Dim ButtonBounds As Rectangle
        If _blnAddButtonVisible Then
            ButtonBounds.X = bounds.Right - 18
            ButtonBounds.Y = bounds.Bottom - 18
            ButtonBounds.Width = 16
            ButtonBounds.Height = 16
            If ButtonBounds.Contains(p_Point) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Hit test for the group band: the strip from y=0 to y=29 across the column width, whatever
    ''' bounds.Y is. It is always false when the cell has no group.
    ''' </summary>
    Private Function TestGroupeBounds(ByVal p_Point As Point, ByVal bounds As Rectangle) As Boolean
        Dim GroupeBounds As Rectangle
        If Groupe IsNot Nothing Then
            GroupeBounds.X = bounds.X
            ' Y is fixed at 0 because Paint has already moved the saved bounds down by 30, so the
            ' band lies above them.
            GroupeBounds.Y = 0
            GroupeBounds.Width = bounds.Width
            GroupeBounds.Height = 30
            If GroupeBounds.Contains(p_Point) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Required for the grid's column templating; see the copy constructor for which settings
    ''' survive.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New VsDataGridViewColumnHeaderCell(Me)
    End Function

#Region "Evènements Implémentés"
    ''' <summary>
    ''' Paints the header in layers: the background, the base border and focus, the caption, the add
    ''' button, the sort glyph, the group band, the copy marker and the separator lines. Later
    ''' layers draw over earlier ones.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal dataGridViewElementState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        Dim blnGroupExiste As Boolean = Me.VSDataGridView.GroupExiste
        Dim newCellStyle As New DataGridViewCellStyle(cellStyle)
        Dim g As Graphics
        Dim HeaderHeightPadding As Integer
        ' Drawing with a group moves the cell area below the 30-pixel band; the band itself is
        ' painted later by the group or by Paint_Blank_Header.
        If blnGroupExiste Then
            cellBounds.Height -= 30
            cellBounds.Y += 30
        End If
        ' Content parts are left out so the base never draws its own caption or sort glyph; this
        ' method draws both itself.
        paintParts = System.Windows.Forms.DataGridViewPaintParts.Background Or System.Windows.Forms.DataGridViewPaintParts.Border Or System.Windows.Forms.DataGridViewPaintParts.Focus Or System.Windows.Forms.DataGridViewPaintParts.SelectionBackground

        ' The hover gradient runs from top to bottom (angle 90) over the shifted cell area.
        If _blnHighLight Then
            Dim Color1 As Color
            Dim Color2 As Color
            Color1 = Color.FromArgb(227, 247, 255)
            Color2 = Color.FromArgb(183, 231, 251)
            Using b As New LinearGradientBrush(cellBounds, Color1, Color2, 90.0F)
                g = graphics
                g.FillRectangle(b, cellBounds)
            End Using
            paintParts = (paintParts And Not System.Windows.Forms.DataGridViewPaintParts.Background)
        End If
        'Fond commun a tout l'entête de colonne' 
        If OwningColumn.Selected And Not _blnHighLight Then
            ' A selected column gets a gray background unless the pointer is over its body.
            newCellStyle.BackColor = Color.Gray
        Else
            newCellStyle.BackColor = OwningColumn.DefaultBackColor
        End If
        g = graphics
        g.FillRectangle(New SolidBrush(newCellStyle.BackColor), cellBounds)
        paintParts = (paintParts And Not System.Windows.Forms.DataGridViewPaintParts.Background)
        ' The base draws only border, focus and selection background, and empty strings are passed
        ' in case the content flags are set.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, dataGridViewElementState, "", "", errorText, cellStyle, advancedBorderStyle, paintParts)
        ' Saved after the group shift, so OnClick tests button positions against the same
        ' rectangle the button is drawn in.
        _CurrentBounds.Width = cellBounds.Width
        _CurrentBounds.Height = cellBounds.Height
        _CurrentBounds.X = cellBounds.X
        _CurrentBounds.Y = cellBounds.Y
        ' The caption is drawn rotated rather than through the base, because the base cannot draw
        ' vertical text.
        If _blnDrawTextVertical Then    'Ecris Text Vertical '
            Dim left As Integer = cellBounds.Left
            ' The three transforms are appended in order: offset by the clip origin, rotate by −90
            ' degrees, then move the origin to near the bottom-left of the cell. Text drawn at
            ' (0,0) therefore runs upward from the bottom edge.
            graphics.TranslateTransform(-clipBounds.X, clipBounds.Y, MatrixOrder.Append)
            graphics.RotateTransform(-90, MatrixOrder.Append)
            If Me.VSDataGridView.RowHeadersVisible Then
                HeaderHeightPadding = Me.VSDataGridView.RowHeadersWidth
            Else
                HeaderHeightPadding = 0
            End If

            ' The row header width and 5 more pixels are taken off the vertical start point.
            graphics.TranslateTransform(_CurrentBounds.X, _CurrentBounds.Y + _CurrentBounds.Height - (HeaderHeightPadding) - 5, MatrixOrder.Append)
            graphics.DrawString(CStr(value), cellStyle.Font, Brushes.Black, New Point(0, 0), New StringFormat(StringFormatFlags.NoClip))
            ' Clears the whole transform so the button, glyph and group that follow are drawn in
            ' plain coordinates.
            graphics.ResetTransform()

        Else
            ' Without a group the padding stays 0, so the caption is centred in the full header
            ' height.
            If blnGroupExiste Then HeaderHeightPadding = 30
            Dim textSize As SizeF = MyBase.MeasureTextSize(graphics, CStr(Me.Value), cellStyle.Font, System.Windows.Forms.TextFormatFlags.Default)
            ' The caption is centred in the header height below the band. For header height 55, band
            ' 30 and text height 15: y = 30 + (55 − 45) / 2 = 35. Width and height each lose one
            ' pixel to stay inside the border. (Mono passes the whole grid's clip, not the header strip's.)
            graphics.DrawString(CStr(value), cellStyle.Font, Brushes.Black, New Rectangle(cellBounds.Left + 3, CInt(HeaderHeightPadding + (Me.VSDataGridView.ColumnHeadersHeight - (HeaderHeightPadding + textSize.Height)) / 2), cellBounds.Width - 1, cellBounds.Height - 1), New StringFormat(StringFormatFlags.NoWrap))

        End If
        ' Pressed takes priority over hover; the hover gloss appears only while the mouse button
        ' is up.
        If _blnAddButtonVisible Then
            If _blnButtonHighLight And Not _blnButtonPressed Then
                DrawButton(graphics, cellBounds, Corners.All, True)
            ElseIf _blnButtonPressed Then
                DrawButtonPressed(graphics, cellBounds, Corners.All)
            Else
                DrawButton(graphics, cellBounds, Corners.All, False)
            End If
        End If

        'Ecris les ascenseurs 
        Select Case SortGlyphDirection
            ' No glyph is drawn for None, so an unsorted column shows no arrow at all.
            Case SortOrder.Ascending, SortOrder.Descending
                Paint_Sort_Glyph(graphics, clipBounds, cellBounds)
            Case SortOrder.None
        End Select

        'Ecris le Groupe
        If Me.Groupe IsNot Nothing Then
            ' The group paints its own band using the shifted cell bounds; when a grid has groups,
            ' a column without one still gets a blank band so the headers line up.
            Groupe.Paint(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)
        Else
            If blnGroupExiste Then
                VSDatagridViewHeaderGroup.Paint_Blank_Header(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle)
            End If
        End If
        ' A 2-pixel blue line just above the bottom edge marks a column flagged as copied.
        If OwningColumn.Copied Then
            Using pn As New Pen(Brushes.Blue, 2.0F)
                graphics.DrawLine(pn, New Point(cellBounds.Right, cellBounds.Bottom - 2), New Point(cellBounds.Left, cellBounds.Bottom - 2))
            End Using

        End If
        ' A light gray line on the right edge with a white line beside it forms the column
        ' separator. It is drawn last so nothing covers it.
        g.DrawLine(Drawing.Pens.LightGray, cellBounds.Right - 1, cellBounds.Top + 1, cellBounds.Right - 1, cellBounds.Bottom - 2)
        g.DrawLine(Drawing.Pens.White, cellBounds.Right, cellBounds.Top + 1, cellBounds.Right, cellBounds.Bottom - 2)


        newCellStyle = Nothing
    End Sub
#Region "Sort Glyph Clone"

    ''' <summary>
    ''' Fills a small triangle in a 16x16 box at the bottom-right, moved left by 18 pixels when the
    ''' add button takes the corner. Example: no button, cellBounds Right=180, Bottom=55 gives a box
    ''' at (164,39); ascending gives the points (168,51), (172,43) and (176,51).
    ''' </summary>
    Private Sub Paint_Sort_Glyph(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle)
        Dim StandardButtonGlyphWidth As Integer = 16
        Dim StandardButtonGlyphHeight As Integer = 16
        Dim StandardButtonGlyphPadding As Integer = 4
        Dim StandardButtonGlyphBounds As Rectangle
        If _blnAddButtonVisible Then
            StandardButtonGlyphBounds.X = cellBounds.Right - 18 - StandardButtonGlyphWidth
            StandardButtonGlyphBounds.Y = cellBounds.Bottom - 18
            StandardButtonGlyphBounds.Width = StandardButtonGlyphWidth
            StandardButtonGlyphBounds.Height = StandardButtonGlyphHeight
        Else
            ' Without the button the glyph sits flush in the corner, with no 2-pixel margin.
            StandardButtonGlyphBounds.X = cellBounds.Right - StandardButtonGlyphWidth
            StandardButtonGlyphBounds.Y = cellBounds.Bottom - StandardButtonGlyphHeight
            StandardButtonGlyphBounds.Width = StandardButtonGlyphWidth
            StandardButtonGlyphBounds.Height = StandardButtonGlyphHeight
        End If

        Using p As New System.Drawing.Drawing2D.GraphicsPath
            Select Case SortGlyphDirection
                Case SortOrder.Ascending
                    ' Ascending points up: the base is 4 pixels above the box bottom and the apex
                    ' is 4 pixels below the top, 8 pixels in from the left.
                    p.AddPolygon(New Point() {New Point(StandardButtonGlyphBounds.Left + StandardButtonGlyphPadding, StandardButtonGlyphBounds.Bottom - StandardButtonGlyphPadding), New Point(StandardButtonGlyphBounds.Left + 8, StandardButtonGlyphBounds.Top + StandardButtonGlyphPadding), New Point(StandardButtonGlyphBounds.Right - StandardButtonGlyphPadding, StandardButtonGlyphBounds.Bottom - StandardButtonGlyphPadding), New Point(StandardButtonGlyphBounds.Left + StandardButtonGlyphPadding, StandardButtonGlyphBounds.Bottom - StandardButtonGlyphPadding)})
                Case SortOrder.Descending
                    ' Descending points down: the base is 5 pixels below the top and the apex is 4
                    ' pixels above the bottom.
                    p.AddPolygon(New Point() {New Point(StandardButtonGlyphBounds.Left + StandardButtonGlyphPadding, StandardButtonGlyphBounds.Top + StandardButtonGlyphPadding + 1), New Point(StandardButtonGlyphBounds.Left + 8, StandardButtonGlyphBounds.Bottom - StandardButtonGlyphPadding), New Point(StandardButtonGlyphBounds.Right - StandardButtonGlyphPadding, StandardButtonGlyphBounds.Top + StandardButtonGlyphPadding + 1), New Point(StandardButtonGlyphBounds.Left + StandardButtonGlyphPadding, StandardButtonGlyphBounds.Top + StandardButtonGlyphPadding + 1)})
            End Select
            graphics.FillPath(Brushes.DarkGray, p)
        End Using
    End Sub
#End Region
    ''' <summary>
    ''' Draws the add button with ButtonRenderer in the same 16x16 bottom-right box that DrawButton
    ''' uses, adding a glossy top strip on hover when visual styles are on.
    ''' </summary>
    Private Sub PaintButton(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal dataGridViewElementState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        Dim buttonBounds As Rectangle
        buttonBounds.X = cellBounds.Right - 18
        buttonBounds.Y = cellBounds.Bottom - 18
        buttonBounds.Width = 16
        buttonBounds.Height = 16
        Dim buttonCorners As Corners = Corners.All
        Dim bounds As Rectangle = Rectangle.FromLTRB(buttonBounds.Left, buttonBounds.Top, buttonBounds.Right - 1, buttonBounds.Bottom - 1)

        ' Gross bounds for the button
        Dim outerBorderRect As Rectangle = Rectangle.FromLTRB(buttonBounds.Left + 1, _
                                                          buttonBounds.Top + 1, _
                                                          buttonBounds.Right - 2, _
                                                          buttonBounds.Bottom - 2)
        ' The gloss covers the top 36% of the box: 16 × 0.36 = 5.76 rounds to 6, so it spans Top+1
        ' to Top+6.
        Dim glossyRect As Rectangle = Rectangle.FromLTRB(buttonBounds.Left + 1, _
                                                          buttonBounds.Top + 1, _
                                                          buttonBounds.Right - 2, _
                                                          buttonBounds.Top + Convert.ToInt32(buttonBounds.Height * 0.36))

        ' The hover gloss is filled before ButtonRenderer paints, so the rendered button draws
        ' over it.
        If Application.RenderWithVisualStyles Then
            Dim button_State As ButtonState
            button_State = ButtonState.Normal

            If _blnButtonHighLight Then
                Using glossyPath As GraphicsPath = RoundRectangle(glossyRect, 3, buttonCorners And Corners.NorthWest Or buttonCorners And Corners.NorthEast)
                    Using glossyBrush As LinearGradientBrush = New LinearGradientBrush(glossyRect, ButtonSelectedGlossyNorth, ButtonSelectedGlossySouth, 90.0F)
                        glossyBrush.WrapMode = WrapMode.TileFlipXY
                        graphics.FillPath(glossyBrush, glossyPath)
                    End Using
                End Using
            End If

            ButtonRenderer.DrawButton(graphics, buttonBounds, "+", cellStyle.Font, False, CType(_EtatBouton, System.Windows.Forms.VisualStyles.PushButtonState))
        Else
            Dim p_IncX As Integer = 0
            Dim etat_Bouton As ButtonState
            etat_Bouton = ButtonState.Normal
            ButtonRenderer.DrawButton(graphics, buttonBounds, "+", cellStyle.Font, False, CType(_EtatBouton, System.Windows.Forms.VisualStyles.PushButtonState))
            ' The classic-style path also draws a small downward triangle. For a box at (162,37)
            ' the points are (169,48), (166,44) and (173,44).
            graphics.FillPolygon(SystemBrushes.ControlText, New Point() {New Point(buttonBounds.Width \ 2 + buttonBounds.Left - 1 + p_IncX, buttonBounds.Height * 3 \ 4 + buttonBounds.Top - 1 + p_IncX), New Point(buttonBounds.Width \ 4 + buttonBounds.Left + p_IncX, buttonBounds.Height \ 2 + buttonBounds.Top - 1 + p_IncX), New Point(buttonBounds.Width * 3 \ 4 + buttonBounds.Left - 1 + p_IncX, buttonBounds.Height \ 2 + buttonBounds.Top - 1 + p_IncX)})
        End If


    End Sub

#End Region
    ''' <summary>
    ''' Flags for which corners RoundRectangle rounds. The bits start at 2 (1 &lt;&lt; 1), so None
    ''' is 0 and All is 30.
    ''' </summary>
    Public Enum Corners
        None = 0
        NorthWest = 1 << 1
        NorthEast = 1 << 2
        SouthEast = 1 << 3
        SouthWest = 1 << 4
        All = NorthWest Or NorthEast Or SouthEast Or SouthWest

        ''' <summary>
        ''' Shorthand for pairs of corners, such as the two top corners used for glossy strips and
        ''' shadows.
        ''' </summary>
        North = NorthWest Or NorthEast
        South = SouthWest Or SouthEast
        East = NorthEast Or SouthEast
        West = NorthWest Or SouthWest
    End Enum
    ''' <summary>
    ''' Draws the normal or hovered "+" button as a rounded 16x16 box anchored 2 pixels in from the
    ''' bottom-right of the given bounds. The fill, the radial gradient, two borders, an optional
    ''' gloss and the caption are drawn in that order.
    ''' </summary>
    Public Sub DrawButton(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal corners__1 As Corners, ByVal p_blnSelect As Boolean)
        ' An empty cell rectangle draws nothing at all.
        If bounds.Height > 0 AndAlso bounds.Width > 0 Then
            Dim ButtonBounds As Rectangle
            ButtonBounds.X = bounds.Right - 18
            ButtonBounds.Y = bounds.Bottom - 18
            ButtonBounds.Width = 16
            ButtonBounds.Height = 16
            bounds = ButtonBounds
            ' FromLTRB with Right−1 and Bottom−1 gives a 15x15 outline, so the pen stays inside
            ' the 16-pixel box. The inner border is inset one more pixel on each side.
            Dim outerRect As Rectangle = Rectangle.FromLTRB(bounds.Left, _
                                                      bounds.Top, _
                                                      bounds.Right - 1, _
                                                      bounds.Bottom - 1)

            ' Gross bounds for the button
            Dim outerBorderRect As Rectangle = Rectangle.FromLTRB(bounds.Left + 1, _
                                                          bounds.Top + 1, _
                                                          bounds.Right - 2, _
                                                          bounds.Bottom - 2)
            Dim glossyRect As Rectangle = Rectangle.FromLTRB(bounds.Left + 1, _
                                                          bounds.Top + 1, _
                                                          bounds.Right - 2, _
                                                          bounds.Top + Convert.ToInt32(bounds.Height * 0.36))
            ' Carve out the corners
            Using outerRectPath As GraphicsPath = RoundRectangle(outerRect, 3, corners__1)

                ' Fill the background
                Using bgBrush As New SolidBrush(ButtonSelectedBgOut)
                    g.FillPath(bgBrush, outerRectPath)
                End Using
                ' Draw background gradient
                Using bgGradientPath As New GraphicsPath()
                    ' The gradient ellipse is twice the button height and centred on the bottom
                    ' edge, so the centre colour rises from the bottom and fades toward the outer
                    ' colour.
                    bgGradientPath.AddEllipse(New Rectangle(bounds.Left, bounds.Top, bounds.Width, bounds.Height * 2))
                    bgGradientPath.CloseFigure()
                    Using bgGradientBrush As New PathGradientBrush(bgGradientPath)
                        bgGradientBrush.WrapMode = WrapMode.Clamp
                        bgGradientBrush.CenterPoint = New PointF(Convert.ToSingle(bounds.Left + bounds.Width / 2), Convert.ToSingle(bounds.Bottom))
                        bgGradientBrush.CenterColor = ButtonSelectedBgCenter
                        bgGradientBrush.SurroundColors = New Color() {ButtonSelectedBgOut}
                        Dim blend As New Blend(3)
                        blend.Factors = New Single() {0F, 0.8F, 0F}
                        blend.Positions = New Single() {0F, 0.3F, 1.0F}
                        ' The fill is clipped to the bounding box of the rounded path intersected
                        ' with the current clip, and the saved clip is then restored so later
                        ' drawing is not limited to the button.
                        Dim savedClip As Region = g.Clip
                        Dim newClip As New Region(outerRectPath)
                        newClip.Intersect(savedClip)
                        g.SetClip(newClip.GetBounds(g))
                        g.FillPath(bgGradientBrush, bgGradientPath)
                        g.Clip = savedClip
                        newClip.Dispose()
                    End Using
                End Using
                ' Draw the outside border
                Using outerBorderColor As New Pen(ButtonSelectedBorderOut)
                    g.DrawPath(outerBorderColor, outerRectPath)
                End Using
            End Using
            ' Draw the inside border highlight
            Using outerBorderPath As GraphicsPath = RoundRectangle(outerBorderRect, 3, corners__1)
                Using innerBorderColor As New Pen(ButtonSelectedBorderIn)
                    g.DrawPath(innerBorderColor, outerBorderPath)
                End Using
            End Using
            ' If the button is not pressed, draw the glossy highlight
            If p_blnSelect Then
                ' (c And NW) Or (c And NE) keeps only the top corners that were asked for, so the
                ' gloss is rounded at the top and square at the bottom.
                Using glossyPath As GraphicsPath = RoundRectangle(glossyRect, 3, corners__1 And Corners.NorthWest Or corners__1 And Corners.NorthEast)
                    Using glossyBrush As New LinearGradientBrush(glossyRect, ButtonSelectedGlossyNorth, ButtonSelectedGlossySouth, 90.0F)
                        glossyBrush.WrapMode = WrapMode.TileFlipXY
                        g.FillPath(glossyBrush, glossyPath)
                    End Using
                End Using
            End If

            'Draw Button Text'
            bounds.Inflate(0, 2)
            ' The box is first grown 2 pixels up and down (16 to 20 high) so the 12-point caption
            ' fits with less cropping.
            Using f As New Font("Arial", 12.0F)
                g.DrawString(_strTexte, f, Brushes.Black, bounds)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Pressed version of DrawButton, using the pressed palette, with the gloss always drawn and a
    ''' top inner shadow added. Unlike DrawButton, it does not check for an empty rectangle.
    ''' </summary>
    Public Sub DrawButtonPressed(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal corners__1 As Corners)

        Dim ButtonBounds As Rectangle
        ButtonBounds.X = bounds.Right - 18
        ButtonBounds.Y = bounds.Bottom - 18
        ButtonBounds.Width = 16
        ButtonBounds.Height = 16
        bounds = ButtonBounds
        Dim outerRect As Rectangle = Rectangle.FromLTRB(bounds.Left, _
                                                  bounds.Top, _
                                                  bounds.Right - 1, _
                                                  bounds.Bottom - 1)

        ' Gross bounds for the button
        Dim outerBorderRect As Rectangle = Rectangle.FromLTRB(bounds.Left + 1, _
                                                      bounds.Top + 1, _
                                                      bounds.Right - 2, _
                                                      bounds.Bottom - 2)
        Dim glossyRect As Rectangle = Rectangle.FromLTRB(bounds.Left + 1, _
                                                      bounds.Top + 1, _
                                                      bounds.Right - 2, _
                                                      bounds.Top + Convert.ToInt32(bounds.Height * 0.36))
        ' Carve out the corners
        Using outerRectPath As GraphicsPath = RoundRectangle(outerRect, 3, corners__1)

            ' Fill the background
            Using bgBrush As New SolidBrush(ButtonPressedBgOut)
                g.FillPath(bgBrush, outerRectPath)
            End Using
            ' Draw background gradient
            Using bgGradientPath As New GraphicsPath()
                bgGradientPath.AddEllipse(New Rectangle(bounds.Left, bounds.Top, bounds.Width, bounds.Height * 2))
                bgGradientPath.CloseFigure()
                Using bgGradientBrush As New PathGradientBrush(bgGradientPath)
                    bgGradientBrush.WrapMode = WrapMode.Clamp
                    bgGradientBrush.CenterPoint = New PointF(Convert.ToSingle(bounds.Left + bounds.Width / 2), Convert.ToSingle(bounds.Bottom))
                    bgGradientBrush.CenterColor = ButtonPressedBgCenter
                    bgGradientBrush.SurroundColors = New Color() {ButtonPressedBgOut}
                    Dim blend As New Blend(3)
                    blend.Factors = New Single() {0F, 0.8F, 0F}
                    blend.Positions = New Single() {0F, 0.3F, 1.0F}
                    Dim savedClip As Region = g.Clip
                    Dim newClip As New Region(outerRectPath)
                    newClip.Intersect(savedClip)
                    g.SetClip(newClip.GetBounds(g))
                    g.FillPath(bgGradientBrush, bgGradientPath)
                    g.Clip = savedClip
                    newClip.Dispose()
                End Using
            End Using
            ' Draw the outside border
            Using outerBorderColor As New Pen(ButtonPressedBorderOut)
                g.DrawPath(outerBorderColor, outerRectPath)
            End Using
        End Using
        ' Draw the inside border highlight
        Using outerBorderPath As GraphicsPath = RoundRectangle(outerBorderRect, 3, corners__1)
            Using innerBorderColor As New Pen(ButtonPressedBorderIn)
                g.DrawPath(innerBorderColor, outerBorderPath)
            End Using
        End Using

        ' Same top-corner gloss as DrawButton, but drawn whatever the hover state.
        Using glossyPath As GraphicsPath = RoundRectangle(glossyRect, 3, corners__1 And Corners.NorthWest Or corners__1 And Corners.NorthEast)
            Using glossyBrush As New LinearGradientBrush(glossyRect, ButtonPressedGlossyNorth, ButtonPressedGlossySouth, 90.0F)
                glossyBrush.WrapMode = WrapMode.TileFlipXY
                g.FillPath(glossyBrush, glossyPath)
            End Using
        End Using

        'Draw Button Text '
        bounds.Inflate(0, 2)
        Using f As New Font("Arial", 12.0F)
            g.DrawString(_strTexte, f, Brushes.Black, bounds)
        End Using
        ' The shadow is drawn last, over the caption, across the 15x15 outline.
        DrawPressedShadow(g, outerRect)

    End Sub

    ''' <summary>
    ''' Reports content bounds that match the custom layout: 16 pixels wider for the button, width
    ''' and height swapped for vertical text, and 30 pixels taller when groups exist.
    ''' </summary>
    Protected Overrides Function GetContentBounds(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer) As System.Drawing.Rectangle

        If Not _blnAddButtonVisible AndAlso Not _blnDrawTextVertical Then
            GetContentBounds = MyBase.GetContentBounds(graphics, cellStyle, rowIndex)
        Else
            GetContentBounds = MyBase.GetContentBounds(graphics, cellStyle, rowIndex)
            If _blnAddButtonVisible Then
                ' Example: a base width of 60 becomes 76 with the button; vertical text then swaps
                ' it with the height.
                GetContentBounds.Width += 16
            End If

            If _blnDrawTextVertical Then
                Dim i As Integer = GetContentBounds.Width
                GetContentBounds.Width = GetContentBounds.Height
                GetContentBounds.Height = i
            End If
        End If
        ' Added in every case, including the plain path, because the band sits above whatever the
        ' base reports.
        If Me.VSDataGridView.GroupExiste Then GetContentBounds.Height += 30
    End Function
    ''' <summary>
    ''' Sizes the header from its measured caption, the group label, the button and the vertical
    ''' layout, then adds the group band and applies the column minimum width.
    ''' </summary>
    Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size

        Dim swap As Integer = 0

        ' The text is measured with a font 0.5 point larger, which leaves a little spare room. The
        ' temporary font is disposed right after measuring.
        Dim f As Font = New Font(cellStyle.Font.FontFamily, CSng(cellStyle.Font.Size + 0.5))

        Dim preferredSize As Size = MyBase.MeasureTextSize(graphics, OwningColumn.HeaderText, f, TextFormatFlags.Default)
        f.Dispose()
        ' Example: a caption measuring 60x15 is raised to a height of 25.
        If preferredSize.Height < _minHeight Then
            preferredSize.Height = _minHeight
        End If

        ' For the auto-size modes named here, the column also grows to fit its group label.
        If OwningColumn.AutoSizeWidth AndAlso OwningColumn.AutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill AndAlso OwningColumn.AutoSizeMode <> DataGridViewAutoSizeColumnMode.None AndAlso OwningColumn.AutoSizeMode <> DataGridViewAutoSizeColumnMode.NotSet AndAlso OwningColumn.AutoSizeMode <> DataGridViewAutoSizeColumnMode.AllCellsExceptHeader AndAlso Groupe IsNot Nothing Then
            preferredSize.Width = Math.Max(preferredSize.Width, MeasureTextSize(graphics, Groupe.Libelle, cellStyle.Font, TextFormatFlags.Default).Width)
        End If

        If Not _blnAddButtonVisible AndAlso Not _blnDrawTextVertical Then
            If Groupe IsNot Nothing Then
            End If
        Else
            ' A group spanning a single column must fit its label in this one header, with 5
            ' pixels to spare.
            If Groupe IsNot Nothing AndAlso Groupe.ColumnsCount = 1 Then preferredSize.Width = Math.Max(preferredSize.Width, MyBase.MeasureTextSize(graphics, Groupe.Libelle, cellStyle.Font, TextFormatFlags.Default).Width + 5)
            If _blnAddButtonVisible Then
                preferredSize.Width += 16
            End If

            ' Vertical text swaps the axes, then sets the height from the caption's width plus 5.
            ' The swapped-in width is overwritten by this step.
            If _blnDrawTextVertical Then
                swap = preferredSize.Width
                preferredSize.Width = preferredSize.Height
                preferredSize.Height = swap
                preferredSize.Height = MyBase.MeasureTextSize(graphics, CStr(Me.Value), cellStyle.Font, TextFormatFlags.Default).Width + 5
            End If
        End If
        ' Example: a preferred height of 25 becomes 55 when groups exist, which matches the height
        ' Paint removes for the band.
        If Me.VSDataGridView.GroupExiste Then preferredSize.Height += 30
        ''permet de verifier la width minimale
        preferredSize.Width = Math.Max(preferredSize.Width, OwningColumn.MinimumWidth)
        Return preferredSize
    End Function

    ''' <summary>
    ''' Builds a closed clockwise outline of r, rounding each corner that is flagged in corners__1
    ''' with an arc of the given radius; unflagged corners stay square.
    ''' </summary>
    Public Shared Function RoundRectangle(ByVal r As Rectangle, ByVal radius As Integer, _
                                           ByVal corners__1 As Corners) As GraphicsPath
        Dim path As New GraphicsPath()

        ' A flagged corner uses a full diameter box for its arc; an unflagged corner uses 0, so
        ' the neighbouring edges meet in a square corner. Example: radius 3 gives a 6-pixel arc
        ' box.
        Dim diameter As Integer = radius * 2
        Dim diameterNW As Integer = If((corners__1 And Corners.NorthWest) = Corners.NorthWest, diameter, 0)
        Dim diameterNE As Integer = If((corners__1 And Corners.NorthEast) = Corners.NorthEast, diameter, 0)
        Dim diameterSE As Integer = If((corners__1 And Corners.SouthEast) = Corners.SouthEast, diameter, 0)
        Dim diameterSW As Integer = If((corners__1 And Corners.SouthWest) = Corners.SouthWest, diameter, 0)

        ' The edges and arcs are added in order (top, NE, right, SE, bottom, SW, left, NW) so that
        ' the path links up into one outline.
        path.AddLine(r.Left + diameterNW, r.Top, r.Right - diameterNE, r.Top)

        If diameterNE > 0 Then
            ' Each arc sweeps 90 degrees, starting at −90 (NE), 0 (SE), 90 (SW) and 180 (NW).
            path.AddArc(Rectangle.FromLTRB(r.Right - diameterNE, r.Top, r.Right, r.Top + diameterNE), -90, 90)
        End If

        path.AddLine(r.Right, r.Top + diameterNE, r.Right, r.Bottom - diameterSE)

        If diameterSE > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Right - diameterSE, r.Bottom - diameterSE, r.Right, r.Bottom), 0, 90)
        End If

        path.AddLine(r.Right - diameterSE, r.Bottom, r.Left + diameterSW, r.Bottom)

        If diameterSW > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Left, r.Bottom - diameterSW, r.Left + diameterSW, r.Bottom), 90, 90)
        End If

        path.AddLine(r.Left, r.Bottom - diameterSW, r.Left, r.Top + diameterNW)

        If diameterNW > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Left, r.Top, r.Left + diameterNW, r.Top + diameterNW), 180, 90)
        End If

        path.CloseFigure()
        Return path
    End Function
    ''' <summary>
    ''' Parses a six-digit RGB hex string, with or without a leading "#", into an opaque Color.
    ''' </summary>
    Friend Shared Function FromHex(ByVal hex As String) As Color
        If hex.StartsWith("#") Then
            hex = hex.Substring(1)
        End If
        ' Any other length throws; a non-hex digit makes Int32.Parse throw a FormatException.
        If hex.Length <> 6 Then
            Throw New Exception("Color not valid")
        End If
        ' The digits are read in pairs as red, green and blue; FromArgb with three values sets
        ' alpha to 255.
        Return Color.FromArgb(Int32.Parse(hex.Substring(0, 2), Globalization.NumberStyles.HexNumber), Int32.Parse(hex.Substring(2, 2), Globalization.NumberStyles.HexNumber), Int32.Parse(hex.Substring(4, 2), Globalization.NumberStyles.HexNumber))
    End Function
    ''' <summary>
    ''' Darkens the top 4 pixels of r with a black gradient that fades from alpha 50 to fully
    ''' transparent going down, rounded only at the top corners.
    ''' </summary>
    Public Sub DrawPressedShadow(ByVal g As Graphics, ByVal r As Rectangle)

        Dim shadowRect As Rectangle = Rectangle.FromLTRB(r.Left, r.Top, r.Right, r.Top + 4)
        ' Carve out the shadow corners (allow enough room for the shadow to blur down)
        Using shadowPath As GraphicsPath = RoundRectangle(shadowRect, 3, Corners.North)
            ' Draw the shadow
            Using shadowBrush As New LinearGradientBrush(shadowRect, Color.FromArgb(50, Color.Black), Color.FromArgb(0, Color.Black), 90.0F)
                ' TileFlipXY keeps the gradient from wrapping a hard edge where the path touches
                ' the brush rectangle's border.
                shadowBrush.WrapMode = WrapMode.TileFlipXY
                g.FillPath(shadowBrush, shadowPath)
            End Using
        End Using
    End Sub

End Class
