' Replaces most of the grid's mouse handling with its own selection, column-resize and
' context-menu logic. OnMouseDown reads the hit-test type, the mouse button and the Shift/Ctrl
' state to change the selection. On right clicks it also rebuilds _cmsMenu from scratch and raises
' ContextMenuShow. OnCellMouseMove extends a drag selection using _sLastPosition. OnMouseMove and
' OnMouseUp work together through _blnresize, _intResizeColumn and _lastCursorPos: the first draws
' a guide line while the pointer drags, and the second turns the last guide position into a column
' width. Several handlers return at once while _blnSuspendLayout is set.
Partial Public Class VSDataGridView

    Inherits System.Windows.Forms.DataGridView

#Region "Déclarations"


#Region "Selection"



#End Region


#Region "Events"


#End Region

#End Region


    ''' <summary>
    ''' Extends the selection while the left button is held during a multi-select drag. The drag
    ''' must not be on a resize cursor, and _blnStartMultiSelect must be set. In any other state,
    ''' _sLastPosition is reset to -1/-1 so the next drag starts fresh.
    ''' </summary>
    Protected Overrides Sub OnCellMouseMove(ByVal p_EventArgs As DataGridViewCellMouseEventArgs)
        ' Returning here also leaves _sLastPosition unchanged.
        If _blnSuspendLayout Then Exit Sub
        If Me.MultiSelect Then
            If (p_EventArgs.Button And MouseButtons.Left) <> 0 AndAlso Not (Me.Cursor = Cursors.SizeWE) AndAlso _blnStartMultiSelect Then
                ' While a column resize is being dragged, neither the selection nor _sLastPosition
                ' is touched.
                If Not _blnresize Then
                    If _sLastSelection.Type = eDataGridViewTypeSelection.Cellule Then
                        ' The first move after a reset only records the position at the end of
                        ' this method; the range grows from the second move on. For example,
                        ' moving to row 3 column 2 records (3,2), and a later move to (3,3) calls
                        ' CellSelectionRange(3, 3, ...).
                        If _sLastPosition.Column <> -1 AndAlso _sLastPosition.Row <> -1 Then
                            ' Moves within the same cell fire repeatedly; this check keeps the
                            ' range call to one per cell change.
                            If _sLastPosition.Column <> p_EventArgs.ColumnIndex OrElse _sLastPosition.Row _
                                <> p_EventArgs.RowIndex Then
                                ' A different flag set is passed to CellSelectionRange when a cell
                                ' is being edited than when it is not.
                                If Me.IsCurrentCellInEditMode Then
                                    Me.CellSelectionRange(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, True, False, False)

                                Else
                                    Me.CellSelectionRange(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, False, True, True)

                                End If


                            End If
                        End If
                    Else
                        ' When the last selection was not by cell, the grid's SelectionMode
                        ' decides between a row range and a column range. The row range also
                        ' passes whether Ctrl is held.
                        If Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect Then

                            ' A move over the column header band gives row -1, and no row range is
                            ' attempted for it.
                            If p_EventArgs.RowIndex > -1 Then
                                Me.RowSelectionRange(p_EventArgs.RowIndex, My.Computer.Keyboard.CtrlKeyDown)
                            End If
                        Else
                            If Me.SelectionMode = DataGridViewSelectionMode.FullColumnSelect Then
                                Me.ColumnSelectionRange(p_EventArgs.ColumnIndex)
                            End If
                        End If
                    End If

                    ' Recorded after every drag move that is not a resize, whatever the selection
                    ' type. This gives the cell branch above its previous position.
                    _sLastPosition.Column = p_EventArgs.ColumnIndex
                    _sLastPosition.Row = p_EventArgs.RowIndex
                End If
            Else
                _sLastPosition.Column = -1
                _sLastPosition.Row = -1
            End If
        Else
            _sLastPosition.Column = -1
            _sLastPosition.Row = -1
        End If
    End Sub


    ''' <summary>
    ''' Invalidate(True) repaints the grid together with its child controls after any width change.
    ''' This includes the width set in OnMouseUp.
    ''' </summary>
    Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
        MyBase.OnColumnWidthChanged(e)
        Me.Invalidate(True)

    End Sub


    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal p_EventArgs As DataGridViewCellMouseEventArgs)

#Region "Select"
        ' A header click clears the begin and end selection indices, so no earlier range anchor is
        ' carried over.
        _BeginSelectionIndex = -1
        _EndSelectionIndex = -1
#End Region

        ' The clicked column is passed here; OnMouseClick passes -1 to the same method when the
        ' empty background is clicked.
        f_KeySearch_Init(p_EventArgs.ColumnIndex)

        ' The button is tested with a bit mask, so the right button counts even when other buttons
        ' are pressed too. The header coordinates from the event go into the raised arguments.
        If (p_EventArgs.Button And Windows.Forms.MouseButtons.Right) <> 0 Then
            RaiseEvent ColumnHeaderRightClick(Me, New VSCellPositionEventArgs(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, p_EventArgs.X, p_EventArgs.Y))


        End If
        ' The base call comes last, after the custom event, so ColumnHeaderMouseClick handlers see
        ' the key-search state already reset.
        MyBase.OnColumnHeaderMouseClick(p_EventArgs)

    End Sub

    ''' <summary>
    ''' A double-click starts editing only in EditProgrammatically mode, on a real cell, in a column
    ''' that is neither ReadOnly nor Bascule. Every other double-click on a data row raises the
    ''' custom DoubleClick event with zero coordinates and then calls the base handler. A header
    ''' double-click in that case raises neither.
    ''' </summary>
    Protected Overrides Sub OnCellDoubleClick(ByVal p_EventArgs As DataGridViewCellEventArgs)
        If _blnSuspendLayout Then Exit Sub

        If Me.IsCurrentCellInEditMode Then
            Me.EndEdit()
        End If

        Me.EndEdit()
        If Me.EditMode = DataGridViewEditMode.EditProgrammatically AndAlso p_EventArgs.RowIndex >= 0 AndAlso p_EventArgs.ColumnIndex >= 0 AndAlso Not Me.Columns(p_EventArgs.ColumnIndex).ReadOnly AndAlso Not Me.Columns(p_EventArgs.ColumnIndex).Bascule Then

            Dim _blnOK As Boolean = False

            ' If the first BeginEdit throws, it is tried once more. An exception from the second
            ' try propagates to the caller.
            Try
                _blnOK = Me.BeginEdit(False)

            Catch ex As Exception
                _blnOK = Me.BeginEdit(False)

            End Try

            If _blnOK Then

                ' The type test is exact, so only VsDataGridViewComboBoxEditingControl itself is
                ' left without explicit focus; a subclass of it would still receive Focus.
                If EditingControl.GetType Is GetType(VsDataGridViewComboBoxEditingControl) = False Then
                    EditingControl.Focus()


                End If
            End If

        Else

            If p_EventArgs.RowIndex > -1 Then

                RaiseEvent DoubleClick(Me, New VSCellPositionEventArgs(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, 0, 0))
                MyBase.OnCellDoubleClick(p_EventArgs)

            End If
        End If

    End Sub

    Protected Overrides Sub OnMouseClick(ByVal p_EventArgs As MouseEventArgs)

        ' The hit test runs before the suspend check, but nothing uses it while layout is
        ' suspended.
        Dim hti As DataGridView.HitTestInfo = Me.HitTest(p_EventArgs.X, p_EventArgs.Y)
        If _blnSuspendLayout Then Exit Sub

        ' OnMouseDown stores the same click position, so the field holds the latest press or click
        ' location.
        _CurrentClickPosition = p_EventArgs.Location


        ' The base handler, and with it the MouseClick event, runs only for clicks on cells and
        ' column headers.
        If hti.Type = DataGridViewHitTestType.Cell OrElse hti.Type = DataGridViewHitTestType.ColumnHeader Then
            MyBase.OnMouseClick(p_EventArgs)


        End If


        ' A click on the empty area outside rows and columns resets key search. On a right click
        ' it raises BackgroundRightClick with row and column -1.
        If hti.Type = DataGridViewHitTestType.None Then
            f_KeySearch_Init(-1)

            If (p_EventArgs.Button And Windows.Forms.MouseButtons.Right) <> 0 Then
                RaiseEvent BackgroundRightClick(Me, New VSCellPositionEventArgs(-1, -1, p_EventArgs.X, p_EventArgs.Y))


            End If
        End If

    End Sub


    Protected Overrides Sub OnScroll(ByVal e As ScrollEventArgs)
        MyBase.OnScroll(e)

        ' Only horizontal scrolling repaints Groupes. The Nothing check lets the grid scroll
        ' without it.
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            If Not Me.Groupes Is Nothing Then
                Me.Groupes.Invalidate()


            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs in three steps: the base handler first, then a cursor correction over column headers,
    ''' then the resize-drag tracking that draws the guide line.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim _lngPosition As Integer
        MyBase.OnMouseMove(e)


        Dim _HitTestInfo As System.Windows.Forms.DataGridView.HitTestInfo
        If e.Location.Y < Me.ColumnHeadersHeight Then
            _HitTestInfo = Me.HitTest(e.X, e.Y)
            ' Finds the column whose right edge lies within 6 pixels of the pointer. For a header
            ' with Left 100 and Right 180, x = 177 picks this column. x = 103 picks the column
            ' before it in display order. When this column is the first displayed scrolling
            ' column, the result is -1.
            If _HitTestInfo.Type = DataGridViewHitTestType.ColumnHeader Then

                ' Resize curseur
                If e.X > (Me.Columns(_HitTestInfo.ColumnIndex).GetHeaderCell.CurrentBounds.Right - 6) AndAlso e.X < (Me.Columns(_HitTestInfo.ColumnIndex).GetHeaderCell.CurrentBounds.Right + 6) Then
                    _lngPosition = _HitTestInfo.ColumnIndex

                ElseIf e.X > (Me.Columns(_HitTestInfo.ColumnIndex).GetHeaderCell.CurrentBounds.Left - 6) Then
                    If e.X < (Me.Columns(_HitTestInfo.ColumnIndex).GetHeaderCell.CurrentBounds.Left + 6) Then
                        If Me.FirstDisplayedScrollingColumnIndex = _HitTestInfo.ColumnIndex Then
                            _lngPosition = -1

                            'methode potentiellement bugué !!!
                        ElseIf getColumnByDisplayOrder(Me.Columns(_HitTestInfo.ColumnIndex).DisplayIndex - 1) IsNot Nothing Then
                            _lngPosition = getColumnByDisplayOrder(Me.Columns(_HitTestInfo.ColumnIndex).DisplayIndex - 1).Index


                        End If
                    End If
                End If
                ' The default cursor replaces whatever cursor is showing when no edge was found or
                ' that column cannot be resized by the user (Resizable False or Fill sizing). The
                ' resize test below then fails.
                If _lngPosition = -1 OrElse Me.Columns(_lngPosition).Resizable = DataGridViewTriState.False OrElse Me.Columns(_lngPosition).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                    Me.Cursor = Cursors.Default

                End If
            ElseIf _HitTestInfo.Type = DataGridViewHitTestType.TopLeftHeader Then
                Me.Cursor = Cursors.Default

            End If
        End If


        ' _intResizeColumn is set only in OnMouseDown. A resize drag therefore starts only after a
        ' left press on a header edge while the SizeWE cursor was showing.
        If Me.Cursor = Cursors.SizeWE AndAlso _intResizeColumn <> -1 AndAlso (e.Button And Windows.Forms.MouseButtons.Left) <> 0 Then
            _blnresize = True

        End If


        If (e.Button And Windows.Forms.MouseButtons.Left) <> 0 Then
            If _blnresize Then
                ' Draws a black vertical guide at the pointer, from just below the headers to the
                ' bottom, straight on the window. It then invalidates a one-pixel strip at the
                ' previous x so the old guide is erased on the next paint. Updating _lastCursorPos
                ' last lets the following move erase this line. OnMouseUp reads the same field as
                ' the final edge position.
                Dim _grfThis As Graphics = Graphics.FromHwnd(Me.Handle)
                _grfThis.DrawLine(Pens.Black, New Point(e.Location.X, Me.ColumnHeadersHeight + 1), New Point(e.Location.X, Me.Height))
                _grfThis.Dispose()
                Invalidate(New Rectangle(_lastCursorPos.X, Me.ColumnHeadersHeight + 1, 1, Me.Height))
                _lastCursorPos = e.Location
            End If
        Else
            ' Moving with the left button up ends any resize drag.
            _blnresize = False
        End If

    End Sub

    ' Mono begins editing on any click on the current cell; in EditProgrammatically mode only
    ' BeginEdit does, as in .NET.
    Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
        Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick AndAlso EditMode <> DataGridViewEditMode.EditProgrammatically)
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        Dim hti As HitTestInfo
        Dim _blnIsContextMenu As Boolean = False
        ' While layout is suspended, the base OnMouseDown is skipped as well, so a press changes
        ' neither selection nor current cell.
        If _blnSuspendLayout Then Exit Sub


        ' While a cell is being edited, the base handler processes the press. In CellSelect mode,
        ' editing may be restarted for EditOnSelect columns unless EditMode is EditOnEnter. In
        ' every selection mode the custom logic below is skipped.
        If Me.IsCurrentCellInEditMode Then

            MyBase.OnMouseDown(e)

            If Me.SelectionMode = DataGridViewSelectionMode.CellSelect Then

                If Me.EditMode <> DataGridViewEditMode.EditOnEnter AndAlso Me.Columns(Me.CurrentCell.ColumnIndex).EditOnSelect Then
                    Me.BeginEdit(False)


                End If
                Exit Sub
            End If
        Else


            _CurrentClickPosition = e.Location

            _blnSelectionEncours = True

            ' The menu is reattached and emptied on every press. Items from earlier right clicks
            ' never accumulate, and a left click leaves it empty.
            Me.ContextMenuStrip = _cmsMenu

            Me._cmsMenu.Items.Clear()
            Me._cmsMenu.Hide()


            hti = Me.HitTest(e.X, e.Y)

            ' Handles a plain press on a cell with no Shift or Ctrl held. Both indices must be
            ' valid, so header and background presses are excluded.
            If Not My.Computer.Keyboard.ShiftKeyDown AndAlso Not My.Computer.Keyboard.CtrlKeyDown AndAlso _
                hti.RowIndex <> -1 AndAlso hti.ColumnIndex <> -1 Then

                ' AndAlso binds tighter than OrElse, so this is true when no selection exists at
                ' all, or when the clicked cell is unselected and automatic selection on right
                ' click is enabled.
                If CurrentSelectionType = eDataGridViewTypeSelection.Aucun OrElse Not Me(hti.RowIndex)(hti.ColumnIndex).Selected AndAlso _blnAutomaticSelectionOnRightClick Then

                    ' A right press here selects the clicked row, column or cell. It sets
                    ' _blnIsContextMenu so the base OnMouseDown is not run at the end and does not
                    ' change this new selection.
                    If _blnAutomaticSelectionOnRightClick AndAlso (e.Button And MouseButtons.Right) <> 0 Then

                        Select Case SelectionMode
                            Case DataGridViewSelectionMode.FullRowSelect
                                If Not hti.Type = DataGridViewHitTestType.ColumnHeader Then
                                    _blnSelectionEncours = False
                                    Me.RowSelectionChange(hti.RowIndex)
                                    _blnIsContextMenu = True


                                End If
                            Case DataGridViewSelectionMode.FullColumnSelect
                                If hti.Type = DataGridViewHitTestType.ColumnHeader Then
                                    _blnSelectionEncours = False
                                    Me.ColumnSelectionChange(hti.RowIndex)
                                    _blnIsContextMenu = True


                                End If
                            Case Else
                                If hti.Type = DataGridViewHitTestType.Cell Then
                                    _blnSelectionEncours = False
                                    Me.CellSelectionChange(hti.RowIndex, hti.ColumnIndex)
                                    _blnIsContextMenu = True


                                End If
                        End Select


                    End If

                End If


            End If

            ' Second pass, chosen by hit type. A right press on an already selected cell keeps the
            ' whole selection as it is. A right press on an unselected cell replaces the selection
            ' according to SelectionMode and moves the current cell there.
            If hti.Type = DataGridViewHitTestType.Cell Then

                If (e.Button And MouseButtons.Right) <> 0 Then

                    If Me(hti.RowIndex)(hti.ColumnIndex).Selected Then
                        _blnSelectionEncours = False

                    Else
                        Select Case Me.SelectionMode

                            Case DataGridViewSelectionMode.FullRowSelect

                                If Not Me(hti.RowIndex).Selected Then
                                    Me.RowSelectionChange(hti.RowIndex)


                                End If
                            Case DataGridViewSelectionMode.FullColumnSelect

                                If Not Me.Columns(hti.ColumnIndex).Selected Then


                                    Me.ColumnSelectionChange(hti.ColumnIndex)
                                End If
                            Case Else
                                If Not Me(hti.RowIndex)(hti.ColumnIndex).Selected Then
                                    Me.CellSelectionChange(hti.RowIndex, hti.ColumnIndex)


                                End If
                        End Select
                        Me.CurrentCell = Me(hti.RowIndex)(hti.ColumnIndex)
                        _blnSelectionEncours = False
                    End If
                ElseIf (e.Button And MouseButtons.Left) <> 0 Then


                    ' Shift extends the selection as a range to the clicked row, column or cell.
                    ' The current cell moves only in cell selection modes.
                    If My.Computer.Keyboard.ShiftKeyDown Then

                        Select Case Me.SelectionMode

                            Case DataGridViewSelectionMode.FullRowSelect

                                Me.RowSelectionRange(hti.RowIndex, False)

                            Case DataGridViewSelectionMode.FullColumnSelect

                                Me.ColumnSelectionRange(hti.ColumnIndex)
                            Case Else
                                Me.CellSelectionRange(hti.RowIndex, hti.ColumnIndex, False, True, False)
                                Me.CurrentCell = Me(hti.RowIndex)(hti.ColumnIndex)
                        End Select
                        _blnSelectionEncours = False
                    Else

                        ' Ctrl toggles the clicked row, column or cell. The clicked cell's own
                        ' Selected state decides between remove and add, even in row or column
                        ' mode.
                        If My.Computer.Keyboard.CtrlKeyDown Then

                            If Me(hti.RowIndex)(hti.ColumnIndex).Selected Then
                                Select Case Me.SelectionMode
                                    Case DataGridViewSelectionMode.FullRowSelect
                                        Me.RowSelectionRemove(hti.RowIndex)

                                    Case DataGridViewSelectionMode.FullColumnSelect
                                        Me.ColumnSelectionRemove(hti.ColumnIndex)

                                    Case Else
                                        Me.CellSelectionRemove(hti.RowIndex, hti.ColumnIndex)
                                End Select
                            Else
                                Select Case Me.SelectionMode
                                    Case DataGridViewSelectionMode.FullRowSelect
                                        Me.RowSelectionAdd(hti.RowIndex)

                                    Case DataGridViewSelectionMode.FullColumnSelect
                                        Me.ColumnSelectionAdd(hti.ColumnIndex)

                                    Case Else
                                        Me.CellSelectionAdd(hti.RowIndex, hti.ColumnIndex)

                                End Select
                            End If
                            _blnSelectionEncours = False
                            ' Returning here skips the context menu, AllowDrop, the edit start and
                            ' the base OnMouseDown for Ctrl-clicks.
                            Exit Sub
                        Else
                            ' A plain left press replaces the selection with the clicked row,
                            ' column or cell. Only in cell modes does it also set the current
                            ' cell.
                            _blnSelectionEncours = False
                            Select Case Me.SelectionMode

                                Case DataGridViewSelectionMode.FullRowSelect
                                    Me.RowSelectionChange(hti.RowIndex)
                                Case DataGridViewSelectionMode.FullColumnSelect

                                    Me.ColumnSelectionChange(hti.ColumnIndex)

                                Case Else
                                    Me.CellSelectionChange(hti.RowIndex, hti.ColumnIndex)
                                    Me.CurrentCell = Me(hti.RowIndex)(hti.ColumnIndex)
                            End Select
                        End If
                    End If
                End If
            ElseIf hti.Type = DataGridViewHitTestType.ColumnHeader And SelectionMode <> DataGridViewSelectionMode.FullRowSelect Then
                _blnSelectionEncours = False
                If (e.Button And MouseButtons.Right) <> 0 Then

                    If Me.Columns(hti.ColumnIndex).Selected Then
                        _blnSelectionEncours = False
                    Else
                        _blnSelectionEncours = False
                        Me.ColumnSelectionChange(hti.ColumnIndex)


                    End If

                ElseIf (e.Button And MouseButtons.Left) <> 0 Then
                    If My.Computer.Keyboard.ShiftKeyDown Then

                        Me.ColumnSelectionRange(hti.ColumnIndex)
                        _blnSelectionEncours = False

                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            _blnSelectionEncours = False
                            If Me.Columns(hti.ColumnIndex).Selected Then

                                Me.ColumnSelectionRemove(hti.ColumnIndex)
                            Else
                                Me.ColumnSelectionAdd(hti.ColumnIndex)
                            End If
                        Else



                            ' A plain left press on a column header moves the current cell to the
                            ' first row of that column when any rows exist, then makes the column
                            ' the selection.
                            If Me.Rows.Count > 0 Then Me.CurrentCell = Me(0)(hti.ColumnIndex)


                            If Me.Columns(hti.ColumnIndex).Selected = True Then
                                Me.ColumnSelectionChange(hti.ColumnIndex)


                            Else

                                Me.ColumnSelectionChange(hti.ColumnIndex)
                            End If
                            _blnSelectionEncours = False
                        End If
                    End If
                End If
            ElseIf hti.Type = DataGridViewHitTestType.RowHeader And SelectionMode <> DataGridViewSelectionMode.FullColumnSelect Then

                If (e.Button And MouseButtons.Right) <> 0 Then

                    If Me(hti.RowIndex).Selected = True Then
                        _blnSelectionEncours = False

                    Else
                        _blnSelectionEncours = False
                        Me.RowSelectionChange(hti.RowIndex)
                    End If
                ElseIf (e.Button And MouseButtons.Left) <> 0 Then
                    If My.Computer.Keyboard.ShiftKeyDown Then
                        Me.RowSelectionRange(hti.RowIndex, False)
                        _blnSelectionEncours = False

                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Me(hti.RowIndex).Selected Then
                                Me.RowSelectionRemove(hti.RowIndex)
                            Else
                                Me.RowSelectionAdd(hti.RowIndex)
                            End If
                            _blnSelectionEncours = False
                        Else
                            Me.RowSelectionChange(hti.RowIndex)
                            Me.CurrentCell = Me(hti.RowIndex)(Me.FirstDisplayedScrollingColumnIndex)
                            _blnSelectionEncours = False
                        End If
                    End If
                End If
            End If


            ' On a right press the menu is filled according to where the press landed, and
            ' ContextMenuShow is raised last. Handlers then receive _cmsMenu through the arguments
            ' with the built-in items already in it. Every built-in item uses OnclickMenu and is
            ' told apart only by its Tag.
            If (e.Button And Windows.Forms.MouseButtons.Right) <> 0 Then
                Dim _vsArgs As VSDataGridViewContextMenuEventArg
                If hti.Type = DataGridViewHitTestType.Cell Then

                    ' The clicked cell may still be unselected at this point, for instance after a
                    ' Shift right press. Automatic selection then selects it before the menu is
                    ' built, so the menu entries below reflect the new state.
                    If Not Me(hti.RowIndex)(hti.ColumnIndex).Selected AndAlso _blnAutomaticSelectionOnRightClick Then

                        Me.CellSelectionChange(hti.RowIndex, hti.ColumnIndex)
                        _blnIsContextMenu = True

                    End If
                    Me.ContextMenuStrip = _cmsMenu

                    ' The arguments carry the cell's value. For the other hit types the missing
                    ' index is -1 and the value is Nothing.
                    _vsArgs = New VSDataGridViewContextMenuEventArg(_cmsMenu, hti.Type, hti.ColumnIndex, hti.RowIndex, Me(hti.RowIndex)(hti.ColumnIndex).Value)
                    ' Clipboard entries appear only when the grid manages copy, paste and cut
                    ' itself. The paste entry appears only while _CopieCell holds entries from an
                    ' earlier copy.
                    If Me._blnAllowGridManageCopyPasteCut Then
                        Me._cmsMenu.Items.Add("Copier la sélection", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.Copier
                        If Me._blnActivateEnhancedCopyMode Then
                            Me._cmsMenu.Items.Add("Copier à partir de cette cellule", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.CopierCelluleEtCelluleseSuivantes
                        End If
                        Me._cmsMenu.Items.Add("Couper", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.Couper
                        If _CopieCell.Count > 0 Then
                            Me._cmsMenu.Items.Add("Coller", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.Coller
                        End If


                    End If

                    If Me(hti.RowIndex)(hti.ColumnIndex).Selected Then
                        Me._cmsMenu.Items.Add("-")
                        Me._cmsMenu.Items.Add("Dé-sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.DeselectionnerCellule

                    Else
                        Me._cmsMenu.Items.Add("-")
                        Me._cmsMenu.Items.Add("Sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.SelectionnerCellule

                    End If

                    ' The undo and redo section, with its separator, is added only when at least
                    ' one of the two actions is possible.
                    If _oModifications.UndoPossible OrElse _oModifications.RedoPossible Then
                        Me._cmsMenu.Items.Add("-")
                        If _oModifications.UndoPossible Then
                            Me._cmsMenu.Items.Add("Annuler", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.Undo
                        End If

                        If _oModifications.RedoPossible Then
                            Me._cmsMenu.Items.Add("Refaire", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.Redo
                        End If

                    End If
                    If _blnAllowUserToChangeEditionMode Then
                        Me._cmsMenu.Items.Add("-")
                        ' The entry offers the other editing style: switching to edit-on-enter
                        ' when that mode is not active, and back to double-click editing when it
                        ' is.
                        If Me.EditMode <> DataGridViewEditMode.EditOnEnter Then

                            Me._cmsMenu.Items.Add("Passer en mode édition à la volée", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.PasserModeEditionHorsDoubleClick
                        Else
                            Me._cmsMenu.Items.Add("Passer en mode édition standard (Double click)", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.PasserModeEditionDoubleClick
                        End If
                    End If

                    RaiseEvent ContextMenuShow(Me, _vsArgs)

                ElseIf hti.Type = DataGridViewHitTestType.RowHeader Then

                    If Not Me(hti.RowIndex).Selected AndAlso _blnAutomaticSelectionOnRightClick Then
                        _blnSelectionEncours = False
                        Me.RowSelectionChange(hti.RowIndex)
                        _blnIsContextMenu = True
                    End If

                    Me.ContextMenuStrip = _cmsMenu
                    _vsArgs = New VSDataGridViewContextMenuEventArg(_cmsMenu, hti.Type, -1, hti.RowIndex, Nothing)

                    If Me(hti.RowIndex).Selected Then

                        Me._cmsMenu.Items.Add("Dé-sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.DeselectionnerLigne
                    Else
                        ' A deselect entry is also added when f_RowIsSelected reports the row even
                        ' though the row's own Selected is False. The menu then shows both
                        ' deselect and select.
                        If f_RowIsSelected(hti.RowIndex) Then
                            Me._cmsMenu.Items.Add("Dé-sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.DeselectionnerLigne
                        End If
                        Me._cmsMenu.Items.Add("Sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.SelectionnerLigne

                    End If

                    RaiseEvent ContextMenuShow(Me, _vsArgs)


                ElseIf hti.Type = DataGridViewHitTestType.ColumnHeader Then


                    If Not Me.Columns(hti.ColumnIndex).Selected AndAlso _blnAutomaticSelectionOnRightClick Then
                        _blnSelectionEncours = False
                        Me.ColumnSelectionChange(hti.ColumnIndex)
                        _blnIsContextMenu = True


                    End If

                    Me.ContextMenuStrip = _cmsMenu

                    _vsArgs = New VSDataGridViewContextMenuEventArg(_cmsMenu, hti.Type, hti.ColumnIndex, -1, Nothing)
                    ' The three sort entries are always offered for a column header, whatever the
                    ' column's current sort state.
                    Me._cmsMenu.Items.Add("Tri croissant", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.TriCroissant
                    Me._cmsMenu.Items.Add("Tri décroissant", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.TriDecroissant
                    Me._cmsMenu.Items.Add("Aucun tri", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.AucunTri

                    Me._cmsMenu.Items.Add("-")

                    If Me.Columns(hti.ColumnIndex).Selected Then
                        Me._cmsMenu.Items.Add("Dé-sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.DeselectionnerColonne
                    Else
                        If f_ColumnIsSelected(hti.ColumnIndex) Then
                            Me._cmsMenu.Items.Add("Dé-sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.DeselectionnerColonne
                        End If
                        Me._cmsMenu.Items.Add("Sélectionner", Nothing, AddressOf OnclickMenu).Tag = eDataGridViewMenustrip.SelectionnerColonne
                    End If


                    RaiseEvent ContextMenuShow(Me, _vsArgs)

                ElseIf hti.Type = DataGridViewHitTestType.None Then
                    ' A right press on the empty background gets no built-in items; only the event
                    ' is raised.
                    Me.ContextMenuStrip = _cmsMenu
                    _vsArgs = New VSDataGridViewContextMenuEventArg(_cmsMenu, hti.Type, -1, -1, Nothing)
                    RaiseEvent ContextMenuShow(Me, _vsArgs)


                End If
            ElseIf (e.Button And MouseButtons.Left) <> 0 Then
                If hti.Type = DataGridViewHitTestType.ColumnHeader Then
                    ' The header's group is remembered at press time; OnDragDrop compares the drop
                    ' target's group against it.
                    _GroupeCourant = Me.Columns(hti.ColumnIndex).GetHeaderCell.Groupe

                    ' With the SizeWE cursor showing, the press starts a resize. Within 5 pixels
                    ' of the column's left edge, the edge being grabbed belongs to the previous
                    ' column in display order. For example, with header X = 200, a press at x =
                    ' 203 resizes the previous column, and a press at x = 260 resizes this one.
                    If Me.Cursor = Cursors.SizeWE AndAlso Me.Columns(hti.ColumnIndex).AutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill Then
                        If Me.FirstDisplayedScrollingColumnIndex = hti.ColumnIndex Then

                            If e.Location.X >= (Me.Columns(hti.ColumnIndex).GetHeaderCell.CurrentBounds.X - 5) AndAlso e.Location.X <= (Me.Columns(hti.ColumnIndex).GetHeaderCell.CurrentBounds.X + 5) Then
                                ' At the left edge of the first displayed scrolling column there
                                ' is no previous column to resize.
                                _intResizeColumn = -1
                            Else
                                _intResizeColumn = hti.ColumnIndex
                            End If

                            ' Resize presses hand over to the base handler and return, skipping
                            ' AllowDrop and the edit start below.
                            MyBase.OnMouseDown(e)
                            Exit Sub
                        Else


                            If e.Location.X >= (Me.Columns(hti.ColumnIndex).GetHeaderCell.CurrentBounds.X - 5) AndAlso e.Location.X <= (Me.Columns(hti.ColumnIndex).GetHeaderCell.CurrentBounds.X + 5) Then
                                If getColumnByDisplayOrder(Me.Columns(hti.ColumnIndex).DisplayIndex - 1) IsNot Nothing Then
                                    _intResizeColumn = getColumnByDisplayOrder(Me.Columns(hti.ColumnIndex).DisplayIndex - 1).Index
                                Else
                                    _intResizeColumn = -1
                                End If
                            Else
                                _intResizeColumn = hti.ColumnIndex
                            End If

                            MyBase.OnMouseDown(e)
                            Exit Sub
                        End If
                    Else
                        ' Any header press without the resize cursor cancels a pending resize
                        ' column.
                        _intResizeColumn = -1
                    End If
                ElseIf hti.Type = DataGridViewHitTestType.TopLeftHeader Then
                    ' Presses on the top-left header skip the base handler entirely.
                    Exit Sub


                End If


                ' Any other left press enables drops on the grid.
                Me.AllowDrop = True

            End If

            _blnSelectionEncours = False

            ' In CellSelect mode, a press on an EditOnSelect column starts editing straight away
            ' unless EditMode is EditOnEnter.
            If Not Me.CurrentCell Is Nothing AndAlso Me.SelectionMode = DataGridViewSelectionMode.CellSelect AndAlso Me.EditMode <> DataGridViewEditMode.EditOnEnter AndAlso Me.Columns(Me.CurrentCell.ColumnIndex).EditOnSelect Then
                Me.BeginEdit(False)


            End If

            ' The base handler is skipped when automatic right-click selection already chose the
            ' selection.
            If Not _blnIsContextMenu Then
                MyBase.OnMouseDown(e)
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)

        Dim hti As DataGridView.HitTestInfo = Me.HitTest(e.Location.X, e.Location.Y)

        ' The resize is applied before the suspend check, so a started drag always ends and its
        ' state is reset.
        If _blnresize AndAlso _intResizeColumn <> -1 Then
            If _lastCursorPos.X <> Me.Columns(_intResizeColumn).GetHeaderCell.CurrentBounds.X Then
                If _lastCursorPos.X < Me.Columns(_intResizeColumn).GetHeaderCell.CurrentBounds.X Then
                    ' When the pointer is left of the column's left edge, the column shrinks
                    ' to its minimum width.
                    Me.Columns(_intResizeColumn).Width = Me.Columns(_intResizeColumn).MinimumWidth
                    Me.Invalidate(True)
                    Me.Groupes.Invalidate()

                ElseIf _lastCursorPos.X > Me.Columns(_intResizeColumn).HeaderCell.ContentBounds.X Then
                    ' The new width is the last guide position minus the column's left edge. For
                    ' example, a left edge at 100 and a release at 250 give a width of 150.
                    Me.Columns(_intResizeColumn).Width = _lastCursorPos.X - Me.Columns(_intResizeColumn).GetHeaderCell.CurrentBounds.X
                    Me.Invalidate(True)
                    Me.Groupes.Invalidate()

                End If
            End If
        End If


        ' Both resize fields are cleared on every release, so the next drag must start from a new
        ' press.
        _blnresize = False
        _intResizeColumn = -1

        If _blnSuspendLayout Then Exit Sub


        ' Releasing on a different cell of an EditOnSelect column ends any edit, moves the current
        ' cell there and starts editing it.
        If Not hti.Type = DataGridViewHitTestType.ColumnHeader Then
            If hti.Type = DataGridViewHitTestType.Cell Then
                If Me.Columns(hti.ColumnIndex).EditOnSelect Then

                    If Not Me.CurrentCell Is Me(hti.RowIndex)(hti.ColumnIndex) Then


                        If Me.IsCurrentCellInEditMode Then Me.EndEdit()

                        Me.CurrentCell = Me(hti.RowIndex)(hti.ColumnIndex)

                        If Not Me.IsCurrentCellInEditMode Then
                            Me.BeginEdit(False)


                        End If

                    End If


                End If
            ElseIf hti.Type = DataGridViewHitTestType.HorizontalScrollBar Then

                ' A release on the horizontal scroll bar repaints the grid and its child controls.
                Me.Invalidate(True)

            ElseIf hti.Type = DataGridViewHitTestType.TopLeftHeader Then
                ' Releases on the top-left header skip the base handler and leave
                ' _blnSelectionEncours as it is.
                Exit Sub

            End If
        End If
        MyBase.OnMouseUp(e)
        ' Cleared after the base handler so it is False once the click is complete.
        _blnSelectionEncours = False
    End Sub


    Protected Overrides Sub OnDragDrop(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        Dim _hti As HitTestInfo = Me.HitTest(drgevent.X, drgevent.Y)

        ' A drop onto a column header from a different group than the one recorded at the press
        ' has its Effect set to None before the base handler runs.
        If _hti.Type = DataGridViewHitTestType.ColumnHeader Then
            If _GroupeCourant IsNot Me.Columns(_hti.ColumnIndex).GetHeaderCell.Groupe Then
                drgevent.Effect = (DragDropEffects.None)
            End If
        End If
        MyBase.OnDragDrop(drgevent)
    End Sub
End Class
