' Extends the grid with its own cell selection lists, copy and paste between cells, and an undo
' and redo log of cell edits. The selection helpers share the `_blnSelectionEncours` flag. The
' outermost call sets it, nested calls find it set and stay quiet, and the outermost call then
' clears it and calls `OnSelectionChanged` once. That override forwards to the base event only
' when `_blnSelectionChange` was set. `Copier` records the selected cells in `_CopieCell` against
' an origin cell. `Coller` replays them from a target cell and logs each overwritten cell in
' `_oModifications` before writing, so `Annuler` and `Refaire` can replay the group.
Imports System.Windows.Forms
Imports System.ComponentModel

Partial Public Class VSDataGridView
    Inherits DataGridView
#Region "Declaration"


#End Region

#Region "Surcharge DataGridView"

    ''' <summary>
    ''' supprimer une cellule de la selection
    ''' </summary>
    ''' <param name="p_RowIndex">indice de ligne</param>
    ''' <param name="p_ColumnIndex">indice de colonne</param>
    Public Sub CellSelectionRemove(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        ' Negative indices, or indices above the row or column count, end the call with no change.
        If p_RowIndex < 0 OrElse p_RowIndex > Me.Rows.Count OrElse p_ColumnIndex < 0 OrElse p_ColumnIndex > Columns.Count Then
            Exit Sub
        End If

        ' `li_blnSelection` records whether this call opened the selection batch. Only that call
        ' clears the flag and raises the event below, so nested helpers do not raise one event
        ' each.
        Dim li_blnSelection As Boolean
        If Not _blnSelectionEncours Then
            _blnSelectionEncours = True
            li_blnSelection = True
        End If

        Dim li_coor As New sDataGridViewCellCoordinate
        li_coor.Row = p_RowIndex
        li_coor.Column = p_ColumnIndex
        ' Coordinates are matched by value. The sorted list's key is only an insertion counter, so
        ' the key is found from the value's position before removal.
        If _ListSelectionCellules.ContainsValue(li_coor) Then
            f_SelectionCellule(p_RowIndex, p_ColumnIndex, False)
            _ListSelectionCellules.Remove(_ListSelectionCellules.Keys(_ListSelectionCellules.IndexOfValue(li_coor)))
            ' This marks a real change so `OnSelectionChanged` forwards to the base event.
            ' Removing a cell that was not listed leaves the flag as it was.
            _blnSelectionChange = True
        End If

        If li_blnSelection Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If

    End Sub


    ''' <summary>
    ''' Ajoute une cellule à la liste de selection actuelle
    ''' </summary>
    ''' <param name="p_RowIndex">indice de ligne</param>
    ''' <param name="p_ColumnIndex">indice de colonne</param>
    Private Sub AjoutSelectionCellule(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        If p_RowIndex < 0 OrElse p_RowIndex > Me.Rows.Count OrElse p_ColumnIndex < 0 OrElse p_ColumnIndex > Columns.Count Then
            Exit Sub
        End If
        Dim li_Coord As New sDataGridViewCellCoordinate
        li_Coord.Row = p_RowIndex
        li_Coord.Column = p_ColumnIndex
        Dim li_blnSelection As Boolean

        If Not _blnSelectionEncours Then
            _blnSelectionEncours = True
            li_blnSelection = True
        End If

        ' The counter advances even when the coordinate is already listed, so keys stay unique and
        ' follow insertion order. For example, adding (2,3) twice when the counter is at 5 stores
        ' it once, under key 6, and leaves the counter at 7.
        _intLastCellSelectionKey = _intLastCellSelectionKey + 1
        If Not _ListSelectionCellules.ContainsValue(li_Coord) Then
            _ListSelectionCellules.Add(_intLastCellSelectionKey, li_Coord)
        End If

        ' The grid cell is marked selected even when its coordinate was already in the list.
        f_SelectionCellule(p_RowIndex, p_ColumnIndex, True)

        If li_blnSelection Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' selectione ou déselectione uncell
    ''' </summary>
    ''' <param name="p_RowIndex">indce de ligne</param>
    ''' <param name="p_ColumnIndex">indice de colonne</param>
    ''' <param name="p_blnSelect">true si la céllule doit être selectionnée</param>
    Private Sub f_SelectionCellule(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer, ByVal p_blnSelect As Boolean)
        If p_RowIndex < 0 OrElse p_RowIndex > Me.Rows.Count OrElse p_ColumnIndex < 0 OrElse p_ColumnIndex > Columns.Count Then
            Exit Sub
        End If
        ' The cell is invalidated so it repaints with its new selection state.
        Me.InvalidateCell(p_ColumnIndex, p_RowIndex)
        Dim li_blnSelection As Boolean
        If Not _blnSelectionEncours Then
            _blnSelectionEncours = True
            li_blnSelection = True
        End If
        ' Selection is set through the row object from `f_GetLigne`, which returns Nothing for an
        ' index at or past the row count.
        Me.f_GetLigne(p_RowIndex).Cells(p_ColumnIndex).Selected = p_blnSelect

        If li_blnSelection Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If

        Exit Sub
    End Sub

    ''' <summary>
    ''' force la sélection des cellules de la liste de selection
    ''' </summary>
    Private Sub f_ForceSelectionCellules()
        Dim li_blnSelection As Boolean
        If Not _blnSelectionEncours Then
            _blnSelectionEncours = True
            li_blnSelection = True
        End If
        Dim li_coor As sDataGridViewCellCoordinate


        ' Every stored coordinate is pushed back onto the grid's cells in key order, which is
        ' insertion order. This only selects cells and never clears cells that are not in the
        ' list.
        For Each li_coor In _ListSelectionCellules.Values
            f_GetLigne(li_coor.Row).Cells(li_coor.Column).Selected = True
        Next

        If li_blnSelection Then
            _blnSelectionEncours = False
            OnSelectionChanged(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' retourne l'objet ligne à partir d'un indice de ligne
    ''' </summary>
    ''' <param name="p_intRow">indice de ligne</param>
    ''' <returns>une ligne</returns>
    Private Function f_GetLigne(ByVal p_intRow As Integer) As VSDataGridViewRow
        ' Returns Nothing for any index not below `Rows.Count`, so callers that index into the
        ' result need a valid row.
        If Rows.Count > p_intRow Then
            Return Rows(p_intRow)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' provoque l'innvalidation d'une cellule
    ''' </summary>
    ''' <param name="p_intRow">indce de ligne</param>
    ''' <param name="p_intColumn">indice de colonne</param>
    Private Sub f_InvalidateCell(ByVal p_intRow As Integer, ByVal p_intColumn As Integer)
        InvalidateCell(p_intColumn, p_intRow)
    End Sub
#End Region


    Protected Overrides Sub OnSelectionChanged(ByVal e As System.EventArgs)
        ' `_blnDisposing` blocks the event during teardown before the other flags are looked at.
        If _blnDisposing Then
            Exit Sub
        End If
        ' The base event fires only after a helper marked a real change, with no resize under way
        ' and the control not being disposed. The flag is reset before the base call, so a handler
        ' that changes the selection again needs a new change mark to raise another event.
        If _blnSelectionChange And Not _blnresize And Not (Me.Disposing Or Me.IsDisposed) Then
            _blnSelectionChange = False
            MyBase.OnSelectionChanged(e)
        End If
    End Sub

    Protected Friend Sub OnCellHeaderFormating(ByRef e As VSDataGridViewCellFormatEventArg)
        ' Sender and arguments go to handlers by reference.
        RaiseEvent CellHeaderFormating(Me, e)
    End Sub

    ''' <summary>
    ''' A pending edit is committed with `EndEdit` before any selection list is cleared.
    ''' </summary>
    Private Sub EffaceSelection(ByVal p_Type As eDataGridViewTypeSelection, Optional ByVal p_blnTout As Boolean = True)
        If Not Me.CurrentCell Is Nothing Then
            If Me.CurrentCell.IsInEditMode Then
                Me.EndEdit()
            End If
        End If
        Select Case p_Type
            ' `Tout` clears the row, column and cell lists in that order.
            Case eDataGridViewTypeSelection.Tout
                f_EffaceSelectionLignes()
                f_EffaceSelectionColonnes()
                f_EffaceSelectionCellules()
            Case eDataGridViewTypeSelection.Cellule
                f_EffaceSelectionCellules()
            Case eDataGridViewTypeSelection.Colonne
                f_EffaceSelectionColonnes()
            Case eDataGridViewTypeSelection.Ligne
                f_EffaceSelectionLignes()
        End Select
        ' The current selection type becomes `Aucun` for every kind of clear.
        _TypeSelectionCourante = eDataGridViewTypeSelection.Aucun
        ' With `p_blnTout` False the last selection record is kept. With True its type becomes
        ' `Aucun` and its reference becomes (-1,-1), which matches no cell.
        If p_blnTout Then
            _sLastSelection.Type = eDataGridViewTypeSelection.Aucun
            _sLastSelection.Reference.Column = -1
            _sLastSelection.Reference.Row = -1
        End If

    End Sub

    Private Sub InverseSelection()
        If Not Me.CurrentCell Is Nothing Then
            If Me.CurrentCell.IsInEditMode Then
                Me.EndEdit()
            End If
        End If

        ' Only row and column selections are inverted. A cell selection or no selection is left as
        ' it is, yet the current type is still reset to `Aucun` afterwards.
        Select Case _TypeSelectionCourante
            Case eDataGridViewTypeSelection.Colonne
                f_InverseSelectionColonnes()
            Case eDataGridViewTypeSelection.Ligne
                f_InverseSelectionLignes()
            Case Else
        End Select
        _TypeSelectionCourante = eDataGridViewTypeSelection.Aucun
    End Sub


    Private Sub f_InverseSelectionLignes()
        ' The starting selection is copied before the list is cleared, because the values are row
        ' indices used for the test below. For example, with rows 0 to 3 and rows 1 and 3
        ' selected, inversion leaves rows 0 and 2 selected under new keys.
        Dim li_LignesPremierState As New SortedList(Of Integer, Integer)(_ListSelectionLignes) 'on garde la selection de départ

        For Each ligneSelectionnee As Integer In _ListSelectionLignes.Values
            f_SelectionLigne(ligneSelectionnee, False)
        Next

        _ListSelectionLignes.Clear()

        For Each Ligne As VSDataGridViewRow In Me.Rows
            If Not li_LignesPremierState.ContainsValue(Ligne.Index) Then 'si la ligne n'est pas dans l'état de départ, alors on la selectionne
                AjouteSelectionLigne(Ligne.Index)
            End If
        Next

        Exit Sub
    End Sub

    Private Sub f_InverseSelectionColonnes()
        ' The same inversion as for rows, applied to column indices, with the starting set copied
        ' before the list is cleared.
        Dim li_ColonnePremierState As New SortedList(Of Integer, Integer)(_ListSelectionColonnes) 'on garde la selection de départ

        For Each ColonneNumero As Integer In _ListSelectionColonnes.Values
            f_SelectionColonne(ColonneNumero, False)
        Next

        _ListSelectionColonnes.Clear()

        For Each Colonne As VSDataGridViewColumn In Me.Columns
            If Not li_ColonnePremierState.ContainsValue(Colonne.Index) Then 'si la colonne n'était pas dans l'état de départ, alors on la selectionne
                AjouteSelectionColonne(Colonne.Index)
            End If
        Next

        Exit Sub
    End Sub


    Private Sub f_EffaceSelectionLignes()
        For Each ligneSelectionnee As Integer In _ListSelectionLignes.Values
            ' Row indices no longer below the row count are skipped, but they are still dropped
            ' from the list when it is cleared.
            If Me.Rows.Count > ligneSelectionnee Then
                f_SelectionLigne(ligneSelectionnee, False)
            End If
        Next
        _ListSelectionLignes.Clear()
    End Sub

    Private Sub f_EffaceSelectionColonnes()
        ' Column indices are passed to `f_SelectionColonne` without a bound check.
        For Each ColonneNumero As Integer In _ListSelectionColonnes.Values
            f_SelectionColonne(ColonneNumero, False)
        Next
        _ListSelectionColonnes.Clear()
    End Sub

    Private Sub f_EffaceSelectionCellules()
        For Each coor As sDataGridViewCellCoordinate In _ListSelectionCellules.Values
            ' Only the row index is bounded here. The list is emptied afterwards in every case.
            If Me.Rows.Count > coor.Row Then
                Me.Item(coor.Row)(coor.Column).Selected = False
            End If
        Next
        _ListSelectionCellules.Clear()
    End Sub

    Private Sub f_UnselectAll()
        Dim intRow As Integer
        Dim intColumn As Integer

        ' Clears `Selected` directly on every cell, without touching the selection lists or
        ' raising any event.
        For intRow = 0 To Me.RowCount - 1
            For intColumn = 0 To Columns.Count - 1
                Me(intRow)(intColumn).Selected = False
            Next
        Next
    End Sub

    Private Function f_RowIsSelected(ByVal p_intRow As Integer) As Boolean
        Dim li_blnSelectionCompleteLigne As Boolean
        li_blnSelectionCompleteLigne = False
        Dim intColumn As Integer

        ' The result depends only on the row's own `Selected` flag. It is True when that flag is
        ' set and the grid has at least one column, and False otherwise.
        For intColumn = 0 To Me.Columns.Count - 1
            If Me.Item(p_intRow).Selected = True Then
                Return True
            End If
        Next

        Return li_blnSelectionCompleteLigne
    End Function

    Private Function f_ColumnIsSelected(ByVal p_intColumn As Integer) As Boolean
        Dim li_blnSelectionCompleteColonne As Boolean
        li_blnSelectionCompleteColonne = True
        Dim intRow As Integer

        ' A column flagged as selected counts at once. Otherwise every one of its cells must be
        ' selected, and a grid with no rows yields True through the initial value.
        If Me.Columns(p_intColumn).Selected = True Then
            Return True
        End If

        For intRow = 0 To Me.Rows.Count - 1
            If Me.Item(intRow)(p_intColumn).Selected = False Then
                Return False
            End If
        Next

        Return li_blnSelectionCompleteColonne
    End Function


    Private Function f_GetHitTypeCell(ByVal p_EventArgs As DataGridViewCellMouseEventArgs) As DataGridViewHitTestType
        Dim li_hit As New DataGridViewHitTestType
        li_hit = DataGridViewHitTestType.None

        ' An index of -1 means a header. Both at -1 is the top-left corner, row -1 is a column
        ' header, column -1 is a row header, and anything else is a cell.
        If p_EventArgs.RowIndex = -1 AndAlso p_EventArgs.ColumnIndex = -1 Then
            li_hit = DataGridViewHitTestType.TopLeftHeader
        Else
            If p_EventArgs.RowIndex = -1 Then
                li_hit = DataGridViewHitTestType.ColumnHeader
            Else
                If p_EventArgs.ColumnIndex = -1 Then
                    li_hit = DataGridViewHitTestType.RowHeader
                Else
                    li_hit = DataGridViewHitTestType.Cell
                End If
            End If
        End If
        Return li_hit
    End Function

    Protected Overrides Sub OnNotifyMessage(ByVal m As System.Windows.Forms.Message)
        MyBase.OnNotifyMessage(m)
    End Sub

    ''' <summary>
    ''' evite l'appel de preprocessmessage par ligne
    ''' évite l'appel des messages windows lors d'une action par programme qui serait mise en attente dans une file virtuel
    ''' </summary>
    Public Overrides Function PreProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
        ' Returning True tells the message loop the message was already handled, so the base
        ' preprocessing is skipped while `_blnSuspendLayout` is set.
        If _blnSuspendLayout Then
            Return True
        Else
            Return MyBase.PreProcessMessage(msg)
        End If
    End Function

#Region "Tampon"
    Public Function Copier(ByRef p_CellRef As VsDataGridViewCell) As Boolean
        Dim li_Cell As VsDataGridViewCell
        ' With no reference cell the origin is derived from the selection. If no origin is found,
        ' the call returns False before the current copy is cleared.
        If p_CellRef Is Nothing Then
            li_Cell = f_Determine_Origine()
            If li_Cell Is Nothing Then Return False
        Else
            li_Cell = p_CellRef
        End If

        Me.f_Copier_Effacer()

        ' The previous copy is cleared and `AssociationCopyChanged` is raised before the selection
        ' is walked. A cell refused during the walk makes `Copier` return False.
        RaiseEvent AssociationCopyChanged(Me, EventArgs.Empty): If Not f_Copier_Parcours_Selection(li_Cell, False) Then Return False
        Return True
    End Function

    Public Function Coller(ByRef p_Cell As VsDataGridViewCell) As Boolean
        If p_Cell Is Nothing Then Return False

        Dim l_blnReturn As Boolean

        ' The flag stays set for the whole paste and is cleared only after the modification group
        ' is validated.
        _blnPasteInProgress = True
        Dim li_cellule As VsDataGridViewCell
        Dim li_intColumnIndex, li_intRowIndex As Integer
        ' This opens a new modification group. Each cell is added to it with `AddModification`
        ' just before its value changes, and `Valider` closes the group at the end.
        _oModifications.Add()
        ' A single copied value is spread over every selected cell, but only where the column is
        ' not read-only and its `ValueType` is exactly the value's runtime type. For example, an
        ' Integer value is skipped in a Decimal column.
        If _CopieCell.Count = 1 Then
            Dim value As Object = _CopieCell.Item(0).Value
            For Each li_cellule In Me.SelectedCells
                If li_cellule.OwningColumn.ReadOnly = False Then
                    If value IsNot Nothing AndAlso li_cellule.OwningColumn.ValueType Is value.GetType Then
                        _oModifications.CurrentModification.AddModification(li_cellule)
                        li_cellule.Value = value
                    End If
                End If
            Next

        Else
            ' Several copied values keep their layout: each lands at the target cell plus its
            ' recorded offsets. For example, X offset 1 and Y offset 2 from a target at row 4,
            ' column 0 write to row 6, column 1. Positions outside the grid and Nothing values are
            ' skipped.
            Dim li_CopieCell As VsDataGridViewCopyElement
            For Each li_CopieCell In _CopieCell
                If li_CopieCell.Value Is Nothing Then Continue For
                li_intRowIndex = p_Cell.RowIndex + li_CopieCell.Decalage_Reference_Y
                li_intColumnIndex = p_Cell.ColumnIndex + li_CopieCell.Decalage_Reference_X
                If li_intRowIndex >= 0 AndAlso li_intRowIndex < Rows.Count AndAlso li_intColumnIndex >= 0 AndAlso li_intColumnIndex < Columns.Count Then
                    li_cellule = Item(li_intRowIndex)(li_intColumnIndex)
                    ' An empty target is matched against the column's declared `ValueType`, while
                    ' a filled target is matched against the runtime type of its current value.
                    If li_cellule.Value Is Nothing Then
                        If Me.Columns(li_cellule.ColumnIndex).ReadOnly = False Then
                            If Me.Columns(li_cellule.ColumnIndex).ValueType Is li_CopieCell.Value.GetType Then
                                _oModifications.CurrentModification.AddModification(li_cellule)
                                li_cellule.Value = li_CopieCell.Value
                            End If
                        End If
                    Else
                        If Me.Columns(li_cellule.ColumnIndex).ReadOnly = False Then
                            If li_cellule.Value.GetType Is li_CopieCell.Value.GetType Then
                                _oModifications.CurrentModification.AddModification(li_cellule)
                                li_cellule.Value = li_CopieCell.Value
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' The group is validated and True is returned even when no cell was written.
        _oModifications.CurrentModification.Valider()
        _blnPasteInProgress = False
        Return True
    End Function

    Private Function f_Determine_Origine() As VsDataGridViewCell
        Dim Origine As VsDataGridViewCell
        Origine = Nothing

        Dim intRow As Integer
        Dim intColumn As Integer

        intRow = Integer.MaxValue
        intColumn = Integer.MaxValue

        Dim cellule As VsDataGridViewCell

        ' The row becomes the smallest selected row index seen. The column is not reset when a
        ' lower row appears, so it is the smallest visible column met so far. For example,
        ' visiting (row 2, col 5) then (row 1, col 7) gives (1, 5).
        For Each cellule In Me.SelectedCells
            If cellule.RowIndex <= intRow Then
                If cellule.Visible Then
                    If cellule.ColumnIndex < intColumn Then
                        intColumn = cellule.ColumnIndex
                    End If
                End If
                intRow = cellule.RowIndex
            End If
        Next

        ' A bound still at `Integer.MaxValue` means no selected cell, or no visible one, was
        ' found, and Nothing is returned.
        If intColumn > -1 AndAlso intRow > -1 AndAlso intColumn < Integer.MaxValue AndAlso intRow < Integer.MaxValue Then
            Origine = Item(intRow)(intColumn)
        End If

        Return Origine
    End Function

    Private Function f_Copier_Effacer() As Boolean

        ' Copy marks are removed from every recorded cell. For a column or row copy, every column
        ' or row is also unmarked and repainted before the list is emptied.
        For Each li_CopieCell As VsDataGridViewCopyElement In _CopieCell
            li_CopieCell.Cell.Copied = False
        Next

        Select Case _CopieCell.CopyType
            Case eDataGridViewTypeSelection.Colonne
                For Each column As VSDataGridViewColumn In Me.Columns
                    column.Copied = False
                    Me.InvalidateColumn(column.Index)
                Next
            Case eDataGridViewTypeSelection.Ligne
                For Each row As VSDataGridViewRow In Me.Rows
                    row.Copied = False
                    Me.InvalidateRow(row.Index)
                Next
        End Select

        _CopieCell.Clear()
    End Function

    Private Function f_Copier_Parcours_Selection(ByRef p_CellOrigine As VsDataGridViewCell, ByVal p_blnCouper As Boolean) As Boolean
        ' The copy list is emptied here as well, so any earlier copy is discarded before the new
        ' one is built.
        f_Copier_Effacer()

        _CopieCell.Point_Origine(p_CellOrigine)
        ' The copy type is the current selection type at the moment of copying.
        _CopieCell.CopyType = Me.CurrentSelectionType

        For Each celcour As VsDataGridViewCell In SelectedCells
            ' A cell the copy list refuses ends the walk with False, and cells added before it
            ' stay marked as copied.
            If Not f_Copier_Ajoute_Cellule(celcour, Me.CurrentSelectionType) Then
                Return False
            End If
            ' For row or column copies, the owning row or column is also flagged and repainted,
            ' once for each selected cell in it.
            Select Case Me.CurrentSelectionType
                Case eDataGridViewTypeSelection.Colonne
                    celcour.OwningColumn.Copied = True
                    Me.InvalidateColumn(celcour.ColumnIndex)
                Case eDataGridViewTypeSelection.Ligne
                    Me.Item(celcour.RowIndex).Copied = True
                    Me.InvalidateRow(celcour.RowIndex)
            End Select
        Next

        ' The origin cell is flagged only when the display option is on.
        If _blnDisplayCopyOrigineCell Then
            p_CellOrigine.CopyReference = True
        End If

        Return True
    End Function


    Private Function f_Copier_Ajoute_Cellule(ByRef p_CellCourante As VsDataGridViewCell, ByVal p_TypeSelection As eDataGridViewTypeSelection) As Boolean
        ' Only a cell the copy list accepted is flagged as copied and tagged with the selection
        ' type.
        If _CopieCell.Add(p_CellCourante) Then
            p_CellCourante.Copied = True
            p_CellCourante.Type_Copy = p_TypeSelection
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    Protected Friend Sub getCellFormat(ByRef p_Cell As VsDataGridViewCell, ByVal p_ColumnIndex As Integer, ByVal p_rowindex As Integer, ByVal p_Value As Object, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByRef advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByRef cellState As System.Windows.Forms.DataGridViewElementStates)
        ' No formatting event is raised while the grid is suspended. Otherwise the painting values
        ' are wrapped in a new argument object.
        If Not Suspended Then
            RaiseEvent CellFormating(Me, New VSDataGridViewCellFormatEventArg(p_Cell, p_ColumnIndex, p_rowindex, p_Value, cellStyle, advancedBorderStyle, cellState))
        End If
    End Sub

    Friend Function f_Get_RowCount() As Integer
        Dim li_strDataMember As String = ""
        Dim li_View As DataView
        Dim li_TableSource As DataTable
        Dim li_intRow As Integer = 0

        ' Counts rows in the bound data rather than in the grid: the `DataView` count, the
        ' `DataTable` row count, or the row count of the `DataSet` table named by `DataMember`.
        ' Any other source, no source or an empty `DataMember` gives 0.
        If Not DataSource Is Nothing Then
            If TypeOf DataSource Is DataView Then
                li_View = DirectCast(DataSource, DataView)
                li_intRow = li_View.Count
            ElseIf TypeOf DataSource Is DataTable Then
                li_TableSource = DirectCast(DataSource, DataTable)
                li_intRow = li_TableSource.Rows.Count
            ElseIf TypeOf DataSource Is DataSet Then
                li_strDataMember = Me.DataMember
                If li_strDataMember.Length > 0 Then
                    li_TableSource = DirectCast(DataSource, DataSet).Tables(li_strDataMember)
                    li_intRow = li_TableSource.Rows.Count
                End If
            End If
        End If
        Return li_intRow
    End Function

#Region "Undo Redo"

    Public Function Annuler() As Boolean
        ' The paste flag is held while the log is replayed, just as during `Coller`.
        _blnPasteInProgress = True
        _oModifications.Undo()
        _blnPasteInProgress = False
    End Function

    Public Function Refaire() As Boolean
        _blnPasteInProgress = True
        _oModifications.Redo()
        _blnPasteInProgress = False
    End Function

    Private Function f_Annuler() As Boolean
    End Function


    Private Function f_Refaire() As Boolean
    End Function

    Private Function f_Ajouter_Annuler() As Boolean
    End Function
#End Region

    Public Sub Modification_Cellule(ByRef p_cell As VsDataGridViewCell)
        ' Opens a new group holding one cell. The group stays open until `Valide_Modification`,
        ' which does nothing when no current group exists.
        _oModifications.Add()
        _oModifications.CurrentModification.AddModification(p_cell)
    End Sub

    Public Sub Valide_Modification()
        If Not _oModifications.CurrentModification Is Nothing Then
            _oModifications.CurrentModification.Valider()
        End If
    End Sub

    Private Sub Horizontal_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        Select Case e.Type
            ' The thumb being released, either end being reached or the scroll ending stops the
            ' scrolling state and repaints `Groupes`. Every other step marks it as scrolling.
            Case ScrollEventType.ThumbPosition, ScrollEventType.First, ScrollEventType.Last, ScrollEventType.EndScroll
                Me.Groupes.Scrolling = False
                Me.Groupes.Invalidate()
            Case Else
                Me.Groupes.Scrolling = True
        End Select
    End Sub

    ''' <summary>
    ''' Delegates that take `ByRef` sender and arguments let a handler replace the objects passed to
    ''' it.
    ''' </summary>
    Public Delegate Sub AssociationCopyChangedEventHandler(ByRef sender As Object, ByRef e As System.EventArgs)
    Public Delegate Sub AssociationSelectionChangedEventHandler(ByRef sender As Object, ByRef e As System.EventArgs)
    Public Delegate Sub BackgroundDoubleClickEventHandler()
    Public Delegate Sub CalculateEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub CellFormatingEventHandler(ByRef sender As Object, ByRef e As VSDataGridViewCellFormatEventArg)
    Public Delegate Sub CellHeaderFormatingEventHandler(ByRef sender As Object, ByRef e As VSDataGridViewCellFormatEventArg)
    Public Delegate Sub CodeChangedEventHandler(ByVal sender As Object, ByVal e As VSDatagridViewCodeChangedEventArg)
    Public Delegate Sub ContextMenuShowEventHandler(ByVal sender As Object, ByVal e As VSDataGridViewContextMenuEventArg)
    Public Delegate Sub DataModifiedEventHandler(ByRef sender As Object, ByRef e As System.EventArgs)
    Public Delegate Sub DefaultSortEventHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub GetSourceListEventHandler(ByVal sender As Object, ByVal e As VSDataGridViewListEventArg)
    Public Delegate Sub ResetedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub UserQueryCopyEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub UserQueryPasteEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub UserQueryRedoEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub UserQueryUndoEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
End Class
