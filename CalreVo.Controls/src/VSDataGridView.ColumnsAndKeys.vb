' Extends the grid with column construction, header groups, selection tracking, print and Excel
' entry points, and mouse and keyboard handling. Every AddColumn... overload funnels into one
' AddColumn. That AddColumn picks the column class and value type from the value type and input
' kind, and can attach the column to a header group registered by AddGroup. The mouse and key
' overrides commit any edit first and let the base grid move the current cell. Afterwards they
' call the selection helpers and keep _BeginSelectionIndex and _EndSelectionIndex as the anchor
' and end of Shift-click row ranges. Calculate is raised wherever a value in a SumVisible column
' may have changed, and on data source and dirty-state changes.
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Linq
Imports System.Collections.Generic
Imports System.IO.File

Partial Public Class VSDataGridView
    Inherits System.Windows.Forms.DataGridView



#Region "Private Function Selection"
    ''' <summary>
    ''' Takes the smallest column index and the smallest row index separately, so the result can
    ''' name a cell that is not itself selected. For example, cells at (row 3, col 1) and (row 1,
    ''' col 4) give (row 1, col 1). With no selected cells both fields stay Integer.MaxValue, which
    ''' callers must treat as "nothing selected".
    ''' </summary>
    Public Function getFirstCellSelected() As sDataGridViewCellCoordinate
        Dim eReturn As sDataGridViewCellCoordinate
        eReturn.Column = Integer.MaxValue
        eReturn.Row = Integer.MaxValue
        Dim oCellSelect As VsDataGridViewCell
        For Each oCellSelect In MyBase.SelectedCells
            If oCellSelect.ColumnIndex < eReturn.Column Then
                eReturn.Column = oCellSelect.ColumnIndex
            End If
            If oCellSelect.RowIndex < eReturn.Row Then
                eReturn.Row = oCellSelect.RowIndex
            End If
        Next
        Return eReturn
    End Function


#End Region
#Region "Select / Unselect / GetdisplayIndexTable"
    ''' <summary>
    ''' Selecting a single row resets the range anchor and end to that row, so a later Shift-click
    ''' extends from here. Indexes outside 0..RowCount-1 are ignored silently.
    ''' </summary>
    Public Shadows Sub [Select](ByVal p_RowIndex As Integer)
        If p_RowIndex < 0 OrElse p_RowIndex >= MyBase.RowCount Then
            Return
        End If
        MyBase.Rows(p_RowIndex).Selected = True
        _BeginSelectionIndex = p_RowIndex
        _EndSelectionIndex = p_RowIndex
        SelectionRangeChange()
    End Sub


    ''' <summary>
    ''' Clearing -1 into both indexes marks "no anchor", which the Shift branch of OnCellMouseDown
    ''' tests for.
    ''' </summary>
    Public Sub UnSelect(ByVal p_RowIndex As Integer)
        If p_RowIndex < 0 OrElse p_RowIndex >= MyBase.RowCount Then
            Return
        End If
        MyBase.Rows(p_RowIndex).Selected = False
        _BeginSelectionIndex = -1
        _EndSelectionIndex = -1
    End Sub

    ''' <summary>
    ''' Inverts the column-to-display-position mapping: slot d holds the index of the column shown
    ''' at position d. For example, columns 0,1,2 with DisplayIndex 2,0,1 give {1,2,0}. With no
    ''' columns the array is empty. The result is also cached in _DisplayIndexTable.
    ''' </summary>
    Public Function GetDisplayIndexTable() As Integer()
        Dim DisplayIndexTable(MyBase.Columns.Count - 1) As Integer

        For i As Integer = 0 To MyBase.Columns.Count - 1
            DisplayIndexTable(MyBase.Columns.Item(i).DisplayIndex) = i
        Next

        _DisplayIndexTable = DisplayIndexTable

        Return DisplayIndexTable
    End Function

    ''' <summary>
    ''' Counts row-header columns flagged ExportVisible plus grid columns whose Visible is True.
    ''' Columns built by AddHeaderColumn are hidden in the grid, so they are counted only through
    ''' the header list.
    ''' </summary>
    Public Function GetVisibleColumnsCount() As Integer
        Dim i As Integer = 0
        For Each c As VSDataGridViewColumn In Me.RowTemplate.HeaderCell.Columns.Values
            If c.ExportVisible Then
                i += 1
            End If
        Next
        For j As Integer = 0 To Me.Columns.Count - 1
            If Me.Columns(j).Visible Then
                i += 1
            End If
        Next
        Return i
    End Function
