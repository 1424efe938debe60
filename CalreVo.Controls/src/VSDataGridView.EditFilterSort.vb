' Extends the WinForms DataGridView with keyboard editing shortcuts, fit-to-width column sizing, a
' permanent-plus-current row filter, and sorting that rewrites the Sort expression of the bound
' DataView, DataTable default view or DataSet table view. Key handlers either perform undo, redo,
' copy and paste themselves or raise UserQuery events, depending on
' _blnAllowGridManageCopyPasteCut. Sorting runs Sort to UnSort and AddSort, while the SortString
' setter runs f_SetSort to ClearSort and then one AddSort per entry. The sort methods clear
' CurrentCell before changing the view and put _LastSelectedCell back afterwards. Mouse handlers
' do nothing while _blnSuspendLayout is set, and Sort does nothing while _blnresize is set.
Imports System.Dynamic
Imports CalreVo.DataBase.TextFile
Imports System.ComponentModel
Imports CalreVo.Formularisation
Imports CalreVo.DataBase

Partial Public Class VSDataGridView
    Inherits System.Windows.Forms.DataGridView

#Region "Variables"

#End Region


#Region "Events"

  ''' <summary>
  ''' Both EndEdit overloads raise this after the base commit, passing the column and row of the
  ''' cell that was current before the commit.
  ''' </summary>
  Public Event DataModified As DataModifiedEventHandler

#End Region

