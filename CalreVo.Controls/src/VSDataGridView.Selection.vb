' Manages the grid's own selection of whole rows, whole columns or single cells, kept in lists
' keyed by an increasing counter beside the control's Selected flags. It also links several grids
' into a group that shares selection clearing and copied content. Public Change, Add, Range and
' Remove methods for each kind update the lists through private helpers that set the Selected
' flags and repaint. _sLastSelection holds the anchor that the Range methods extend from, and
' _TypeSelectionCourante says which kind is active; switching kinds passes the old selection to
' EffaceSelection. Most public methods share the _blnSelectionEncours flag: the outermost call
' claims it and is the one that clears it and raises OnSelectionChanged, so a compound operation
' such as SelectAllRows notifies once. A menu handler maps each item's integer Tag to one of these
' operations at the stored click position.
#Region "Imports"

Imports ClosedXML.Excel
Imports Vs = CalreVo.Controls
Imports CalreVo.DataSources

#End Region

Partial Public Class VSDataGridView
    Inherits DataGridView

#Region "Variables"

#End Region

#Region "Evènements"

    ''' <summary>
    ''' The item's Tag is converted with CInt to an action code, and the cell found by HitTest at
    ''' _CurrentClickPosition (client coordinates, as HitTest expects) is the target. Only a sender
    ''' whose exact type is ToolStripMenuItem is acted on, because a subclass fails the Is
    ''' comparison. Codes that index Me(row)(column) need the click to have landed on a cell, since
    ''' HitTest reports -1 indices anywhere else.
    ''' </summary>
    Private Sub OnclickMenu(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lHti = Me.HitTest(_CurrentClickPosition.X, _CurrentClickPosition.Y)
        If sender.GetType() Is GetType(ToolStripMenuItem) Then
            ' The codes are not in sequence: code 1 passes Nothing to Copier while code 15 passes
            ' the clicked cell, and the editing codes 16 and 17 come after 14.
            Select Case CInt(CType(sender, ToolStripMenuItem).Tag)
                Case 1 ' Copie
                    Me.Copier(Nothing)
                Case 15 ' Copie un cellule
                    Me.Copier(Me(lHti.RowIndex)(lHti.ColumnIndex))
                Case 2 ' Couper
                    MessageBox.Show("Couper sélection")
                Case 3 ' Coller
                    Me.Coller(Me(lHti.RowIndex)(lHti.ColumnIndex))
                Case 4  'Désélectionner
                    Me(lHti.RowIndex)(lHti.ColumnIndex).Selected = False
                Case 5 ' Sélectionner
                    Me(lHti.RowIndex)(lHti.ColumnIndex).Selected = True
                Case 6 ' Supprimer des éléments sélectionnés
                    ' Row removal and addition go through the public methods, whose own range
                    ' checks ignore a negative index, so these two codes do nothing when the click
                    ' missed every row.
                    Me.RowSelectionRemove(lHti.RowIndex)
                Case 7 ' Ajouter aux éléments sélectionnés
                    RowSelectionAdd(lHti.RowIndex)
                Case 8 ' trie ascendant
                    ' This Sort overload sorts by the given column in the given direction, so the
                    ' click must have been on a column with an index of 0 or more.
                    Me.Sort(Me.Columns(lHti.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
                Case 9 ' trie déscendant 
                    Me.Sort(Me.Columns(lHti.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)
                Case 10 ' effacer filtre 
                    Me.UnSort()
                Case 11 ' delete ligne 
                Case 12
                Case 13 ' Annuler
                    Me.Annuler()
                Case 14 ' Refaire
                    Me.Refaire()
                Case 16 ' Activer l'édition
                    ' EditOnEnter opens the editor as soon as a cell becomes current, while
                    ' EditProgrammatically (code 17) lets editing start only through a BeginEdit
                    ' call from code.
                    EditMode = DataGridViewEditMode.EditOnEnter
                Case 17 ' Désactiver l'édition
                    EditMode = DataGridViewEditMode.EditProgrammatically
            End Select

        End If
    End Sub

#End Region

#Region "Associations de grilles"

    ''' <summary>
    ''' Links this grid with p_DataGridView and, through the nested calls, with every grid already
    ''' linked to either side, so the whole group ends up mutually associated. Trace for
    ''' A.Associer(B): A sets its flag, then B.Associer(A) makes B link its own partners with A and
    ''' subscribe to A. Next each grid already in A's list is linked with B, and finally A
    ''' subscribes to B's two events and stores B. A grid already in the list is skipped, so a
    ''' repeated call adds no second handler.
    ''' </summary>
    Public Sub Associer(ByRef p_DataGridView As VSDataGridView)
        Try
            ' The flag makes any call that comes back into this grid while it is associating
            ' return at once. That stops the mutual calls from recursing forever and keeps
            ' _oListAssociation from changing while the loop below enumerates it.
            If _blnAssociationEnCours = False Then
                _blnAssociationEnCours = True
                If Not _oListAssociation.Contains(p_DataGridView) Then
                    p_DataGridView.Associer(Me)
                    For Each o As VSDataGridView In _oListAssociation
                        o.Associer(p_DataGridView)
                    Next
                    AddHandler p_DataGridView.AssociationSelectionChanged, AddressOf f_Association_Selection_Change
                    AddHandler p_DataGridView.AssociationCopyChanged, AddressOf f_Association_Copie_Change
                    _oListAssociation.Add(p_DataGridView)
                End If
                _blnAssociationEnCours = False
            End If
        Catch ex As Exception
            ' On any exception the flag is reset so later associations are not refused; links made
            ' before the failure stay in place.
            _blnAssociationEnCours = False
        End Try
    End Sub

#Region "Evenements et handlers"

    ''' <summary>
    ''' Associated grids subscribe to these in Associer, so raising one on this grid runs the
    ''' matching handler below on each partner.
    ''' </summary>
    Public Event AssociationSelectionChanged As AssociationSelectionChangedEventHandler
    Public Event AssociationCopyChanged As AssociationCopyChangedEventHandler

    ''' <summary>
    ''' When a partner raises AssociationSelectionChanged, this grid calls ClearSelection on itself,
    ''' so a selection made in one grid of the group is cleared in the others.
    ''' </summary>
    Private Sub f_Association_Selection_Change(ByRef sender As Object, ByRef e As System.EventArgs)
        Me.ClearSelection()
    End Sub

    Private Sub f_Association_Copie_Change(ByRef sender As Object, ByRef e As System.EventArgs)
        ' Takes the partner's GetCopieEnCours result as this grid's _CopieCell, so what the
        ' raising grid holds is shared with the group. The sender must be a VSDataGridView, or
        ' DirectCast throws InvalidCastException.
        _CopieCell = DirectCast(sender, VSDataGridView).GetCopieEnCours
    End Sub

#End Region

#End Region

#Region "Sélection lignes, colonnes, cellules"

#Region "Méthodes publique de sélection"

#Region "Sélection lignes"

    ''' <summary>
    ''' Sélection de ligne
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <remarks></remarks>
    Public Sub RowSelectionChange(ByVal p_RowIndex As Integer)
        ' Replaces the selection with the single row p_RowIndex; an index outside 0 to Rows.Count
        ' - 1 does nothing.
        If p_RowIndex >= 0 Then
            If p_RowIndex >= Me.Rows.Count Then
                Exit Sub
            End If
            ' blnForce is True only when this call claimed _blnSelectionEncours. Only then does it
            ' release the flag and raise OnSelectionChanged, so calls nested inside SelectAllRows
            ' or another operation stay silent.
            Dim blnForce As Boolean
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                blnForce = True
            End If
            Dim oCurrentCell As VsDataGridViewCell = Me.CurrentCell
            ' Making the row's first visible cell current scrolls that row into view. The previous
            ' current cell is saved so that its column can be restored when it was already on this
            ' row.
            CurrentCell = Me(p_RowIndex).GetFirstVisibleCell
            ' If this row is already the only selected row, nothing changes: the flag is released
            ' when owned and no event is raised.
            If (_TypeSelectionCourante = eDataGridViewTypeSelection.Ligne) AndAlso _ListSelectionLignes.Count = 1 AndAlso _ListSelectionLignes.ContainsValue(p_RowIndex) Then
                If blnForce Then _blnSelectionEncours = False
                Exit Sub
            Else
                EffaceSelection(_TypeSelectionCourante, True)
            End If
            ' The anchor records the row with Column -1, and RowSelectionRange extends from it.
            ' Example: RowSelectionChange(4) then RowSelectionRange(7) selects rows 4 to 7.
            With _sLastSelection
                .Type = eDataGridViewTypeSelection.Ligne
                .Reference.Column = -1
                .Reference.Row = p_RowIndex
            End With
            _TypeSelectionCourante = eDataGridViewTypeSelection.Ligne
            AjouteSelectionLigne(p_RowIndex)
            ' Example: with the current cell at row 3, column 5, RowSelectionChange(3) gives back
            ' (3, 5), while RowSelectionChange(4) leaves the current cell on row 4's first visible
            ' cell.
            If Not oCurrentCell Is Nothing AndAlso CurrentCell.RowIndex = oCurrentCell.RowIndex Then
                CurrentCell = oCurrentCell
            End If
            _blnSelectionChange = True
            If blnForce Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ajout de ligne à la sélection
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <remarks></remarks>
    Public Sub RowSelectionAdd(ByVal p_RowIndex As Integer)
        ' Adds one row to a row selection and makes it the new anchor; out-of-range indices are
        ' ignored.
        If p_RowIndex >= 0 Then
            If p_RowIndex >= Me.Rows.Count Then
                Exit Sub
            End If
            Dim blnForce As Boolean
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                blnForce = True
            End If
            ' While cells or columns are the active kind, everything (Tout) is passed to
            ' EffaceSelection before the row is added. A row already listed returns early, so it
            ' is never listed twice.
            If _TypeSelectionCourante <> eDataGridViewTypeSelection.Ligne Then
                Me.EffaceSelection(eDataGridViewTypeSelection.Tout, True)
            ElseIf _ListSelectionLignes.ContainsValue(p_RowIndex) Then
                If blnForce Then _blnSelectionEncours = False
                Exit Sub
            End If
            ' Moving the anchor here means a following RowSelectionRange extends from the row just
            ' added rather than from the earlier anchor.
            With _sLastSelection
                .Type = eDataGridViewTypeSelection.Ligne
                .Reference.Column = -1
                .Reference.Row = p_RowIndex
            End With
            _TypeSelectionCourante = eDataGridViewTypeSelection.Ligne
            AjouteSelectionLigne(p_RowIndex)
            _blnSelectionChange = True
            If blnForce Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ajoute à la selection les lignes entre la dernière lige et la nouvelle
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <param name="p_blnAjout">Indique si l'on remplace la précédente sélection</param>
    ''' <remarks></remarks>
    Public Sub RowSelectionRange(ByVal p_RowIndex As Integer, Optional ByVal p_blnAjout As Boolean = False)
        If p_RowIndex >= 0 Then
            If p_RowIndex >= Me.Rows.Count Then
                Exit Sub
            End If
            Dim blnForce As Boolean
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                blnForce = True
            End If
            ' lnglastSelection is the anchor row the range runs from. When the previous anchor was
            ' not a row, the target itself becomes the anchor and the range is that single row.
            Dim lnglastSelection As Integer = 0
            If _TypeSelectionCourante <> eDataGridViewTypeSelection.Ligne Then
                Me.EffaceSelection(eDataGridViewTypeSelection.Tout, True)
            End If
            If _sLastSelection.Type = eDataGridViewTypeSelection.Ligne Then
                lnglastSelection = _sLastSelection.Reference.Row
            Else 'derniere sélection  non ligne, on change
                lnglastSelection = p_RowIndex
                _TypeSelectionCourante = eDataGridViewTypeSelection.Ligne
                With _sLastSelection
                    .Type = eDataGridViewTypeSelection.Ligne
                    .Reference.Column = -1
                    .Reference.Row = p_RowIndex
                End With
            End If
            ' With p_blnAjout False the current rows are passed to EffaceSelection before the
            ' range is added. With True that step is skipped, and the ContainsValue checks below
            ' keep rows already listed from being added twice.
            If p_blnAjout = False Then
                Me.EffaceSelection(eDataGridViewTypeSelection.Ligne, False)
            End If
            ' The anchor itself is not moved, so successive calls all measure from the same row.
            ' Example: anchor 6 and target 3 make the Step -1 loop add 6, 5, 4, 3, while anchor 6
            ' and target 6 add only row 6, because a loop from 6 to 6 Step -1 runs once.
            If lnglastSelection < p_RowIndex Then ' sélection descendante  
                For i As Integer = lnglastSelection To p_RowIndex
                    If Not _ListSelectionLignes.ContainsValue(i) Then Me.AjouteSelectionLigne(i)
                    _blnSelectionChange = True
                Next
            Else 'sélection montante  
                For i As Integer = lnglastSelection To p_RowIndex Step -1
                    If Not _ListSelectionLignes.ContainsValue(i) Then Me.AjouteSelectionLigne(i)
                    _blnSelectionChange = True
                Next
            End If
            _TypeSelectionCourante = eDataGridViewTypeSelection.Ligne
            If blnForce Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ajoute une ligne à la liste des lignes sélectionnées
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <remarks></remarks>
    Private Sub AjouteSelectionLigne(ByVal p_RowIndex As Integer)
        ' Keys come from _intLastRowSelectionKey, incremented before each Add, so each entry gets
        ' a key larger than any earlier one and key order follows the order rows were added.
        ' Nothing here rejects a row already listed; RowSelectionAdd and RowSelectionRange check
        ' ContainsValue before calling.
        If p_RowIndex >= 0 AndAlso p_RowIndex < Me.Rows.Count Then
            _intLastRowSelectionKey += 1
            _ListSelectionLignes.Add(_intLastRowSelectionKey, p_RowIndex)
            f_SelectionLigne(p_RowIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Sélectionne ou désélectionne une ligne et ses cellules sélectionnables
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <param name="p_blnSelect"></param>
    ''' <remarks></remarks>
    Private Sub f_SelectionLigne(ByVal p_RowIndex As Integer, ByVal p_blnSelect As Boolean)
        ' Rows outside 0 to Rows.Count - 1 are ignored.
        If p_RowIndex >= 0 AndAlso p_RowIndex < Me.Rows.Count Then
            Me(p_RowIndex).Selected = p_blnSelect
            ' .NET selects a full-row-select row with its cells; Mono does not, so the row is set too.
            If MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect Then MyBase.Rows(p_RowIndex).Selected = p_blnSelect
            ' InvalidateRow and InvalidateCell force a repaint so the new Selected state shows at
            ' once.
            Me.InvalidateRow(p_RowIndex)
            For intCol As Integer = 0 To Me.Columns.Count - 1
                ' Only cells of Selectable columns change; cells in other columns keep their
                ' previous Selected value.
                If Me.Columns(intCol).Selectable Then
                    f_GetLigne(p_RowIndex)(intCol).Selected = p_blnSelect
                    Me.InvalidateCell(intCol, p_RowIndex)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Retire une ligne de la sélection
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <remarks></remarks>
    Public Sub RowSelectionRemove(ByVal p_RowIndex As Integer)
        ' A row that is out of range or not listed is ignored. IndexOfValue finds the first entry
        ' holding that row, so one entry is removed. No OnSelectionChanged is raised and the
        ' anchor is left as it was; only _blnSelectionChange records the change.
        If p_RowIndex >= 0 AndAlso p_RowIndex < Me.Rows.Count AndAlso _ListSelectionLignes.ContainsValue(p_RowIndex) Then
            f_SelectionLigne(p_RowIndex, False)
            _ListSelectionLignes.RemoveAt(_ListSelectionLignes.IndexOfValue(p_RowIndex))
            _blnSelectionChange = True
        End If
    End Sub

#End Region

#Region "Sélection colonnes"

    ''' <summary>
    ''' Sélection de colonne
    ''' </summary>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub ColumnSelectionChange(ByVal p_ColumnIndex As Integer)
        ' Replaces the selection with the single column p_ColumnIndex; out-of-range indices are
        ' ignored.
        If p_ColumnIndex >= 0 Then
            If p_ColumnIndex >= Me.Columns.Count Then
                Exit Sub
            End If
            Dim oCurrentCell As VsDataGridViewCell = Me.CurrentCell
            Dim B As Boolean
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                B = True
            End If
            ' Making the column's cell on the first displayed row current scrolls the column into
            ' view without moving vertically. When no row is displayed this step is skipped.
            If Me.FirstDisplayedScrollingRowIndex >= 0 AndAlso Me.FirstDisplayedScrollingRowIndex < Me.Rows.Count Then
                Me.CurrentCell = Me(Me.FirstDisplayedScrollingRowIndex)(p_ColumnIndex)
            End If
            ' If this column is already the only selected column, nothing changes and the flag is
            ' released when owned.
            If (_TypeSelectionCourante = eDataGridViewTypeSelection.Colonne) AndAlso _ListSelectionColonnes.Count = 1 AndAlso _ListSelectionColonnes.ContainsValue(p_ColumnIndex) Then
                If B Then _blnSelectionEncours = False
                Exit Sub
            Else
                EffaceSelection(_TypeSelectionCourante, True)
            End If
            ' The anchor records the column with Row -1 for ColumnSelectionRange to extend from.
            With _sLastSelection
                .Type = eDataGridViewTypeSelection.Colonne
                .Reference.Column = p_ColumnIndex
                .Reference.Row = -1
            End With
            _TypeSelectionCourante = eDataGridViewTypeSelection.Colonne
            AjouteSelectionColonne(p_ColumnIndex)
            ' The saved current cell is restored whatever its row or column, unlike
            ' RowSelectionChange, so the current cell does not follow the column selection. If it
            ' was Nothing, it goes back to Nothing.
            Me.CurrentCell = oCurrentCell
            _blnSelectionChange = True
            If B Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ajout de colonne à la sélection
    ''' </summary>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub ColumnSelectionAdd(ByVal p_ColumnIndex As Integer)
        If p_ColumnIndex >= 0 Then
            If p_ColumnIndex >= Me.Columns.Count Then Exit Sub
            Dim B As Boolean
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                B = True
            End If
            ' While rows or cells are the active kind, everything (Tout) is passed to
            ' EffaceSelection first. A column already listed returns early, so it is never listed
            ' twice.
            If _TypeSelectionCourante <> eDataGridViewTypeSelection.Colonne Then
                Me.EffaceSelection(eDataGridViewTypeSelection.Tout, True)
            ElseIf _ListSelectionColonnes.ContainsValue(p_ColumnIndex) Then
                If B Then _blnSelectionEncours = False
                Exit Sub
            End If
            With _sLastSelection
                .Type = eDataGridViewTypeSelection.Colonne
                .Reference.Column = p_ColumnIndex
                .Reference.Row = -1
            End With
            _TypeSelectionCourante = eDataGridViewTypeSelection.Colonne
            AjouteSelectionColonne(p_ColumnIndex)
            _blnSelectionChange = True
            If B Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Ajoute à la selection les colonnes entre la dernière colonne et la nouvelle
    ''' </summary>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub ColumnSelectionRange(ByVal p_ColumnIndex As Integer)
        If p_ColumnIndex >= 0 Then
            If p_ColumnIndex >= Me.Columns.Count Then
                Exit Sub
            End If
            Dim blnForce As Boolean
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                blnForce = True
            End If
            ' lnglastSelection is the anchor column. When the previous anchor was not a column,
            ' the target becomes the anchor and only that column is selected.
            Dim lnglastSelection As Integer = 0
            If _TypeSelectionCourante <> eDataGridViewTypeSelection.Colonne Then
                Me.EffaceSelection(eDataGridViewTypeSelection.Tout, True)
            End If
            If _sLastSelection.Type = eDataGridViewTypeSelection.Colonne Then
                lnglastSelection = _sLastSelection.Reference.Column
            Else 'derniere sélection  non colonne, on change
                lnglastSelection = p_ColumnIndex
                _TypeSelectionCourante = eDataGridViewTypeSelection.Colonne
                With _sLastSelection
                    .Type = eDataGridViewTypeSelection.Colonne
                    .Reference.Column = p_ColumnIndex
                    .Reference.Row = -1
                End With
            End If
            ' There is no option to keep earlier columns here: the column selection is always
            ' passed to EffaceSelection before the range, and the loops add columns without a
            ' ContainsValue check. Example: anchor column 2 and target 5 add 2, 3, 4, 5, and a
            ' later call with target 0 adds 2, 1, 0 from the same anchor.
            Me.EffaceSelection(eDataGridViewTypeSelection.Colonne, False)
            If lnglastSelection < p_ColumnIndex Then ' sélection descendante  
                For i As Integer = lnglastSelection To p_ColumnIndex
                    Me.AjouteSelectionColonne(i)
                Next
            Else 'sélection montante  
                For i As Integer = lnglastSelection To p_ColumnIndex Step -1
                    Me.AjouteSelectionColonne(i)
                Next
            End If
            _TypeSelectionCourante = eDataGridViewTypeSelection.Colonne
            _blnSelectionChange = True
            If blnForce Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retire une colonne de la sélection
    ''' </summary>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub ColumnSelectionRemove(ByVal p_ColumnIndex As Integer)
        If p_ColumnIndex >= 0 Then
            If p_ColumnIndex >= Me.Columns.Count Then
                Exit Sub
            End If
            ' Only a listed column is removed, and IndexOfValue removes its first entry. As with
            ' rows, no event is raised and the anchor stays.
            If _ListSelectionColonnes.ContainsValue(p_ColumnIndex) Then
                f_SelectionColonne(p_ColumnIndex, False)
                _ListSelectionColonnes.RemoveAt(_ListSelectionColonnes.IndexOfValue(p_ColumnIndex))
                _blnSelectionChange = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ajoute une colonne à la liste des colonnes sélectionnées
    ''' </summary>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Private Sub AjouteSelectionColonne(ByVal p_ColumnIndex As Integer)
        If p_ColumnIndex >= 0 Then
            If p_ColumnIndex >= Me.Columns.Count Then
                Exit Sub
            End If
            ' Keys follow the same increasing counter scheme as rows, so key order matches the
            ' order columns were added.
            _intLastColSelectionKey += 1
            _ListSelectionColonnes.Add(_intLastColSelectionKey, p_ColumnIndex)
            f_SelectionColonne(p_ColumnIndex, True)
        End If
    End Sub

    ''' <summary>
    ''' Sélectionne ou désélectionne une colonne et ses cellules
    ''' </summary>
    ''' <param name="p_ColumnIndex"></param>
    ''' <param name="p_blnSelect"></param>
    ''' <remarks></remarks>
    Private Sub f_SelectionColonne(ByVal p_ColumnIndex As Integer, ByVal p_blnSelect As Boolean)
        ' This helper makes its own use of _blnSelectionEncours. Called outside an operation it
        ' raises OnSelectionChanged itself, while inside ColumnSelectionChange and the others it
        ' stays silent.
        Dim blnForce As Boolean = False
        If p_ColumnIndex >= 0 Then
            If p_ColumnIndex >= Me.Columns.Count Then
                Exit Sub
            End If
            If _blnSelectionEncours = False Then
                _blnSelectionEncours = True
                blnForce = True
            End If
            ' A column that isn't Selectable is still listed by the caller, but none of its
            ' Selected flags change.
            If Me.Columns(p_ColumnIndex).Selectable Then
                Me.InvalidateColumn(p_ColumnIndex)
                Me.Columns(p_ColumnIndex).Selected = p_blnSelect
                ' Each row's cell in the column is set, so the cost grows with the row count.
                For intRow As Integer = 0 To Me.Rows.Count - 1
                    f_GetLigne(intRow)(p_ColumnIndex).Selected = p_blnSelect
                Next
            End If
            If blnForce Then
                _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

#End Region

#Region "Sélection cellules"

    ''' <summary>
    ''' Sélection de cellule
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub CellSelectionChange(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        ' Replaces the selection with the single cell (p_RowIndex, p_ColumnIndex); negative
        ' indices do nothing.
        If p_RowIndex >= 0 Then
            If p_RowIndex > Me.Rows.Count Then
                Exit Sub
            End If
            If p_ColumnIndex >= 0 Then
                Dim blnSelectTaille As Boolean = False
                If p_ColumnIndex > Me.Columns.Count Then
                    Exit Sub
                End If
                If _blnSelectionEncours = False Then
                    _blnSelectionEncours = True
                    blnSelectTaille = True
                End If
                ' A cell being edited is committed first. If EndEdit returns False because the
                ' value was not accepted, the selection is left unchanged and the flag is
                ' released.
                If Me.IsCurrentCellInEditMode Then
                    If Not Me.EndEdit Then
                        If blnSelectTaille Then _blnSelectionEncours = False
                        Exit Sub
                    End If
                End If
                ' Making the target cell current scrolls it into view before the selection lists
                ' are touched.
                Me.CurrentCell = Me(p_RowIndex)(p_ColumnIndex)
                ' If that cell is already the only selected cell, nothing more happens.
                If (_TypeSelectionCourante = eDataGridViewTypeSelection.Cellule) AndAlso _ListSelectionCellules.Count = 1 Then
                    For Each o As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
                        If o.Column = p_ColumnIndex AndAlso o.Row = p_RowIndex Then
                            If blnSelectTaille Then _blnSelectionEncours = False
                            Exit Sub
                        End If
                    Next
                End If
                EffaceSelection(_TypeSelectionCourante, True)
                ' The clicked cell becomes the anchor that CellSelectionRange extends from.
                With _sLastSelection
                    .Type = eDataGridViewTypeSelection.Cellule
                    .Reference.Column = p_ColumnIndex
                    .Reference.Row = p_RowIndex
                End With
                _TypeSelectionCourante = eDataGridViewTypeSelection.Cellule
                AjoutSelectionCellule(p_RowIndex, p_ColumnIndex)
                _blnSelectionChange = True
                If blnSelectTaille Then
                    _blnSelectionEncours = False
                    OnSelectionChanged(EventArgs.Empty)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ajout de cellule à la sélection
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <param name="p_ColumnIndex"></param>
    ''' <remarks></remarks>
    Public Sub CellSelectionAdd(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        ' Adds one cell to a cell selection and makes it the anchor; negative indices do nothing.
        If p_RowIndex >= 0 Then
            If p_RowIndex > Me.Rows.Count Then
                Exit Sub
            End If
            If p_ColumnIndex >= 0 Then
                If p_ColumnIndex > Me.Columns.Count Then
                    Exit Sub
                End If
                Dim blnForce As Boolean
                If _blnSelectionEncours = False Then
                    _blnSelectionEncours = True
                    blnForce = True
                End If
                Me.CurrentCell = Me(p_RowIndex)(p_ColumnIndex)
                ' While rows or columns are the active kind, everything (Tout) is passed to
                ' EffaceSelection first. A cell already in the list returns early so that it is
                ' not added twice.
                If _TypeSelectionCourante <> eDataGridViewTypeSelection.Cellule Then
                    Me.EffaceSelection(eDataGridViewTypeSelection.Tout, True)
                Else
                    For Each o As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
                        If o.Column = p_ColumnIndex AndAlso o.Row = p_RowIndex Then
                            If blnForce Then _blnSelectionEncours = False
                            Exit Sub
                        End If
                    Next
                End If
                With _sLastSelection
                    .Type = eDataGridViewTypeSelection.Cellule
                    .Reference.Column = p_ColumnIndex
                    .Reference.Row = p_RowIndex
                End With
                _TypeSelectionCourante = eDataGridViewTypeSelection.Cellule
                AjoutSelectionCellule(p_RowIndex, p_ColumnIndex)
                ' f_ForceSelectionCellules runs after each single addition, as it does after a
                ' CellSelectionRange call with p_blnAjoute True.
                f_ForceSelectionCellules()
                _blnSelectionChange = True
                If blnForce Then _blnSelectionEncours = False
                OnSelectionChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sélectionne toutes les cellules
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectAll()
        ' The first displayed cell is saved because selecting the range makes the bottom-right
        ' cell current, which scrolls the grid. Restoring it afterwards puts the view back where
        ' it was.
        Dim oFirstcell As VsDataGridViewCell = Me.FirstDisplayedCell
        Dim oCurrentCell As VsDataGridViewCell = Me.CurrentCell
        Dim blnForce As Boolean
        If _blnSelectionEncours = False Then
            _blnSelectionEncours = True
            blnForce = True
        End If
        ' Layout is suspended while many cells change and resumed with a layout pass at the end.
        Me.SuspendLayout()
        Me.ClearSelection()
        Me.CurrentCell = Nothing
        With _sLastSelection
            .Type = eDataGridViewTypeSelection.Cellule
            .Reference = New sDataGridViewCellCoordinate
            .Reference.Column = 0
            .Reference.Row = 0
        End With
        ' CellSelectionAdd replaces the anchor set above with the first row's first visible
        ' cell, wherever the grid is scrolled. The range then extends from there to the last row
        ' and column, keeping that anchor (p_blnNewPosition False) and adding to the cell just
        ' selected (p_blnAjoute True).
        Dim oStart As VsDataGridViewCell = Nothing
        ' With no rows, oStart stays Nothing and nothing beyond the earlier ClearSelection
        ' happens.
        If RowCount > 0 Then oStart = Me(0).GetFirstVisibleCell
        If oStart IsNot Nothing Then
            Me.CellSelectionAdd(oStart.RowIndex, oStart.ColumnIndex)
            Me.CellSelectionRange(RowCount - 1, ColumnCount - 1, False, True, True)
        End If
        If oFirstcell IsNot Nothing Then Me.FirstDisplayedCell = oFirstcell
        Me.ResumeLayout(True)
        If blnForce Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Sélectionne toutes les lignes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectAllRows()
        Dim oFirstcell As VsDataGridViewCell = Me.FirstDisplayedCell
        Dim oCurrentCell As VsDataGridViewCell = Me.CurrentCell
        Dim B As Boolean
        If _blnSelectionEncours = False Then
            _blnSelectionEncours = True
            B = True
        End If
        Me.SuspendLayout()
        Me.ClearSelection()
        Me.CurrentCell = Nothing
        ' RowSelectionChange(0) replaces this Cellule anchor with row 0 as the row anchor, which
        ' RowSelectionRange then extends to the last row. Example: 5 rows select 0 to 4. With no
        ' rows both calls return at once: RowSelectionChange because 0 is not below Rows.Count,
        ' and RowSelectionRange because -1 is negative.
        With _sLastSelection
            .Type = eDataGridViewTypeSelection.Cellule
            .Reference = New sDataGridViewCellCoordinate
            .Reference.Column = 0
            .Reference.Row = 0
        End With
        ' Both nested calls find the flag already held, so neither raises OnSelectionChanged; the
        ' single event comes at the end of this method.
        Me.RowSelectionChange(0)
        Me.RowSelectionRange(RowCount - 1, False)
        If oFirstcell IsNot Nothing Then Me.FirstDisplayedCell = oFirstcell
        Me.ResumeLayout(True)
        If B Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' Sélectionne toutes les colonnes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectAllColumns()
        Dim oFirstcell As VsDataGridViewCell = Me.FirstDisplayedCell
        Dim oCurrentCell As VsDataGridViewCell = Me.CurrentCell
        Dim B As Boolean
        If _blnSelectionEncours = False Then
            _blnSelectionEncours = True
            B = True
        End If
        Me.SuspendLayout()
        Me.ClearSelection()
        Me.CurrentCell = Nothing
        With _sLastSelection
            .Type = eDataGridViewTypeSelection.Cellule
            .Reference = New sDataGridViewCellCoordinate
            .Reference.Column = 0
            .Reference.Row = 0
        End With
        ' Only the first visible column is used as the anchor, and the range then reaches the last
        ' column index, including hidden columns after it, since only Selectable is checked when
        ' flags are set. If no column is visible, the anchor stays of kind Cellule, so
        ' ColumnSelectionRange uses the last column as its own anchor and selects that one column.
        For Each oColumn As VSDataGridViewColumn In Me.Columns
            If oColumn.Visible Then
                Me.ColumnSelectionChange(oColumn.Index)
                Exit For
            End If
        Next
        Me.ColumnSelectionRange(Columns.Count - 1)

        If oFirstcell IsNot Nothing Then Me.FirstDisplayedCell = oFirstcell
        Me.ResumeLayout(True)
        If B Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Ajoute à la selection les cellules entre la première cellule et la nouvelle
    ''' </summary>
    ''' <param name="p_RowIndex"></param>
    ''' <param name="p_ColumnIndex"></param>
    ''' <param name="p_blnNewPosition"></param>
    ''' <remarks></remarks>
    Public Sub CellSelectionRange(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, Optional ByVal p_blnNewPosition As Boolean = True, Optional ByVal p_blnAjoute As Boolean = False, Optional ByVal p_blnGlisser As Boolean = False)
        ' Selects the rectangle between the anchor in _sLastSelection and (p_RowIndex,
        ' p_ColumnIndex). p_blnNewPosition moves the anchor to the target at the end and is also
        ' handed to EffaceSelection. p_blnAjoute keeps an existing cell selection. p_blnGlisser is
        ' drag mode, in which cells left outside the rectangle are removed afterwards instead of
        ' clearing beforehand.
        If p_RowIndex >= 0 Then
            If p_RowIndex > Me.Rows.Count Then
                Exit Sub
            End If
            If p_ColumnIndex >= 0 Then
                Dim blnSelectTaille As Boolean = False
                If p_ColumnIndex > Me.Columns.Count Then
                    Exit Sub
                End If
                If _blnSelectionEncours = False Then
                    _blnSelectionEncours = True
                    blnSelectTaille = True
                End If
                ' Only a visible cell is made current, since DataGridView throws when CurrentCell
                ' is set to a hidden cell.
                If Me(p_RowIndex).Item(p_ColumnIndex).Visible Then
                    Me.CurrentCell = Me(p_RowIndex)(p_ColumnIndex)
                End If
                ' A fresh rectangle, or one started while rows or columns are active, passes
                ' everything to EffaceSelection first.
                If p_blnAjoute = False OrElse _TypeSelectionCourante <> eDataGridViewTypeSelection.Cellule Then
                    EffaceSelection(eDataGridViewTypeSelection.Tout, True)
                End If
                Dim lngLastcolIndex, lngLastRowIndex As Integer
                ' When the previous anchor was not a cell, the target becomes the anchor and the
                ' rectangle is that single cell.
                If _sLastSelection.Type = eDataGridViewTypeSelection.Cellule Then
                    lngLastcolIndex = _sLastSelection.Reference.Column
                    lngLastRowIndex = _sLastSelection.Reference.Row
                Else
                    lngLastcolIndex = p_ColumnIndex
                    lngLastRowIndex = p_RowIndex
                    _TypeSelectionCourante = eDataGridViewTypeSelection.Cellule
                    With _sLastSelection
                        .Type = eDataGridViewTypeSelection.Cellule
                        .Reference.Column = p_ColumnIndex
                        .Reference.Row = p_RowIndex
                    End With
                End If


                ' Outside drag mode the cell list goes to EffaceSelection with p_blnNewPosition
                ' before the rectangle is added. While dragging, the list is kept and pruned after
                ' the rectangle is added.
                If p_blnGlisser = False Then
                    EffaceSelection(eDataGridViewTypeSelection.Cellule, p_blnNewPosition)
                End If
                _TypeSelectionCourante = eDataGridViewTypeSelection.Cellule
                ' sélection selon l'ordre de sélection
                If lngLastcolIndex < p_ColumnIndex Then
                    ' Columns run from the anchor column to the target column and, within each,
                    ' rows run from the anchor row to the target row, each in whichever direction
                    ' it needs. Example: anchor (row 2, column 1) and target (row 0, column 3)
                    ' give columns 1, 2, 3, each with rows 2, 1, 0, nine cells in all.
                    For intCol As Integer = lngLastcolIndex To p_ColumnIndex
                        If lngLastRowIndex < p_RowIndex Then
                            For intRow As Integer = lngLastRowIndex To p_RowIndex
                                AjoutSelectionCellule(intRow, intCol)
                            Next
                        Else
                            For intRow As Integer = lngLastRowIndex To p_RowIndex Step -1
                                AjoutSelectionCellule(intRow, intCol)
                            Next
                        End If
                    Next
                Else  'sélection montante  
                    For intCol As Integer = lngLastcolIndex To p_ColumnIndex Step -1
                        If lngLastRowIndex < p_RowIndex Then
                            For intRow As Integer = lngLastRowIndex To p_RowIndex
                                AjoutSelectionCellule(intRow, intCol)
                            Next
                        Else
                            For intRow As Integer = lngLastRowIndex To p_RowIndex Step -1
                                AjoutSelectionCellule(intRow, intCol)
                            Next
                        End If
                    Next
                End If
                ' SortarSupprimer collects the cells to drop, so that CellSelectionRemove runs
                ' after the scan rather than while _ListSelectionCellules.Values is being
                ' enumerated.
                Dim SortarSupprimer As New List(Of sDataGridViewCellCoordinate)
                ' efface les colonnes  lignes à l'extérieur du rectangle et qui ont pourtant étaient sélèctionnées lors du déplacement avec la souris
                If p_blnGlisser AndAlso Not (My.Computer.Keyboard.CtrlKeyDown OrElse My.Computer.Keyboard.ShiftKeyDown) Then
                    If lngLastcolIndex < p_ColumnIndex Then
                        If lngLastRowIndex < p_RowIndex Then
                            For Each oCoor As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
                                If oCoor.Column < lngLastcolIndex OrElse oCoor.Column > p_ColumnIndex Then
                                    SortarSupprimer.Add(oCoor)
                                ElseIf oCoor.Row < lngLastRowIndex OrElse oCoor.Row > p_RowIndex Then

                                    SortarSupprimer.Add(oCoor)
                                End If
                            Next
                            'À gauche en haut, de la droite en bas, 
                        Else
                            'À gauche en bas,  de la droite en haut
                            For Each oCoor As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
                                If oCoor.Column < lngLastcolIndex OrElse oCoor.Column > p_ColumnIndex Then
                                    SortarSupprimer.Add(oCoor)
                                ElseIf oCoor.Row < p_RowIndex OrElse oCoor.Row > lngLastRowIndex Then
                                    SortarSupprimer.Add(oCoor)
                                End If
                            Next
                        End If
                    Else 'De la droite de 
                        If lngLastRowIndex < p_RowIndex Then
                            'droite en haut, de la gauche en bas,  
                            For Each oCoor As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
                                If oCoor.Column < p_ColumnIndex OrElse oCoor.Column > lngLastcolIndex Then
                                    SortarSupprimer.Add(oCoor)
                                ElseIf oCoor.Row < lngLastRowIndex OrElse oCoor.Row > p_RowIndex Then
                                    SortarSupprimer.Add(oCoor)
                                End If
                            Next
                            'À gauche en bas,  de la droite en haut
                        Else
                            For Each oCoor As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
                                If oCoor.Column < p_ColumnIndex OrElse oCoor.Column > lngLastcolIndex Then
                                    SortarSupprimer.Add(oCoor)
                                ElseIf oCoor.Row < p_RowIndex OrElse oCoor.Row > lngLastRowIndex Then
                                    SortarSupprimer.Add(oCoor)
                                End If
                            Next
                        End If
                    End If
                    For Each c As sDataGridViewCellCoordinate In SortarSupprimer
                        CellSelectionRemove(c.Row, c.Column)
                    Next
                End If

                _blnSelectionChange = True
                ' With p_blnNewPosition True the anchor moves to the target, so the next range
                ' starts from there. SelectAll passes False to keep its first cell as the anchor.
                If p_blnNewPosition Then
                    With _sLastSelection
                        .Type = eDataGridViewTypeSelection.Cellule
                        .Reference.Column = p_ColumnIndex
                        .Reference.Row = p_RowIndex
                    End With
                End If
                ' f_ForceSelectionCellules runs only when adding to an existing selection,
                ' matching its call in CellSelectionAdd.
                If p_blnAjoute Then
                    f_ForceSelectionCellules()
                End If
                If blnSelectTaille Then
                    _blnSelectionEncours = False
                    OnSelectionChanged(EventArgs.Empty)
                End If
            End If
        End If
    End Sub


#End Region

#End Region

#End Region


End Class