#End Region
#Region "Print"
    ''' <summary>
    ''' Full-page print starts at the top-left corner of the page margins at scale 1.0, passing 0
    ''' for the line limit and True. PrintFrame instead passes the caller's location and line limit
    ''' with False.
    ''' </summary>
    Public Sub PrintPage(ByVal e As Printing.PrintPageEventArgs)
        f_PrintGrid(e, New Point(e.MarginBounds.X, e.MarginBounds.Y), 0, True, 1.0F)
    End Sub


    Public Sub PrintFrame(ByVal e As Printing.PrintPageEventArgs, ByVal p_Location As Point, ByVal p_MaxLines As Integer)
        f_PrintGrid(e, p_Location, p_MaxLines, False, 1.0F)
    End Sub

#End Region
#Region "Print with zoom"
    ''' <summary>
    ''' Same as the unzoomed overloads, but the caller's scale factor is handed to f_PrintGrid in
    ''' place of 1.0.
    ''' </summary>
    Public Sub PrintPage(ByVal e As Printing.PrintPageEventArgs, ByVal p_Echelle As Single)
        f_PrintGrid(e, New Point(e.MarginBounds.X, e.MarginBounds.Y), 0, True, p_Echelle)
    End Sub

    Public Sub PrintFrame(ByVal e As Printing.PrintPageEventArgs, ByVal p_Location As Point, ByVal p_MaxLines As Integer, ByVal p_Echelle As Single)
        f_PrintGrid(e, p_Location, p_MaxLines, False, p_Echelle)
    End Sub

#End Region
#Region "Export Excel"
    ''' <summary>
    ''' Mode 0 is used with an empty file name. ExportExcelData uses mode 1 with a target file and
    ''' returns the helper's Boolean result.
    ''' </summary>
    Public Sub ExportExcel()
        f_Excel_Export(0, "")
    End Sub

    Public Function ExportExcelData(ByVal p_Fichier As String) As Boolean
        Return f_Excel_Export(1, p_Fichier)
    End Function

#End Region
#Region "Groupes"
    'Gestion des groupes
    Public Function AddGroup(ByVal p_strNom As String, ByVal p_strLibelle As String) As Integer
        ' The key, NumGroup and returned value are all Count + 1 before insertion. With two groups
        ' already present, the new group gets key 3 and 3 is returned. That number is what
        ' AddColumn's group argument expects. Names are not checked for duplicates.
        Dim NewGroupe As New VSDatagridViewHeaderGroup(p_strNom, p_strLibelle)
        NewGroupe.NumGroup = CShort(_colGroupes.Count + 1)
        _colGroupes.Add(_colGroupes.Count + 1, NewGroupe)
        Return _colGroupes.Count
    End Function

    ''' <summary>
    ''' The wrappers below differ only in the input kind they pass (Bascule, TreeView, Liste,
    ''' ComboBox). The variants without a group number pass 0, meaning no group.
    ''' </summary>
    Public Function AddColumnBascule(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.Bascule, p_intLargeur, p_blnReadOnly, p_List, 0)
    End Function

    Public Function AddColumnBascule(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing, Optional ByVal p_numGroup As Integer = 0) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.Bascule, p_intLargeur, p_blnReadOnly, p_List, p_numGroup)
    End Function

    Public Function AddColumnTreeView(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.TreeView, p_intLargeur, p_blnReadOnly, p_List, 0)
    End Function

    Public Function AddColumnTreeView(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing, Optional ByVal p_numGroup As Integer = 0) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.TreeView, p_intLargeur, p_blnReadOnly, p_List, p_numGroup)
    End Function

    Public Function AddColumnList(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.Liste, p_intLargeur, p_blnReadOnly, p_List, 0)
    End Function

    Public Function AddColumnList(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing, Optional ByVal p_numGroup As Integer = 0) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.Liste, p_intLargeur, p_blnReadOnly, p_List, p_numGroup)
    End Function

    Public Function AddColumnComboBox(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.ComboBox, p_intLargeur, p_blnReadOnly, p_List, 0)
    End Function

    Public Function AddColumnComboBox(ByVal p_strNom As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing, Optional ByVal p_numGroup As Integer = 0) As VSDataGridViewColumn
        Return AddColumn(p_strNom, p_strChamp, p_eType, eDataGridViewTypeSaisie.ComboBox, p_intLargeur, p_blnReadOnly, p_List, p_numGroup)
    End Function

    ''' <summary>
    ''' Builds the column as a plain read-only one and hides it from the grid. It is then registered
    ''' on the row template's header cell at the next list position, so its content appears in the
    ''' row header instead.
    ''' </summary>
    Public Function AddHeaderColumn(ByVal p_strLibelle As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, ByVal p_intLargeur As Integer) As VSDataGridViewColumn
        Dim NewColumn As VSDataGridViewColumn
        NewColumn = AddColumn(p_strLibelle, p_strChamp, p_eType, eDataGridViewTypeSaisie.Standard, p_intLargeur, True, Nothing, 0)
        NewColumn.Visible = False
        NewColumn.Selectable = False
        NewColumn.ReadOnly = True
        NewColumn.Resizable = DataGridViewTriState.NotSet
        ' The position used is the list size before adding, so the first header column gets
        ' position 0.
        Me.RowTemplate.HeaderCell.AddColumn(NewColumn, CShort(Me.RowTemplate.HeaderCell.List.Count))
        ' The row header width is reset to the first header column's width and then grows by each
        ' later one. Widths 80 then 50 give 80, then 130.
        If Me.RowTemplate.HeaderCell.List.Count = 1 Then
            Me.RowHeadersWidth = NewColumn.Width
        Else
            Me.RowHeadersWidth = Me.RowHeadersWidth + NewColumn.Width
        End If
        Return NewColumn
    End Function

    ''' <summary>
    ''' The Short group number is widened to Integer and the input kind defaults to Standard.
    ''' </summary>
    Public Function AddColumn(ByVal p_strLibelle As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, ByVal p_intLargeur As Integer, ByVal p_blnReadOnly As Boolean, ByVal p_NumGroup As Short, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing) As VSDataGridViewColumn
        Return AddColumn(p_strLibelle, p_strChamp, p_eType, eDataGridViewTypeSaisie.Standard, p_intLargeur, p_blnReadOnly, p_List, CInt(p_NumGroup))
    End Function

    Public Function AddColumn(ByVal p_strLibelle As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, ByVal p_intLargeur As Integer, ByVal p_blnReadOnly As Boolean, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing) As VSDataGridViewColumn
        Return AddColumn(p_strLibelle, p_strChamp, p_eType, eDataGridViewTypeSaisie.Standard, p_intLargeur, p_blnReadOnly, p_List, 0)
    End Function


    ''' <summary>
    ''' Central column factory. The value type decides the column class and ValueType, and the input
    ''' kind further chooses the editor for text and integer columns. A positive group number found
    ''' in _colGroupes links the header cell to that group. If Me.Columns is Nothing, Nothing is
    ''' returned.
    ''' </summary>
    Public Function AddColumn(ByVal p_strLibelle As String, ByVal p_strChamp As String, ByVal p_eType As eTextBoxColumnType, Optional ByVal p_TypeSaisie As eDataGridViewTypeSaisie = eDataGridViewTypeSaisie.Standard, Optional ByVal p_intLargeur As Integer = 100, Optional ByVal p_blnReadOnly As Boolean = True, Optional ByVal p_List As List(Of VSDataGridViewItemDataSource) = Nothing, Optional ByVal p_NumGroup As Integer = 0) As VSDataGridViewColumn
        Dim NewColumn As VSDataGridViewColumn = Nothing
        Dim curGroup As VSDatagridViewHeaderGroup = Nothing

        'Empeche les events sur les highlightCell
        _blnSelectionEncours = True

        If Me.Columns IsNot Nothing Then

            Select Case p_eType
                Case eTextBoxColumnType.String, eTextBoxColumnType.Text
                    ' Only String and Text columns honour the Standard, ComboBox, Liste and
                    ' TreeView kinds.
                    Select Case p_TypeSaisie
                        Case eDataGridViewTypeSaisie.Standard
                            NewColumn = New VsDataGridViewTextBoxColumn()
                        Case eDataGridViewTypeSaisie.ComboBox
                            NewColumn = New VsDataGridViewComboBoxColumn()
                        Case eDataGridViewTypeSaisie.Liste
                            NewColumn = New VsDataGridViewListeColumn
                        Case eDataGridViewTypeSaisie.TreeView
                            NewColumn = New VsDataGridViewTreeViewColumn
                    End Select
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.String")
                Case eTextBoxColumnType.Boolean
                    NewColumn = New VsDataGridViewCheckBoxColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.Boolean")
                ' Date, DateTime and the time-span types all share the date-time column class and
                ' differ only in ValueType. IntTimeSpan stores its value as Int32.
                Case eTextBoxColumnType.Date
                    NewColumn = New VsDataGridViewDateTimeColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.DateTime")
                Case eTextBoxColumnType.DateTime
                    NewColumn = New VsDataGridViewDateTimeColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.DateTime")
                Case eTextBoxColumnType.MinTimeSpan
                    NewColumn = New VsDataGridViewDateTimeColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.TimeSpan")
                Case eTextBoxColumnType.TimeSpan
                    NewColumn = New VsDataGridViewDateTimeColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.TimeSpan")
                Case eTextBoxColumnType.IntTimeSpan
                    NewColumn = New VsDataGridViewDateTimeColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.Int32")
                Case eTextBoxColumnType.Decimal
                    NewColumn = New VsDataGridViewTextBoxColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.Decimal")
                    ' Decimal columns default to two decimal digits.
                    NewColumn.DecimalDigits = 2
                Case eTextBoxColumnType.Integer
                    ' ImageComboBox is honoured only for Integer columns. Any other kind falls
                    ' back to a plain text box.
                    Select Case p_TypeSaisie
                        Case eDataGridViewTypeSaisie.ImageComboBox
                            NewColumn = New VsDataGridViewTextImageColumn()
                        Case Else
                            NewColumn = New VsDataGridViewTextBoxColumn()
                    End Select
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.Int32")
                Case Else
                    NewColumn = New VsDataGridViewTextBoxColumn()
                    NewColumn.ColumnType = p_eType
                    NewColumn.ValueType = System.Type.GetType("System.String")
            End Select


            ' Group numbers of 0 or below, or numbers never returned by AddGroup, leave curGroup
            ' as Nothing. The header cell's Groupe is then cleared.
            If p_NumGroup > 0 AndAlso _colGroupes.ContainsKey(p_NumGroup) Then
                curGroup = _colGroupes.Item(p_NumGroup)
            End If

            NewColumn.Name = p_strLibelle

            NewColumn.DataPropertyName = p_strChamp

            If p_eType = eTextBoxColumnType.Integer Then
                ' This extra step is applied only to Integer columns, after DataPropertyName is
                ' known.
                f_AppliqueDataColumType(NewColumn)
            End If

            NewColumn.HeaderText = p_strLibelle

            NewColumn.ReadOnly = p_blnReadOnly

            ' A width below MinimumWidth is raised to it, as .NET does; Mono's setter would throw.
            NewColumn.Width = Math.Max(p_intLargeur, NewColumn.MinimumWidth)

            NewColumn.ColumnType = p_eType


            NewColumn.SortMode = DataGridViewColumnSortMode.Automatic

            NewColumn.GetHeaderCell.DrawTextVertical = False

            NewColumn.GetHeaderCell.AddButtonVisible = False
            ' The header cell is registered with its group before the column enters the grid, so
            ' header height and painting already see the group when Columns.Add fires.
            If curGroup IsNot Nothing Then 'Affectation le nouvelle column entite a son group
                curGroup.AddColumn(NewColumn.GetHeaderCell)
            End If
            NewColumn.GetHeaderCell.Groupe = curGroup

            'Add the columns to the datagridview.
            Me.Columns.Add(NewColumn)
            NewColumn.ToolTipText = String.Empty
            ' ToolTipText and List are set only after Columns.Add. The item list passed by the
            ' caller, possibly Nothing, is attached to the column as given.
            NewColumn.List = p_List

            ' Cell tooltips are switched off grid-wide each time a column is added.
            Me.ShowCellToolTips = False

            NewColumn.Resizable = DataGridViewTriState.True

        End If

        _blnSelectionEncours = False

        Return NewColumn
    End Function
#End Region
#Region "Reset"
    ''' <summary>
    ''' Order matters: the data source is released before Rows.Clear, because the base grid refuses
    ''' to clear rows of a bound grid. Groups go before columns so no header cell keeps pointing
    ''' into a removed group. Invalidate(True) repaints child controls too, and Reseted is raised
    ''' last, once the grid is empty.
    ''' </summary>
    Public Shadows Function Reset() As Boolean
        MyBase.ClearSelection()
        Me.Datasource = Nothing
        Me.Rows.Clear()
        Me.Groupes.Clear()
        Me.Columns.Clear()

        MyBase.Invalidate(True)
        RaiseEvent Reseted(Me, EventArgs.Empty)
    End Function
#End Region
#Region "Fonctions privés"
    ''' <summary>
    ''' The header height is the tallest preferred header-cell height, plus a fixed 30 px band when
    ''' groups exist. For example, headers of 22 and 40 px give 40, or 70 with groups.
    ''' </summary>
    Private Function f_Calcul_Header_Height() As Integer
        Dim lng_Row_Header_Height As Integer
        Dim colHeaderSize As System.Drawing.Size

        'Gestion de la hauteur des colonnes avec colonne
        'hauteur column header = max des hauteurs
        For Each cCol As VSDataGridViewColumn In Me.Columns
            colHeaderSize = cCol.HeaderCell.PreferredSize
            lng_Row_Header_Height = Math.Max(colHeaderSize.Height, lng_Row_Header_Height)
        Next


        'Ajoute  une ligne pour les entetes multiColonnes
        If GroupExiste() Then
            lng_Row_Header_Height = lng_Row_Header_Height + 30
        End If

        Return lng_Row_Header_Height
    End Function

    ''' <summary>
    ''' Only AutoSizeWidth columns are resized. The preferred width gets 10 px of padding except in
    ''' Fill mode, and is applied only when it exceeds MinimumWidth. A preferred width of 60 with a
    ''' minimum of 40 yields 70.
    ''' </summary>
    Private Sub f_Calcul_Largeur_Colonne()
        Dim lng_width As Integer
        For Each cCol As VSDataGridViewColumn In Me.Columns
            If cCol.AutoSizeWidth Then
                lng_width = cCol.GetPreferredWidth(cCol.AutoSizeMode, True)
                If cCol.AutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill Then lng_width += 10
                If cCol.MinimumWidth < lng_width Then cCol.Width = lng_width
            End If
        Next

    End Sub