#Region "Overriden methods"

  ''' <summary>
  ''' A left double-click on empty grid area raises BackgroundDoubleClick. On a column border it
  ''' fits that column to its cells and does not call the base handler.
  ''' </summary>
  Protected Overrides Sub OnMouseDoubleClick(ByVal p_EventArgs As System.Windows.Forms.MouseEventArgs)

    ' While the SuspendLayout overload is in force, double clicks are dropped entirely, and the
    ' base handler is not called either.
    If _blnSuspendLayout Then Exit Sub

    Dim hti As HitTestInfo, intAutoSize As Integer = -1


    ' And on the button flags gives a non-zero value when the left bit is set, and that value is
    ' taken as True.
    If p_EventArgs.Button And MouseButtons.Left Then
      hti = Me.HitTest(p_EventArgs.X, p_EventArgs.Y)
      If hti.Type = DataGridViewHitTestType.None Then
        RaiseEvent BackgroundDoubleClick()
        MyBase.OnMouseDoubleClick(p_EventArgs)
      ElseIf hti.Type = DataGridViewHitTestType.ColumnHeader Then
        ' The grid shows the SizeWE cursor only over a column border, so this separates border
        ' double-clicks from plain header double-clicks, which do nothing here.
        If Me.Cursor = Cursors.SizeWE Then
          Dim col As VSDataGridViewColumn
          For Each col In Me.Columns
            With col
              ' A border matches when the click lies within 4 pixels of the header's right edge.
              ' Example: X = 100 and Width = 80 match clicks from 176 to 184. The first column in
              ' collection order that matches wins.
              If (.GetHeaderCell.CurrentBounds.X + .GetHeaderCell.CurrentBounds.Width - 4) <= p_EventArgs.X AndAlso (.GetHeaderCell.CurrentBounds.X + .GetHeaderCell.CurrentBounds.Width + 4) >= p_EventArgs.X Then
                intAutoSize = .GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                .Width = intAutoSize
                Me.InvalidateColumn(.Index)
                ' Sort exits while _blnresize is True, so clearing it here lets sorting run again.
                _blnresize = False
                Exit For
              End If
            End With
          Next
        End If
      Else
        MyBase.OnMouseDoubleClick(p_EventArgs)
      End If
    Else
      MyBase.OnMouseDoubleClick(p_EventArgs)
    End If

  End Sub

  Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
    MyBase.OnEnter(e)

    ' _KeySearchColumn is reset to -1 each time the grid gets focus, before any key search started
    ' from OnKeyPress.
    _KeySearchColumn = -1

  End Sub

  Protected Overrides Sub OnKeyPress(ByVal kpe As System.Windows.Forms.KeyPressEventArgs)

    MyBase.OnKeyPress(kpe)

    ' The base handler runs first. Only letters, digits, punctuation and symbols go to the key
    ' search, so spaces and control characters are ignored.
    If Char.IsLetterOrDigit(kpe.KeyChar) OrElse Char.IsPunctuation(kpe.KeyChar) OrElse Char.IsSymbol(kpe.KeyChar) Then
      f_KeySearch_Go(kpe.KeyChar)
    End If


  End Sub

  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    MyBase.OnKeyDown(e)

    If e.Control Then
      If (e.KeyCode = Keys.A) Then
        ' SuppressKeyPress keeps Ctrl+A from also producing a KeyPress. The kind of select-all
        ' then follows SelectionMode.
        e.SuppressKeyPress = True

        Select Case SelectionMode
          Case DataGridViewSelectionMode.FullColumnSelect
            Me.SelectAllColumns()
          Case DataGridViewSelectionMode.FullRowSelect
            Me.SelectAllRows()
          Case Else
            Me.SelectAll()
        End Select

        Exit Sub
      End If
      ' Ctrl+Z, Y, V and C are handled by the grid itself when _blnAllowGridManageCopyPasteCut is
      ' set. Otherwise the matching UserQuery event lets the host act. Paste targets CurrentCell,
      ' and these keys are not suppressed.
      If e.KeyCode = Keys.Z Then
        If _blnAllowGridManageCopyPasteCut Then
          Annuler()
        Else
          RaiseEvent UserQueryUndo(Me, EventArgs.Empty)
        End If
      ElseIf e.KeyCode = Keys.Y Then
        If _blnAllowGridManageCopyPasteCut Then
          Refaire()
        Else
          RaiseEvent UserQueryRedo(Me, EventArgs.Empty)
        End If
      ElseIf e.KeyCode = Keys.V Then
        If _blnAllowGridManageCopyPasteCut Then
          Coller(Me.CurrentCell)
        Else
          RaiseEvent UserQueryPaste(Me, EventArgs.Empty)
        End If
      ElseIf e.KeyCode = Keys.C Then
        If _blnAllowGridManageCopyPasteCut Then
          Copier(Nothing)
        Else
          RaiseEvent UserQueryCopy(Me, EventArgs.Empty)
        End If
      End If
    ElseIf e.KeyCode = Keys.F2 Then
      ' F2 starts editing here only in EditProgrammatically mode, without selecting the cell
      ' content. In other modes the base handler deals with F2.
      If Me.EditMode = (DataGridViewEditMode.EditProgrammatically) Then
        If Me.CurrentCell IsNot Nothing Then Me.BeginEdit(False)
      End If
    End If
  End Sub

  Protected Overrides Sub OnCellFormatting(ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)


    ' The column's FormatCell replaces the value before the base raises CellFormatting, so
    ' CellFormatting handlers receive the already formatted value.
    If TypeOf Me.Columns(e.ColumnIndex) Is VSDataGridViewColumn Then
      e.Value = DirectCast(Me.Columns(e.ColumnIndex), VSDataGridViewColumn).FormatCell(e.Value)
    End If

    MyBase.OnCellFormatting(e)

  End Sub

  Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
    MyBase.OnDragEnter(drgevent)
  End Sub

  Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
    MyBase.OnDragOver(drgevent)
  End Sub

  Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
    Dim Pt As New Point
    Dim hti As DataGridView.HitTestInfo

    ' The cursor position is read in screen coordinates and mapped to client coordinates, because
    ' the leave event itself carries no position.
    Pt = System.Windows.Forms.Cursor.Position
    If _blnSuspendLayout Then Exit Sub

    Pt = Me.PointToClient(Pt)

    hti = Me.HitTest(Pt.X, Pt.Y)

    ' The group highlight is cleared only when the pointer leaves over a scrollbar or an area with
    ' no hit (including outside the grid). Leaving over cells or headers keeps the highlight.
    If hti.Type = DataGridViewHitTestType.HorizontalScrollBar OrElse hti.Type = DataGridViewHitTestType.VerticalScrollBar OrElse hti.Type = DataGridViewHitTestType.None Then
      Groupes.ChangeHighLightGroup(Nothing)
      Groupes.Invalidate()
    End If

    MyBase.OnMouseLeave(e)

  End Sub

  Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
    MyBase.OnMouseEnter(e)
  End Sub

  Protected Overrides Sub OnColumnDisplayIndexChanged(ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs)
    MyBase.OnColumnDisplayIndexChanged(e)

    ' The DirectCast requires every column header cell to be a VsDataGridViewColumnHeaderCell. Any
    ' other header cell type throws InvalidCastException.
    With DirectCast(e.Column.HeaderCell, VsDataGridViewColumnHeaderCell)
      If .Groupe IsNot Nothing Then .Groupe.ChangeIndex(DirectCast(e.Column.HeaderCell, VsDataGridViewColumnHeaderCell))
    End With

  End Sub

#End Region

