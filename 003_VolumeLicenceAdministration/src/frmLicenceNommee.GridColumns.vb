Imports CalreVo.Controls
Imports CalreVo.Kernel
Imports CalreVo.Kernel.SqlTools

Partial Public Class frmLicenceNommee
    Inherits Form

#Region "Initialisation des variables pour l'affichage des colonnes"
#End Region

    ''' <summary>
    ''' Adds every grid column in a fixed order and stores the indexes of the hidden and special
    ''' columns in form fields that ConfigureRow and the other row methods use to read cells by
    ''' position. The option toggle columns are added last, after the column whose index becomes
    ''' _firstEditableColumn, so ConfigureRow's loop from that index to the last column covers them
    ''' all.
    ''' </summary>
    Private Sub BuildGridColumns()
        ' The grid is not read-only, but with EditProgrammatically cells change only through code,
        ' never by the user typing into them.
        ResultsGrid.ReadOnly = False
        ResultsGrid.EditMode = DataGridViewEditMode.EditProgrammatically

        ' Three groups are added in order; the columns added later pass 1, 2 or 3 as their last
        ' argument, with permanent options using 2 and temporary options 3.
        ResultsGrid.AddGroup("", "")
        ResultsGrid.AddGroup("", _licenceBag.Local.GetText(ResourceIds.IdRes, "", ""))
        ResultsGrid.AddGroup("TEXT164", _licenceBag.Local.GetText(ResourceIds.IdRes, "", "TEXT164"))

        Dim vcHeader As VSDataGridViewColumn
        ' The narrow header column is frozen so it stays visible during horizontal scrolling; its
        ' index is kept in _colorColumn.
        vcHeader = ResultsGrid.AddHeaderColumn(_licenceBag.Local.GetText(ResourceIds.IdRes, "", ""), "", eTextBoxColumnType.VSTypeString, 50)
        vcHeader.Frozen = True
        vcHeader.TextAlignment = StringAlignment.Center
        vcHeader.MinimumWidth = 50
        vcHeader.ReadOnly = True
        _colorColumn = vcHeader.Index

        Dim vcCOPY As VSDataGridViewColumn
        ' Hidden order-number column, left out of exports and never sortable; its index is kept in
        ' _idColumn for later cell lookups.
        vcCOPY = ResultsGrid.AddColumn("TEXT28659", LicenceData.Liste_Affichage.Num_OrdreColumn.ColumnName, eTextBoxColumnType.VSTypeNumber, 0, True, 1S, Nothing)
        vcCOPY.Visible = False
        vcCOPY.ReadOnly = True
        vcCOPY.SortMode = DataGridViewColumnSortMode.NotSortable
        vcCOPY.ExportVisible = False
        _idColumn = vcCOPY.Index

        Dim vcId_User As VSDataGridViewColumn
        vcId_User = ResultsGrid.AddColumn("TEXT3378", LicenceData.Liste_Affichage.Id_UserColumn.ColumnName, eTextBoxColumnType.VSTypeNumber, 0, True, 1S, Nothing)
        vcId_User.Visible = False
        vcId_User.ReadOnly = True
        vcId_User.SortMode = DataGridViewColumnSortMode.NotSortable
        vcId_User.ExportVisible = False
        _identifierColumn = vcId_User.Index

        Dim vcWorkStationName As VSDataGridViewColumn

        Dim sTitrePoste As String
        ' The workstation column header text depends on whether the controller lists any server.
        If _licenceController.List_Servers.Count = 0 Then
            sTitrePoste = _licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT26316", "TEXT8799")
        Else
            sTitrePoste = _licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT63027", "TEXT7222")
        End If
        vcWorkStationName = ResultsGrid.AddColumn(sTitrePoste, LicenceData.Liste_Affichage.Machine_NameColumn.ColumnName, eTextBoxColumnType.VSTypeString, eDataGridViewTypeSaisie.VSTypeReadOnly, 100, False, Nothing, 1)
        vcWorkStationName.EditOnSelect = False
        vcWorkStationName.ReadOnly = True
        vcWorkStationName.SumVisible = True
        ' MaxValue is the number of permanent lines plus temporary lines, for example 5 + 3 = 8,
        ' with SumVisible so the column shows a sum.
        vcWorkStationName.MaxValue = _licenceController.getNombreLignesPermanentes + _licenceController.getNombreLignesTemporaires
        vcWorkStationName.SortMode = DataGridViewColumnSortMode.Programmatic
        vcWorkStationName.MinimumWidth = 50

        Dim vcPcName As VSDataGridViewColumn
        vcPcName = ResultsGrid.AddColumn(_licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT40948", "TEXT78860"), LicenceData.Liste_Affichage.Windows_NameColumn.ColumnName, eTextBoxColumnType.VSTypeString, eDataGridViewTypeSaisie.VSTypeReadOnly, 200, False, Nothing, 1)
        vcPcName.EditOnSelect = False
        vcPcName.ReadOnly = True
        vcPcName.SortMode = DataGridViewColumnSortMode.Programmatic
        vcPcName.MinimumWidth = 50
        ' Both name columns fill the remaining width; _lastIndex keeps the PC name column's index
        ' and _position the user name column's.
        vcPcName.Autosize = True
        vcPcName.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _lastIndex = vcPcName.Index

        Dim vcPrenom_Nom As VSDataGridViewColumn
        vcPrenom_Nom = ResultsGrid.AddColumn(_licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT20069", "TEXT51565"), LicenceData.Liste_Affichage.User_NameColumn.ColumnName, eTextBoxColumnType.VSTypeString, eDataGridViewTypeSaisie.VSTypeReadOnly, 200, False, Nothing, 1)
        vcPrenom_Nom.EditOnSelect = False
        vcPrenom_Nom.ReadOnly = True
        vcPrenom_Nom.SortMode = DataGridViewColumnSortMode.Programmatic
        vcPrenom_Nom.MinimumWidth = 50
        vcPrenom_Nom.Autosize = True
        vcPrenom_Nom.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        _position = vcPrenom_Nom.Index

        Dim vcDomaine_Utilisateur As VSDataGridViewColumn
        vcDomaine_Utilisateur = ResultsGrid.AddColumn(_licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT64269", "TEXT88786"), LicenceData.Liste_Affichage.SiteColumn.ColumnName, eTextBoxColumnType.VSTypeString, eDataGridViewTypeSaisie.VSTypeReadOnly, 150, False, Nothing, 1)
        vcDomaine_Utilisateur.EditOnSelect = False
        vcDomaine_Utilisateur.SumVisible = False
        vcDomaine_Utilisateur.ReadOnly = True
        vcDomaine_Utilisateur.SortMode = DataGridViewColumnSortMode.Programmatic
        vcDomaine_Utilisateur.MinimumWidth = 50

        Dim vcCountUse As VSDataGridViewColumn
        vcCountUse = ResultsGrid.AddColumn(_licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT49033", "TEXT25245"), LicenceData.Liste_Affichage.Cpt_UtilisationColumn.ColumnName, eTextBoxColumnType.VSTypeNumber, eDataGridViewTypeSaisie.VSTypeReadOnly, 50, False, Nothing, 1)
        vcCountUse.EditOnSelect = False
        vcCountUse.SortMode = DataGridViewColumnSortMode.Programmatic
        vcCountUse.SumVisible = False
        vcCountUse.ReadOnly = True
        vcCountUse.TextAlignment = StringAlignment.Far
        vcCountUse.MinimumWidth = 50

        Dim vcDate As VSDataGridViewColumn
        vcDate = ResultsGrid.AddColumn(_licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT1723", "TEXT87883"), LicenceData.Liste_Affichage.Date_Derniere_UtilisationColumn.ColumnName, eTextBoxColumnType.VSTypeDateTime, eDataGridViewTypeSaisie.VSTypeReadOnly, 150, False, Nothing, 1)
        vcDate.EditOnSelect = False
        vcDate.SortMode = DataGridViewColumnSortMode.Programmatic
        vcDate.ReadOnly = True
        ' MinDate is set to 1 January 1900 for the last-use date column.
        vcDate.MinDate = New DateTime(1900, 1, 1)
        vcDate.MinimumWidth = 50

        Dim vcTemp As VSDataGridViewColumn
        ' The temporary, out-of-quota and delete flags are hidden boolean columns kept only for
        ' code; their indexes go to _temporaryColumn, _outOfQuotaColumn and _deleteColumnIndex,
        ' which ConfigureRow reads.
        vcTemp = ResultsGrid.AddColumn("TEXT164", LicenceData.Liste_Affichage.TemporaireColumn.ColumnName, eTextBoxColumnType.VSTypeBoolean, 0, True, 1S, Nothing)
        vcTemp.Visible = False
        _temporaryColumn = vcTemp.Index
        vcTemp.ExportVisible = False
        vcTemp.SortMode = DataGridViewColumnSortMode.NotSortable

        Dim vcVirtualMachine As VSDataGridViewColumn
        vcVirtualMachine = ResultsGrid.AddColumn("TEXT236", LicenceData.Liste_Affichage.Hors_ContingentColumn.ColumnName, eTextBoxColumnType.VSTypeBoolean, 0, True, 1S, Nothing)
        vcVirtualMachine.Visible = False
        _outOfQuotaColumn = vcVirtualMachine.Index
        vcVirtualMachine.ExportVisible = False
        vcVirtualMachine.SortMode = DataGridViewColumnSortMode.NotSortable

        Dim vcSupprim As VSDataGridViewColumn
        vcSupprim = ResultsGrid.AddColumn("TEXT4979", LicenceData.Liste_Affichage.SupprimerColumn.ColumnName, eTextBoxColumnType.VSTypeBoolean, 0, True, 1S, Nothing)
        vcSupprim.Visible = False
        _deleteColumnIndex = vcSupprim.Index
        vcSupprim.ExportVisible = False
        vcSupprim.SortMode = DataGridViewColumnSortMode.NotSortable

        Dim vcSumDel As VSDataGridViewColumn
        ' This second hidden column is bound to the same SupprimerColumn as the one above; its
        ' index is stored both in _columnWidth and in _firstEditableColumn, so the editable range
        ' starts at this column.
        vcSumDel = ResultsGrid.AddColumn("TEXT23508", LicenceData.Liste_Affichage.SupprimerColumn.ColumnName, eTextBoxColumnType.VSTypeBoolean, 0, True, 1S, Nothing)
        vcSumDel.Visible = False
        _columnWidth = vcSumDel.Index
        vcSumDel.ExportVisible = False
        vcSumDel.SortMode = DataGridViewColumnSortMode.NotSortable
        _firstEditableColumn = vcSumDel.Index

        Dim vc As VSDataGridViewColumn
        ' sOption is appended on a new line to the header of any option whose Valide is False,
        ' making that header two lines tall.
        Dim sOption As String = _licenceBag.Local.GetText(ResourceIds.IdRes, "TEXT6151", "TEXT60014")
        Dim ThisRow As Integer
        ThisRow = _firstEditableColumn
        ' One toggle column per permanent option, named by GetColumnNameJeton with False and
        ' capped by that option's token count; StoreColumnIndex records which grid index belongs
        ' to this option number and the permanent flag.
        For Each item As claOptionLN In _licenceController.getOptionsPermanente
            vc = ResultsGrid.AddColumnBascule(item.Libelle & IIf(item.Valide = False, Environment.NewLine & sOption, ""), _licenceController.GetColumnNameJeton(item.NumOption, False), eTextBoxColumnType.VSTypeBoolean, 60, False, Nothing, 2)
            vc.SumVisible = True
            vc.Bascule = True
            vc.MaxValue = _licenceController.getNBJetonsOption(False, item.NumOption)
            vc.TextAlignment = StringAlignment.Center
            vc.SortMode = DataGridViewColumnSortMode.NotSortable
            vc.MinimumWidth = 60
            vc.Autosize = True
            vc.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            ' Invalid permanent options always get a light salmon background.
            If item.Valide = False Then vc.DefaultBackColor = System.Drawing.Color.LightSalmon
            StoreColumnIndex(item.NumOption, False, vc.Index)
            ThisRow = ThisRow + 1
        Next
        For Each item As claOptionLN In _licenceController.getOptionsTemporaire
            ' The invalid marker is added when the temporary licence has not yet expired or when
            ' no temporary licence exists; once it has expired the plain label is used.
            If _licenceController.DateExpirationLicenceTemporaire > Now() OrElse _licenceController.ExisteLicenceTemporaire() = False Then
                vc = ResultsGrid.AddColumnBascule(item.Libelle & IIf(item.Valide = False, Environment.NewLine & sOption, ""), _licenceController.GetColumnNameJeton(item.NumOption, True), eTextBoxColumnType.VSTypeBoolean, 60, False, Nothing, 3)
            Else
                vc = ResultsGrid.AddColumnBascule(item.Libelle, _licenceController.GetColumnNameJeton(item.NumOption, True), eTextBoxColumnType.VSTypeBoolean, 60, False, Nothing, 3)
            End If
            vc.SumVisible = True
            vc.Bascule = True
            vc.MaxValue = _licenceController.getNBJetonsOption(True, item.NumOption)
            vc.TextAlignment = StringAlignment.Center
            vc.SortMode = DataGridViewColumnSortMode.NotSortable
            vc.MinimumWidth = 60
            vc.Autosize = True
            vc.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            ' For temporary options the salmon background needs both an invalid option and an
            ' expiry date still in the future.
            If item.Valide = False AndAlso _licenceController.DateExpirationLicenceTemporaire > Now() Then vc.DefaultBackColor = System.Drawing.Color.LightSalmon
            StoreColumnIndex(item.NumOption, True, vc.Index)
            ThisRow = ThisRow + 1
        Next

        ' Header height is recalculated only after all columns exist, so two-line option headers
        ' get enough room.
        ResultsGrid.AutoResizeColumnHeadersHeight()
        ResultsGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        ' Sum errors are shown on a pale red background, RGB 245, 205, 205, and the sum bar starts
        ' with no filter.
        SumBar.SumErrorBackColor = Drawing.Color.FromArgb(CInt(CByte(245)), CInt(CByte(205)), CInt(CByte(205)))
        SumBar.Filter = ""

        ResultsGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Builds the DataView row filter from the search box; blank or whitespace-only text leaves the
    ''' filter empty, so every row is shown.
    ''' </summary>
    Private Sub ApplyRowFilter()
        Dim strFilterdtv As String = ""
        If Not String.IsNullOrWhiteSpace(SearchTextBox.BoxText) Then
            addLikeMidFilter(strFilterdtv, SearchTextBox.BoxText, "", "", "")
        End If
        _dataView.RowFilter = strFilterdtv
        ' An existing sort order is kept; Sort is only reassigned when it is already empty or
        ' Nothing.
        If String.IsNullOrEmpty(_dataView.Sort) Then _dataView.Sort = ""
    End Sub

    ''' <summary>
    ''' Calls ConfigureRow once for each grid row by index; with zero rows the loop body never runs.
    ''' </summary>
    Private Sub ProcessRows()
        Dim nmRowCanJustifiedRightAndNotSortable As Integer
        For nmRowCanJustifiedRightAndNotSortable = 0 To ResultsGrid.Rows.Count - 1
            ConfigureRow(nmRowCanJustifiedRightAndNotSortable)
        Next
    End Sub

    ''' <summary>
    ''' Every row is made read-only first. Only rows that are neither marked for deletion nor out of
    ''' quota, and that pass HasRequiredFields, then get per-cell editability for each column from
    ''' _firstEditableColumn to the last, followed by ApplyColumnRules; all other rows stay fully
    ''' read-only.
    ''' </summary>
    Private Sub ConfigureRow(ByVal nmRow As Integer)
        Dim row As VSDataGridViewRow = ResultsGrid.Rows(nmRow)
        row.ReadOnly = True
        If Not row.Cells(_deleteColumnIndex).Value AndAlso Not row.Cells(_outOfQuotaColumn).Value AndAlso HasRequiredFields(nmRow) Then
            For nmCol As Integer = _firstEditableColumn To ResultsGrid.Columns.Count - 1
                UpdateCellEditability(nmRow, nmCol)
            Next
            ApplyColumnRules(nmRow)
        End If
    End Sub

End Class