#End Region
#Region "Fonctions Publics"
    ''' <summary>
    ''' Returns True only when the group collection exists and holds at least one group; otherwise
    ''' it falls through to the default False.
    ''' </summary>
    Public Function GroupExiste() As Boolean
        If Me._colGroupes IsNot Nothing AndAlso Me._colGroupes.Count > 0 Then Return True
    End Function
#End Region

    ''' <summary>
    ''' Returns the base column cast to VSDataGridViewColumn, so every column in the grid is
    ''' expected to derive from it.
    ''' </summary>
    Public Shadows ReadOnly Property Columns(ByVal p_Index As Integer) As VSDataGridViewColumn
        Get
            Return CType(MyBase.Columns(p_Index), VSDataGridViewColumn)
        End Get
    End Property

    Public Shadows ReadOnly Property Columns(ByVal p_Name As String) As VSDataGridViewColumn
        Get
            Return CType(MyBase.Columns(p_Name), VSDataGridViewColumn)
        End Get
    End Property


#Region "KEY EVENT"


    ''' <summary>
    ''' While _blnSuspendLayout is set, clicks are dropped entirely and the base handler does not
    ''' run. The multi-select flag raised here is cleared again in OnCellMouseUp.
    ''' </summary>
    Protected Overrides Sub OnCellMouseDown(ByVal p_EventArgs As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        If _blnSuspendLayout Then
            Exit Sub
        End If

        If MyBase.MultiSelect Then
            _blnStartMultiSelect = True
        End If

        If MyBase.IsCurrentCellInEditMode Then
            ' While editing, a click on a data row commits the edit only if it targets another
            ' cell, then lets the base grid move the current cell.
            If p_EventArgs.RowIndex >= 0 AndAlso p_EventArgs.RowIndex < MyBase.Rows.Count Then
                If Me.CurrentCell.RowIndex <> p_EventArgs.RowIndex OrElse Me.CurrentCell.ColumnIndex <> p_EventArgs.ColumnIndex Then
                    MyBase.EndEdit()
                End If

                MyBase.OnCellMouseDown(p_EventArgs)

                ' If the current cell still differs from the clicked cell after base handling, the
                ' custom selection is synced by mode and hit type. _blnSelectionEncours is cleared
                ' first so those helpers are not blocked.
                If Me.CurrentCell.RowIndex <> p_EventArgs.RowIndex OrElse Me.CurrentCell.ColumnIndex <> p_EventArgs.ColumnIndex Then
                    _blnSelectionEncours = False 'Pour ne pas bloquer les evennemnts de selection
                    Select Case Me.SelectionMode
                        Case DataGridViewSelectionMode.FullColumnSelect
                            _blnSelectionEncours = False
                            ColumnSelectionChange(p_EventArgs.ColumnIndex)
                        Case DataGridViewSelectionMode.FullRowSelect
                            RowSelectionChange(p_EventArgs.RowIndex)
                        Case Else
                            Select Case f_GetHitTypeCell(p_EventArgs)
                                Case DataGridViewHitTestType.Cell
                                    CellSelectionChange(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex)
                                Case DataGridViewHitTestType.ColumnHeader
                                    ColumnSelectionChange(p_EventArgs.ColumnIndex)
                                Case DataGridViewHitTestType.RowHeader
                                    RowSelectionChange(p_EventArgs.RowIndex)
                            End Select
                    End Select
                End If
                Exit Sub
            Else
                ' A click on a header or outside the rows just commits the edit and carries on
                ' with the normal handling below.
                MyBase.EndEdit()
            End If
        End If
        If MyBase.MultiSelect = False OrElse MyBase.SelectionMode <> DataGridViewSelectionMode.FullRowSelect Then
            If Not (p_EventArgs.Button And MouseButtons.Right) Then
                ' Outside multi-row mode, a click while the current cell is unselected is handled
                ' here: Ctrl adds the cell, Shift extends a range, and otherwise the selection is
                ' replaced. Header hits do nothing, and the base handler runs only for other hit
                ' types.
                If Me.CurrentCell.Selected = False Then
                    Select Case f_GetHitTypeCell(p_EventArgs)
                        Case DataGridViewHitTestType.Cell
                            If My.Computer.Keyboard.CtrlKeyDown Then
                                CellSelectionAdd(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex)
                            ElseIf My.Computer.Keyboard.ShiftKeyDown Then
                                CellSelectionRange(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, False, True, False)
                            Else
                                CellSelectionChange(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex)
                            End If
                        Case DataGridViewHitTestType.ColumnHeader
                        Case DataGridViewHitTestType.RowHeader
                        Case DataGridViewHitTestType.TopLeftHeader
                        Case Else
                            MyBase.OnCellMouseDown(p_EventArgs)
                    End Select
                    Exit Sub
                End If
            End If
        End If
        If Not (p_EventArgs.Button And MouseButtons.Right) Then
            If Not (p_EventArgs.Button And MouseButtons.Left) Then
                MyBase.OnCellMouseDown(p_EventArgs)
                Exit Sub
            End If
        End If
        'Affectation si ligne existe
        If p_EventArgs.RowIndex < 0 OrElse p_EventArgs.RowIndex >= MyBase.Rows.Count Then
            MyBase.OnCellMouseDown(p_EventArgs)
            Exit Sub
        End If
        f_KeySearch_Init(p_EventArgs.ColumnIndex)
        ' ModifierKeys is compared for equality, so Shift or Ctrl combined with another modifier
        ' does not match either branch.
        If Control.ModifierKeys = Keys.Shift Then
            ' With no anchor, Shift-click starts a new range at this row. Otherwise f_SelectRange
            ' extends from the stored anchor and end.
            If _BeginSelectionIndex = -1 Then
                MyBase.Rows(p_EventArgs.RowIndex).Selected = True
                _BeginSelectionIndex = p_EventArgs.RowIndex
                _EndSelectionIndex = p_EventArgs.RowIndex
            Else
                f_SelectRange(p_EventArgs.RowIndex, _BeginSelectionIndex, _EndSelectionIndex)
            End If
            MyBase.OnCellMouseDown(p_EventArgs)

        ElseIf Control.ModifierKeys = Keys.Control Then
            ' Ctrl-click toggles the row. Deselecting clears the anchor, while selecting makes
            ' this row the new anchor.
            If MyBase.Rows(p_EventArgs.RowIndex).Selected Then
                MyBase.OnCellMouseDown(p_EventArgs)
                MyBase.Rows(p_EventArgs.RowIndex).Selected = False
                _BeginSelectionIndex = -1
                _EndSelectionIndex = -1
            Else
                _BeginSelectionIndex = p_EventArgs.RowIndex
                _EndSelectionIndex = p_EventArgs.RowIndex
                MyBase.OnCellMouseDown(p_EventArgs)
            End If

        ElseIf p_EventArgs.Button And MouseButtons.Left Then
            MyBase.ClearSelection()
            MyBase.Rows(p_EventArgs.RowIndex).Selected = True
            _BeginSelectionIndex = p_EventArgs.RowIndex
            _EndSelectionIndex = p_EventArgs.RowIndex
            MyBase.OnCellMouseDown(p_EventArgs)
        End If

        ' Only single clicks raise an event. Any button without the Left bit, such as the middle
        ' button, is reported as RightClick.
        If p_EventArgs.Clicks = 1 Then
            If p_EventArgs.Button And Windows.Forms.MouseButtons.Left Then
                RaiseEvent LeftClick(Me, New VSCellPositionEventArgs(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, p_EventArgs.X, p_EventArgs.Y))
            Else
                RaiseEvent RightClick(Me, New VSCellPositionEventArgs(p_EventArgs.RowIndex, p_EventArgs.ColumnIndex, p_EventArgs.X, p_EventArgs.Y))
            End If
        End If
    End Sub

    Protected Overrides Sub OnCellMouseUp(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        ' The base handler runs before the multi-select flag is cleared, so it still sees the flag
        ' as set.
        MyBase.OnCellMouseUp(e)
        If MyBase.MultiSelect Then _blnStartMultiSelect = False
    End Sub
#End Region


    Private Sub VSDataGridView_ColumnRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles Me.ColumnRemoved

    End Sub

    Private Sub VSDataGridView_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataSourceChanged
        ' The original sender is forwarded, so handlers receive the grid that changed its source.
        RaiseEvent Calculate(sender, e)
    End Sub

    ''' <summary>
    ''' After arrow-key navigation has moved the current cell, the custom selection is synced to it.
    ''' Row mode wins when the grid or CurrentSelectionType is row-based, then column mode, then
    ''' cell mode. Shift extends instead of replacing.
    ''' </summary>
    Private Sub VSDataGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right Then
            If Me.SelectionMode = DataGridViewSelectionMode.FullRowSelect OrElse CurrentSelectionType = eDataGridViewTypeSelection.Ligne Then
                If e.Shift Then
                    RowSelectionAdd(CurrentCell.RowIndex)
                Else
                    RowSelectionChange(CurrentCell.RowIndex)
                End If
            ElseIf Me.SelectionMode = DataGridViewSelectionMode.FullColumnSelect OrElse CurrentSelectionType = eDataGridViewTypeSelection.Colonne Then
                If e.Shift Then
                    ColumnSelectionAdd(CurrentCell.ColumnIndex)
                Else
                    ColumnSelectionChange(CurrentCell.ColumnIndex)
                End If
            ElseIf Me.SelectionMode = DataGridViewSelectionMode.CellSelect Then
                If e.Shift Then
                    CellSelectionRange(CurrentCell.RowIndex, CurrentCell.ColumnIndex, False, True, False)
                Else
                    CellSelectionChange(CurrentCell.RowIndex, CurrentCell.ColumnIndex)
                End If
            End If


        End If
    End Sub

    Protected Overrides Function ProcessKeyPreview(ByRef m As System.Windows.Forms.Message) As Boolean

        ' Only the low 16 bits of WParam are kept as the key code.
        Dim keyCode As Keys = CType(CInt(m.WParam) And &HFFFF, Keys)
        ' Up or Down while a text or date editor is open is handled by hand. The editor value is
        ' read first, the edit is committed, and the base grid moves the current cell. The value
        ' is then written back into the cell it came from, and True marks the key as handled.
        If keyCode = Keys.Up OrElse keyCode = Keys.Down Then
            Dim CurrentCellColumnIndex As Integer = -1
            Dim CurrentCellRowIndex As Integer = -1

            Dim CurentCellValue As Object = Nothing

            If CType(Me.EditingControl, Object).GetType() Is GetType(VsDataGridViewTextBoxEditingControl) Then
                CurentCellValue = DirectCast(Me.EditingControl, VsDataGridViewTextBoxEditingControl).Value
            ElseIf CType(Me.EditingControl, Object).GetType() Is GetType(VsDataGridViewDateTimeEditingControl) Then
                ' The date editor is validated before BoxDate is read, so the value captured is
                ' the one the control accepts.
                DirectCast(Me.EditingControl, VsDataGridViewDateTimeEditingControl).Validate()
                CurentCellValue = DirectCast(Me.EditingControl, VsDataGridViewDateTimeEditingControl).BoxDate
            End If

            If CurentCellValue IsNot Nothing Then
                CurrentCellColumnIndex = CurrentCell.ColumnIndex
                CurrentCellRowIndex = CurrentCell.RowIndex
                EndEdit()
                MyBase.ProcessKeyPreview(m)
                ' The write-back happens only while the original row still exists. Row 4 in a
                ' 5-row grid is written back; otherwise the edit is cancelled and SelectNextCell
                ' moves the selection on.
                If Rows.Count > CurrentCellRowIndex Then
                    Me(CurrentCellRowIndex)(CurrentCellColumnIndex).Value = CurentCellValue
                Else
                    CancelEdit()
                    SelectNextCell(CurrentCellRowIndex, CurrentCellColumnIndex)
                End If
                If Me.Columns(CurrentCellColumnIndex).SumVisible Then
                    RaiseEvent Calculate(Me, EventArgs.Empty)
                End If
                Return True


            End If
        End If

        ' Other keys, and editors other than the two handled types, go straight to the base grid.
        Return MyBase.ProcessKeyPreview(m)

    End Function

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Same commit-move-restore sequence as ProcessKeyPreview, for Return and Tab. Keys are
        ' compared exactly, so Shift+Tab is left to the base grid. Unlike ProcessKeyPreview, this
        ' path checks for a missing editor.
        If keyData = Keys.Return OrElse keyData = Keys.Tab Then
            Dim CurrentCellColumnIndex As Integer = -1
            Dim CurrentCellRowIndex As Integer = -1

            Dim CurentCellValue As Object = Nothing
            If EditingControl IsNot Nothing Then
                If CType(Me.EditingControl, Object).GetType() Is GetType(VsDataGridViewTextBoxEditingControl) Then
                    CurentCellValue = DirectCast(Me.EditingControl, VsDataGridViewTextBoxEditingControl).Value
                ElseIf CType(Me.EditingControl, Object).GetType() Is GetType(VsDataGridViewDateTimeEditingControl) Then
                    DirectCast(Me.EditingControl, VsDataGridViewDateTimeEditingControl).Validate()
                    CurentCellValue = DirectCast(Me.EditingControl, VsDataGridViewDateTimeEditingControl).BoxDate
                End If

                If CurentCellValue IsNot Nothing Then
                    CurrentCellColumnIndex = CurrentCell.ColumnIndex
                    CurrentCellRowIndex = CurrentCell.RowIndex
                    EndEdit()
                    MyBase.ProcessDialogKey(keyData)
                    If Rows.Count > CurrentCellRowIndex Then
                        Me(CurrentCellRowIndex)(CurrentCellColumnIndex).Value = CurentCellValue
                    Else
                        CancelEdit()
                        SelectNextCell(CurrentCellRowIndex, CurrentCellColumnIndex)
                    End If

                    If Me.Columns(CurrentCellColumnIndex).SumVisible Then
                        RaiseEvent Calculate(Me, EventArgs.Empty)
                    End If

                    ' After the move, the new current cell is put back into edit mode when its
                    ' column asks for editing on selection.
                    If Me.Columns(CurrentCell.ColumnIndex).EditOnSelect Then
                        Me.BeginEdit(True)
                    End If
                    Return True
                End If

            End If

        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' In cell mode, a row index equal to Rows.Count wraps to row 0 of the next column to the
    ''' right, skipping hidden columns. For example, with 5 columns and p_Column = 4 it goes to
    ''' column 0, or to column 1 if column 0 is hidden. Any other row steps down one row in the same
    ''' column. The whole-row and whole-column modes just reselect the given row or column.
    ''' </summary>
    Public Sub SelectNextCell(ByVal p_row As Integer, ByVal p_Column As Integer)
        Select Case Me.SelectionMode
            Case DataGridViewSelectionMode.CellSelect
                Dim NextCellColIndex As Integer
                Dim NextCellRowIndex As Integer
                If p_row = Me.Rows.Count Then
                    NextCellRowIndex = 0
                    If p_Column = Me.Columns.Count - 1 Then
                        NextCellColIndex = 0
                    Else
                        NextCellColIndex = p_Column + 1
                    End If
                    While Me.Columns(NextCellColIndex).Visible = False
                        NextCellColIndex = NextCellColIndex + 1
                        If NextCellColIndex = Me.Columns.Count Then
                            NextCellColIndex = 0
                        End If
                    End While
                Else
                    NextCellRowIndex = p_row + 1
                    NextCellColIndex = p_Column
                End If
                CellSelectionChange(NextCellRowIndex, NextCellColIndex)
            Case DataGridViewSelectionMode.ColumnHeaderSelect
                ColumnSelectionChange(p_Column)
            Case DataGridViewSelectionMode.FullColumnSelect
                ColumnSelectionChange(p_Column)
            Case DataGridViewSelectionMode.FullRowSelect
                RowSelectionChange(p_row)
            Case DataGridViewSelectionMode.RowHeaderSelect
                RowSelectionChange(p_row)
        End Select
        Exit Sub
    End Sub

    Private Sub VSDataGridView_RowHeightInfoNeeded(sender As Object, e As DataGridViewRowHeightInfoNeededEventArgs) Handles Me.RowHeightInfoNeeded
        ' The column header height is recomputed each time the grid asks for row height
        ' information, so header and group changes show up without an explicit call.
        MyBase.ColumnHeadersHeight = f_Calcul_Header_Height()
    End Sub


    ''' <summary>
    ''' Copies the edited cell value into the bound DataRowView or DataRow field named by the
    ''' column's DataPropertyName. The type is matched exactly, so other bound item types are left
    ''' untouched. Header-row events (index -1) are ignored.
    ''' </summary>
    Private Sub _DataGridView_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        Dim m_type As Type = Me.Rows(e.RowIndex).DataBoundItem.GetType
        If m_type Is GetType(DataRowView) Then
            DirectCast(Me.Rows(e.RowIndex).DataBoundItem, DataRowView)(Me.Columns(e.ColumnIndex).DataPropertyName) = Me(e.RowIndex)(e.ColumnIndex).Value
        ElseIf m_type Is GetType(DataRow) Then
            DirectCast(Me.Rows(e.RowIndex).DataBoundItem, DataRow)(Me.Columns(e.ColumnIndex).DataPropertyName) = Me(e.RowIndex)(e.ColumnIndex).Value
        End If
        ' Calculate is raised only for columns that show a sum.
        If Me.Columns(e.ColumnIndex).SumVisible Then
            RaiseEvent Calculate(sender, EventArgs.Empty)
        End If
    End Sub

    Private Sub dataGridView1_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
    End Sub
    ''' <summary>
    ''' Calculate is raised on every dirty-state change, both when a cell becomes dirty and when it
    ''' is cleared, after the base grid has been notified.
    ''' </summary>
    Public Overrides Sub NotifyCurrentCellDirty(ByVal dirty As Boolean)
        MyBase.NotifyCurrentCellDirty(dirty)
        RaiseEvent Calculate(Me, EventArgs.Empty)
    End Sub
End Class