#Region "Specifics Methods"

  ''' <summary>
  ''' These overloads hide the base methods by signature, so calls made through a Control or
  ''' DataGridView reference do not touch _blnSuspendLayout.
  ''' </summary>
  Public Overloads Sub SuspendLayout()
    MyBase.SuspendLayout()
    _blnSuspendLayout = True
  End Sub

  Public Overloads Sub ResumeLayout(ByVal performlayout As Boolean)
    MyBase.ResumeLayout(performlayout)
    ' DoEvents runs before the flag is cleared, so mouse messages that are still queued are
    ' processed while the grid is marked suspended, and the mouse handlers drop them.
    Application.DoEvents()
    _blnSuspendLayout = False
  End Sub

  Public ReadOnly Property Suspended() As Boolean
    Get
      Return _blnSuspendLayout
    End Get

  End Property

  ''' <summary>
  ''' Each For Each here with a VSDataGridViewColumn loop variable casts every column, so a column
  ''' of any other type throws InvalidCastException. The same holds for the other column loops in
  ''' this class.
  ''' </summary>
  Public Function getColumnsByDisplayOrder() As List(Of VSDataGridViewColumn)
    Dim Col As VSDataGridViewColumn
    Dim ColList As List(Of VSDataGridViewColumn)
    Dim intPlace As Integer

    ColList = New List(Of VSDataGridViewColumn)(Me.Columns.Count)
    For Each Col In Me.Columns
      ' A column goes after the listed columns with a smaller DisplayIndex. Example: display
      ' indexes 2, 1, 0 in collection order give [c2], then [c1, c2], then [c0, c1, c2].
      intPlace = ColList.FindAll(Function(c) c.DisplayIndex < Col.DisplayIndex).Count
      If ColList.Count = intPlace Then
        ColList.Add(Col)
      Else
        ColList.Insert(intPlace, Col)
      End If

    Next

    Return ColList
  End Function

  ''' <summary>
  ''' A linear search in collection order for the column whose DisplayIndex equals the argument. It
  ''' returns Nothing when no column has that index.
  ''' </summary>
  Public Function getColumnByDisplayOrder(ByVal p_intDisplayOrder As Integer) As VSDataGridViewColumn
    Dim Col As VSDataGridViewColumn
    Dim ColList As List(Of VSDataGridViewColumn)

    ColList = New List(Of VSDataGridViewColumn)(Me.Columns.Count)
    For Each Col In Me.Columns
      If p_intDisplayOrder = Col.DisplayIndex Then Return Col
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' A column's own List takes priority. Otherwise GetSourceList handlers receive an empty list in
  ''' Args and may fill it or replace p_List, and whatever Args holds afterwards is returned.
  ''' </summary>
  Public Function getEditControlDataList(ByVal p_intColumn As Integer, ByVal p_introw As Integer) As List(Of VSDataGridViewItemDataSource)
    Dim Args As VSDataGridViewListEventArg
    Dim oList As List(Of VSDataGridViewItemDataSource)

    oList = New List(Of VSDataGridViewItemDataSource)

    Args = New VSDataGridViewListEventArg(p_intColumn, p_introw, oList)

    If Me.Columns(p_intColumn).List IsNot Nothing Then
      Args.p_List = Me.Columns(p_intColumn).List
    Else
      RaiseEvent GetSourceList(Me, Args)
    End If

    Return Args.p_List
  End Function

  Public Overloads Function BeginEdit(ByVal p_SelectAll As Boolean) As Boolean
    Return MyBase.BeginEdit(p_SelectAll)

  End Function

  ''' <summary>
  ''' Nothing happens when no editing control is active. The cell coordinates are taken before the
  ''' base commit, and any exception from the commit or from DataModified handlers is swallowed.
  ''' </summary>
  Public Overloads Function EndEdit() As Boolean

    Dim result As Boolean
    Dim intCol As Integer = -1
    Dim introw As Integer = -1


    If EditingControl IsNot Nothing Then
      intCol = Me.CurrentCell.ColumnIndex
      introw = Me.CurrentCell.RowIndex


      Try
        MyBase.EndEdit()
        RaiseEvent DataModified(Me, New VSDataGridViewCellModifiedEventArg(intCol, introw))
      Catch ex As Exception

      End Try
    End If
  End Function

  ''' <summary>
  ''' This overload does not check EditingControl, so DataModified is raised after every base call
  ''' that does not throw. With CurrentCell Nothing, the NullReferenceException is caught, and
  ''' neither the base call nor the event runs.
  ''' </summary>
  Public Overloads Function EndEdit(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Boolean

    Dim result As Boolean
    Dim intCol As Integer
    Dim introw As Integer

    Try
      intCol = Me.CurrentCell.ColumnIndex
      introw = Me.CurrentCell.RowIndex

      MyBase.EndEdit(context)

      RaiseEvent DataModified(Me, New VSDataGridViewCellModifiedEventArg(intCol, introw))

    Catch ex As Exception

    End Try

  End Function

  Public Sub EditSelectedValueChange(ByVal e As DataGridViewCellEventArgs)

    Dim intCol As Integer

    ' The editing control's exact runtime type chooses the branch, so any other editing control
    ' raises nothing, and a Nothing EditingControl throws.
    Select Case EditingControl.GetType
      Case GetType(VsDataGridViewComboBoxEditingControl)
        RaiseEvent CodeChanged(Me, New VSDatagridViewCodeChangedEventArg(e.ColumnIndex, e.RowIndex, CStr(DirectCast(EditingControl, VsDataGridViewComboBoxEditingControl).SelectedValue)))
      Case GetType(VsDataGridViewTreeViewEditingControl)
        RaiseEvent CodeChanged(Me, New VSDatagridViewCodeChangedEventArg(e.ColumnIndex, e.RowIndex, CStr(DirectCast(EditingControl, VsDataGridViewComboBoxEditingControl).SelectedValue)))
    End Select

  End Sub

  ''' <summary>
  ''' calcule les largeurs de colonnes pour ajuster automatique lle grid au conteneur
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub CalcAutosize()


    Dim col As VSDataGridViewColumn
    Dim intPreviousWidth As Integer = 0
    Dim intRemouvedSpace As Integer = 0
    Dim intNewWidth As Integer = 0
    Dim blnVisiblecol As Boolean = False
    Dim lstautosizingcol As List(Of VSDataGridViewColumn)
    Dim lstremainingcol As List(Of VSDataGridViewColumn)
    Dim blnNewSizeCalc As Boolean

    intPreviousWidth = 0
    intRemouvedSpace = 0
    intNewWidth = 0
    lstautosizingcol = New List(Of VSDataGridViewColumn)
    intPreviousWidth = 0
    intRemouvedSpace = 0
    intNewWidth = 0
    blnNewSizeCalc = True

    ' The fixed width starts with the row headers. It then gains each visible, displayed column
    ' that does not autosize.
    If Me.RowHeadersVisible Then
      intPreviousWidth = Me.RowHeadersWidth
    End If

    ' Visible columns that are scrolled out of view set blnVisiblecol. Visible, displayed columns
    ' with Autosize share the free space.
    For Each col In Me.Columns
      If col.Visible Then
        If col.Displayed Then
          If col.Autosize Then
            lstautosizingcol.Add(col)
          Else
            intPreviousWidth = intPreviousWidth + col.Width
          End If
        Else
          blnVisiblecol = True
        End If
      End If

    Next

    ' With every visible column on screen, the free space is the grid width minus the fixed width
    ' and the scrollbar width. Example: 800 - 240 - 17 = 543. Otherwise the fixed constant &HFFFF
    ' is used instead of a measured width.
    If blnVisiblecol = False Then
      intRemouvedSpace = Me.Width - intPreviousWidth - Me.VerticalScrollBar.Width
    Else
      intRemouvedSpace = &HFFFF
    End If


    ' Each pass splits the space evenly, using integer division. A column whose MinimumWidth is at
    ' least the share is pinned at its minimum, its width leaves the pool, and another pass runs.
    ' Example: 543 over 3 gives 181. One column with minimum 250 keeps 250, leaving 293 for two
    ' columns at 146 each.
    While blnNewSizeCalc AndAlso lstautosizingcol.Count > 0 AndAlso intRemouvedSpace > 0
      intNewWidth = intRemouvedSpace \ lstautosizingcol.Count

      '' on calcul les tailles des colonnes , on supprime celles inferieures aux tailles min pou nouveau calc
      lstremainingcol = New List(Of VSDataGridViewColumn)
      lstremainingcol.AddRange(lstautosizingcol)

      lstautosizingcol = New List(Of VSDataGridViewColumn)
      blnNewSizeCalc = False
      For Each col In lstremainingcol
        If col.MinimumWidth >= intNewWidth Then
          col.Width = col.MinimumWidth
          intRemouvedSpace = intRemouvedSpace - col.MinimumWidth
          blnNewSizeCalc = True
        Else
          col.Width = intNewWidth
          lstautosizingcol.Add(col)
        End If
      Next

    End While

    ' When pinned minimums use up more than the free space, the columns still sharing are set back
    ' to their MinimumWidth, if it is positive.
    If lstautosizingcol.Count > 0 AndAlso intRemouvedSpace < 0 Then
      For Each col In lstautosizingcol
        If col.MinimumWidth > 0 Then col.Width = col.MinimumWidth
      Next

    End If


  End Sub

#End Region

  ' Allow remote Filter of the Grid
  ' we keep a permanent Filter and a current one to allow the user's filter
  ' to be added to the permanent.
#Region "Gestion de filtrage à distance"

  ''' <summary>
  ''' récupère le filtre temporaire associé à la grille et met à jour la source de données
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub SetFilter(ByVal p_Filtre As String)
    ' The filters are joined with " And ". Example: permanent "A = 1" and p_Filtre "B > 2" give "A
    ' = 1 And B > 2". An empty argument leaves the permanent filter alone, and with no permanent
    ' filter the argument is used as is.
    If _strFiltrePermanent.Trim.Length > 0 Then
      If p_Filtre.Trim.Length > 0 Then
        _strFiltreCourant = _strFiltrePermanent & " And " & p_Filtre
      Else
        _strFiltreCourant = _strFiltrePermanent
      End If
    Else
      _strFiltreCourant = p_Filtre
    End If

    If _oCurrentDatasource IsNot Nothing Then

      ' A type matches only when it is the exact type or a direct subclass (BaseType). A DataTable
      ' is rebound as its DefaultView, so afterwards the base DataSource is a DataView, and the
      ' sort methods take their DataView branch.
      If _oCurrentDatasource.GetType Is GetType(DataView) OrElse _oCurrentDatasource.GetType.BaseType Is GetType(DataView) Then
        MyBase.DataSource = _oCurrentDatasource
        DirectCast(MyBase.DataSource, DataView).RowFilter = _strFiltreCourant
      ElseIf _oCurrentDatasource.GetType Is GetType(DataTable) OrElse _oCurrentDatasource.GetType.BaseType Is GetType(DataTable) Then
        MyBase.DataSource = DirectCast(_oCurrentDatasource, DataTable).DefaultView
        DirectCast(MyBase.DataSource, DataView).RowFilter = _strFiltreCourant
      ElseIf _oCurrentDatasource.GetType Is GetType(DataSet) OrElse _oCurrentDatasource.GetType.BaseType Is GetType(DataSet) Then
        ' A DataSet with an empty _strCurrentDataMember is not rebound, and no filter is applied
        ' to it.
        If _strCurrentDataMember.Trim.Length > 0 Then
          MyBase.DataSource = DirectCast(_oCurrentDatasource, DataSet).Tables(_strCurrentDataMember).DefaultView
          DirectCast(MyBase.DataSource, DataView).RowFilter = _strFiltreCourant
        End If
      End If

      ' Calculate is raised for every non-Nothing source, even when no branch above matched.
      RaiseEvent Calculate(Me, EventArgs.Empty)

    Else
      ' A Nothing source unbinds the grid and does not raise Calculate.
      MyBase.DataSource = _oCurrentDatasource
    End If
  End Sub

#End Region

  ' Check selection by column to avoid sorting error (sort 2 colums for instance)
#Region "Changing Sort function to avoid grid to sort in case of several column selected"

  Public Overrides Overloads Sub Sort(ByVal p_Column As System.Windows.Forms.DataGridViewColumn, ByVal p_Direction As System.ComponentModel.ListSortDirection)

    Dim oCol As VSDataGridViewColumn

    If _blnresize Then Exit Sub

    ' In column selection mode with more than one column selected, the call is ignored, so no
    ' glyphs or copy state change.
    If Me.CurrentSelectionType = eDataGridViewTypeSelection.Colonne AndAlso Me.CurrentSelectionColumns.Count > 1 Then Exit Sub

    For Each oCol In Me.Columns
      ' All glyphs are cleared first. Only p_Column's glyph is set afterwards, even when none of
      ' the branches below sorts anything.
      oCol.GetHeaderCell.SortGlyphDirection = SortOrder.None
    Next

    ' For a Programmatic column, the expression is cleared and DefaultSort is raised (UnSort
    ' raises it too, so handlers see it twice). AddSort then adds this column to whatever those
    ' handlers left in the expression.
    If p_Column.SortMode = DataGridViewColumnSortMode.Programmatic Then
      UnSort()
      RaiseEvent DefaultSort(Me, EventArgs.Empty)
      AddSort(p_Column, p_Direction)

    ElseIf Not DirectCast(p_Column, VSDataGridViewColumn).RelationActive And DirectCast(p_Column, VSDataGridViewColumn).IsDataBound Then
      MyBase.Sort(p_Column, p_Direction)
    ElseIf DirectCast(p_Column, VSDataGridViewColumn).SortedLinkColumn <> -1 Then
      MyBase.Sort(Me.Columns(DirectCast(p_Column, VSDataGridViewColumn).SortedLinkColumn), p_Direction)
    End If

    ' The glyph goes on the clicked column, not on a linked column. IIf picks the SortOrder value,
    ' and CInt turns it into the number that is assigned.
    Me.Columns(p_Column.Name).GetHeaderCell.SortGlyphDirection = CInt(IIf(p_Direction = ListSortDirection.Ascending, SortOrder.Ascending, SortOrder.Descending))

    ' Any copy that is in progress is cancelled whenever a sort reaches this point.
    If _CopieCell.Copie_En_Cours Then
      f_Copier_Effacer()
      _CopieCell.Clear()
    End If

  End Sub
#End Region

#Region "Changing Sort function to avoid grid to sort in case of several columns selected"
  Public Sub UnSort()
    ' An open edit is committed and CurrentCell cleared before the view's Sort changes.
    ' _LastSelectedCell is restored afterwards only if it still belongs to a grid.
    If Me.IsCurrentCellInEditMode Then
      Me.EndEdit()
    End If


    Me.CurrentCell = Nothing

    ' With no DataSource, the method exits after clearing CurrentCell, without restoring the
    ' selection and without raising DefaultSort.
    If Me.DataSource Is Nothing Then Exit Sub

    ' Only exact types match here, unlike SetFilter. A DataSet uses the table named by the base
    ' DataMember.
    If Me.DataSource.GetType Is GetType(DataView) Then
      DirectCast(Me.DataSource, DataView).Sort = String.Empty
    ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
      DirectCast(Me.DataSource, DataTable).DefaultView.Sort = String.Empty
    ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
      DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort = String.Empty
    End If

    If _LastSelectedCell IsNot Nothing AndAlso _LastSelectedCell.DataGridView IsNot Nothing Then Me.CurrentCell = _LastSelectedCell

    RaiseEvent DefaultSort(Me, EventArgs.Empty)

  End Sub

  ''' <summary>
  ''' Removes the column's "[DataPropertyName]" entry and its comma, keeping the other entries in
  ''' order. The column's glyph is not changed.
  ''' </summary>
  Public Sub RemoveSort(ByRef p_Column As VSDataGridViewColumn)

    Dim strSort As String
    Dim intStartIndex As Integer
    Dim intEndIndex As Integer

    strSort = String.Empty

    If Me.IsCurrentCellInEditMode Then
      Me.EndEdit()
    End If


    Me.CurrentCell = Nothing

    If Me.DataSource Is Nothing Then Exit Sub

    If Me.DataSource.GetType Is GetType(DataView) Then
      strSort = DirectCast(Me.DataSource, DataView).Sort
    ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
      strSort = DirectCast(Me.DataSource, DataTable).DefaultView.Sort
    ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
      strSort = DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort
    End If

    ' Example with "[A] ASC,[B] DESC,[C] ASC": removing B finds the comma before it and cuts ",[B]
    ' DESC", giving "[A] ASC,[C] ASC". Removing C, which has no following comma, cuts ",[C] ASC".
    If strSort.Contains("[" & p_Column.DataPropertyName & "]") Then

      intStartIndex = strSort.IndexOf("[" & p_Column.DataPropertyName & "]") + 1
      intEndIndex = strSort.IndexOf(",", intStartIndex)

      ' The preceding comma is pulled into the cut only for a middle or last entry. Removing the
      ' first entry A leaves ",[B] DESC,...", which is trimmed below.
      If intStartIndex > 1 AndAlso strSort.Substring(intStartIndex - 2, 1) = "," Then intStartIndex = intStartIndex - 1

      If intEndIndex > 0 Then
        strSort = strSort.Remove(intStartIndex - 1, intEndIndex - intStartIndex + 1)
      Else
        strSort = strSort.Remove(intStartIndex - 1, strSort.Length - intStartIndex + 1)
      End If
    Else
      ' When the column is not in the expression, nothing is written back, and only the selection
      ' is restored.
      If _LastSelectedCell IsNot Nothing AndAlso _LastSelectedCell.DataGridView IsNot Nothing Then Me.CurrentCell = _LastSelectedCell
      Exit Sub
    End If

    If strSort.Length > 0 AndAlso strSort.Substring(0, 1) = "," Then
      strSort = strSort.Remove(0, 1)
    End If

    If Me.DataSource.GetType Is GetType(DataView) Then
      DirectCast(Me.DataSource, DataView).Sort = strSort
    ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
      DirectCast(Me.DataSource, DataTable).DefaultView.Sort = strSort
    ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
      DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort = strSort
    End If

    If _LastSelectedCell IsNot Nothing AndAlso _LastSelectedCell.DataGridView IsNot Nothing Then Me.CurrentCell = _LastSelectedCell
  End Sub

  ''' <summary>
  ''' Adds or replaces one column's entry, keeping the other entries and their priority. It writes
  ''' to the same kind of view the sort methods read, restores the selection, and sets p_Column's
  ''' glyph.
  ''' </summary>
  Public Sub AddSort(ByRef p_Column As System.Windows.Forms.DataGridViewColumn, ByVal p_Direction As System.ComponentModel.ListSortDirection)
    Dim strSort As String

    strSort = String.Empty

    Dim intStartIndex As Integer
    Dim intEndIndex As Integer
    Dim strOrder As String
    Dim Col As VSDataGridViewColumn
    Dim strColumnName As String

    Col = DirectCast(p_Column, VSDataGridViewColumn)

    ' With no DataSource, the method exits before committing any edit or clearing CurrentCell.
    If DataSource Is Nothing Then Exit Sub

    ' A column with SortedLinkColumn is sorted through the linked column's name. The glyph still
    ' goes on p_Column.
    If Col.SortedLinkColumn <> -1 Then Col = DirectCast(Columns(Col.SortedLinkColumn), VSDataGridViewColumn)

    If Me.IsCurrentCellInEditMode Then
      Me.EndEdit()
    End If

    CurrentCell = Nothing

    If Me.DataSource.GetType Is GetType(DataView) Then
      strSort = DirectCast(Me.DataSource, DataView).Sort
    ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
      strSort = DirectCast(Me.DataSource, DataTable).DefaultView.Sort
    ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
      strSort = DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort
    End If

    strOrder = String.Empty

    Select Case p_Direction
      Case ListSortDirection.Ascending
        strOrder = "ASC"
      Case ListSortDirection.Descending
        strOrder = "DESC"
    End Select


    intStartIndex = -1
    intEndIndex = -1
    strColumnName = String.Empty

    ' An active relation sorts on the parent table's column. Example: relation R and column X give
    ' the entry "[Parent(R).X] ASC".
    If Col.RelationActive Then
      strColumnName = "Parent(" & Col.RelationName & ")." & Col.ColumnRelationName
    Else
      strColumnName = Col.DataPropertyName

    End If

    ' An existing entry for the column is cut out and the new one put back at the same place, so
    ' its sort priority is kept. Example: "[A] ASC,[B] DESC" with B ascending becomes "[A] ASC"
    ' and then "[A] ASC,[B] ASC". With A descending it becomes ",[B] DESC" and then "[A] DESC,[B]
    ' DESC". A middle entry leaves ",," and goes back between the two commas.
    If strSort.Contains("[" & strColumnName & "]") Then

      intStartIndex = strSort.IndexOf("[" & strColumnName & "]") + 1
      intEndIndex = strSort.IndexOf(",", intStartIndex)

      If intEndIndex > 0 Then
        strSort = strSort.Remove(intStartIndex - 1, intEndIndex - intStartIndex + 1)

      Else
        If intStartIndex > 1 AndAlso strSort.Substring(intStartIndex - 2, 1) = "," Then intStartIndex = intStartIndex - 1
        strSort = strSort.Remove(intStartIndex - 1, strSort.Length - intStartIndex + 1)
      End If

    End If

    If strSort.Trim.Length > 0 Then
      ' intStartIndex stays -1 when the column was absent, so the entry is appended after a comma.
      ' An expression left empty by the cut gets the entry alone, so the column never appears
      ' twice.
      If intStartIndex >= 0 Then
        If intStartIndex = 1 OrElse intEndIndex > 0 Then
          strSort = strSort.Insert(intStartIndex - 1, "[" & strColumnName & "] " & strOrder)
        Else
          strSort = strSort.Insert(intStartIndex - 1, ",[" & strColumnName & "] " & strOrder)
        End If
      Else
        strSort = strSort & ",[" & strColumnName & "] " & strOrder
      End If
    Else
      strSort = "[" & strColumnName & "] " & strOrder
    End If

    If Me.DataSource.GetType Is GetType(DataView) Then
      DirectCast(Me.DataSource, DataView).Sort = strSort
    ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
      DirectCast(Me.DataSource, DataTable).DefaultView.Sort = strSort
    ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
      DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort = strSort
    End If

    If _LastSelectedCell IsNot Nothing AndAlso _LastSelectedCell.DataGridView IsNot Nothing Then Me.CurrentCell = _LastSelectedCell

    Columns(p_Column.Name).GetHeaderCell.SortGlyphDirection = CInt(IIf(p_Direction = ListSortDirection.Ascending, SortOrder.Ascending, SortOrder.Descending))
  End Sub

  ''' <summary>
  ''' The getter returns the Sort of the bound view, or an empty string when there is no source or
  ''' its type is not handled. The setter ignores Nothing.
  ''' </summary>
  Public Property SortString() As String
    Get
      SortString = String.Empty

      If Me.DataSource IsNot Nothing Then
        If Me.DataSource.GetType Is GetType(DataView) Then
          SortString = DirectCast(Me.DataSource, DataView).Sort
        ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
          SortString = DirectCast(Me.DataSource, DataTable).DefaultView.Sort
        ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
          SortString = DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort
        End If
      End If
    End Get
    Set(ByVal value As String)
      If value IsNot Nothing Then
        f_SetSort(value)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Rebuilds the sort from an expression with entries split on commas and words split on spaces.
  ''' "[A] DESC" becomes descending A, and a bare "[A]" becomes ascending. AddSort runs in string
  ''' order, so priority follows the string.
  ''' </summary>
  Private Sub f_SetSort(ByVal p_Sort As String)
    Dim strTab() As String
    Dim intIndice As Integer
    Dim oCol As VSDataGridViewColumn
    Dim strSortTab() As String

    strTab = p_Sort.Split(CChar(","))
    intIndice = 0

    Me.ClearSort()
    For intIndice = 0 To strTab.Length - 1
      strSortTab = strTab(intIndice).Split(CChar(" "))
      ' Only entries of one or two words are applied. An entry with extra spaces, such as one
      ' written after ", ", splits into three or more pieces and is skipped.
      Select Case strSortTab.Length
        Case 0
        Case 1
          oCol = f_getColumnbyDatacolumnName(strSortTab(0))
          If oCol IsNot Nothing Then AddSort(oCol, ListSortDirection.Ascending)
        Case 2
          oCol = f_getColumnbyDatacolumnName(strSortTab(0))
          If oCol IsNot Nothing Then
            ' Any second word that contains ASC in any letter case gives ascending, and every
            ' other word gives descending.
            If strSortTab(1).ToUpper.Contains("ASC") Then
              AddSort(oCol, ListSortDirection.Ascending)
            Else
              AddSort(oCol, ListSortDirection.Descending)
            End If
          End If
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Unlike UnSort, this leaves CurrentCell alone and raises no DefaultSort. Glyphs are cleared
  ''' only when a DataSource is set.
  ''' </summary>
  Public Sub ClearSort()

    Dim Column As VSDataGridViewColumn

    If Me.IsCurrentCellInEditMode Then
      Me.EndEdit()
    End If


    If Me.DataSource Is Nothing Then Exit Sub

    If Me.DataSource.GetType Is GetType(DataView) Then
      DirectCast(Me.DataSource, DataView).Sort = String.Empty
    ElseIf Me.DataSource.GetType Is GetType(DataTable) Then
      DirectCast(Me.DataSource, DataTable).DefaultView.Sort = String.Empty
    ElseIf Me.DataSource.GetType Is GetType(DataSet) Then
      DirectCast(Me.DataSource, DataSet).Tables(MyBase.DataMember).DefaultView.Sort = String.Empty
    End If

    For Each Column In Me.Columns
      Column.GetHeaderCell.SortGlyphDirection = SortOrder.None
    Next

  End Sub

  Private Function f_getColumnbyDatacolumnName(ByVal p_Name As String) As VSDataGridViewColumn
    Dim oCol As VSDataGridViewColumn = Nothing

    ' Brackets are stripped so entries such as "[A]" match. The comparison with DataPropertyName
    ' is exact and case-sensitive, and the first column in collection order wins.
    Dim strName As String = p_Name.Replace("[", "").Replace("]", "")

    For Each oCol In Me.Columns
      If oCol.DataPropertyName = strName Then
        Return oCol
      End If
    Next
    Return Nothing

  End Function

#End Region




End Class
