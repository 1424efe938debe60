Imports VSCtl10

Partial Public Class frmLicenceNommee
    Inherits Form

    Private Sub DeleteSelectedLicences(ByVal rowIndex As Integer)          'efface les licences sélectionnées
        'rowIndex = numéro du row sélectionné
        Dim answer As DialogResult
        Dim caption As String
        Dim savedSort As String
        Dim row As DataGridViewRow
        Dim expiredFlag As Integer
        '
        'Demander confirmation de l'utilisateur
        caption = _licenceBag.Local.GetText(ResourceIds.IdRes, 60073, 60741)
        If CType(ResultsGrid.Rows(rowIndex).Cells(_outOfQuotaColumn).Value, Boolean) Then
            expiredFlag = 0
        Else
            expiredFlag = 1
        End If
        '
        If Not (expiredFlag = 0 AndAlso Not _licenceController.ModeVSW) Then 'on ne supprime pas une licence expirée, sauf en mode VSW
            If ResultsGrid.SelectedRows.Count <> 1 Then
                answer = MessageBox.Show(_licenceBag.Local.GetText(ResourceIds.IdRes, 61722, 57492), caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            Else
                answer = MessageBox.Show(_licenceBag.Local.GetText(ResourceIds.IdRes, 63341, 57632), caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If
            '
            If answer = DialogResult.Yes Then
                savedSort = ResultsGrid.SortString
                For Each row In ResultsGrid.SelectedRows
                    _licenceController.Supprimer_Licence(CInt(row.Cells(_idColumn).Value))
                Next
                'rafraichir la datagrid
                RefreshGrid()
                ResultsGrid.SortString = savedSort
                'rafraichir les commandes
                RefreshControls()
            End If
        End If
    End Sub

    Private Sub ToggleSelectedLicences(ByVal enable As Boolean)          'active (enable=True) ou désactive (enable=False) les licences sélectionnées dans la datagrid
        Dim caption As String
        Dim action As String
        Dim answer As DialogResult
        Dim licenceIds As New List(Of Integer)            'Row_IDs dont on veut changer le statut enabled
        Dim row As DataGridViewRow
        Dim licenceId As Integer

        'demander confirmation de l'utilisateur
        caption = _licenceBag.Local.GetText(ResourceIds.IdRes, 58252, 62970)
        If enable Then
            action = _licenceBag.Local.GetText(ResourceIds.IdRes, 61960, 57496)
        Else
            action = _licenceBag.Local.GetText(ResourceIds.IdRes, 60977, 61901)
        End If
        '
        If ResultsGrid.SelectedRows.Count = 1 Then
            answer = MessageBox.Show(_licenceBag.Local.GetText(ResourceIds.IdRes, 61123, 61832, New String() {action}), caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        Else
            answer = MessageBox.Show(_licenceBag.Local.GetText(ResourceIds.IdRes, 58164, 57497, New String() {action}), caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If
        '
        If answer = DialogResult.Yes Then
            'créer une liste des licences à modifier
            For Each row In ResultsGrid.SelectedRows
                'on ne désactive pas les licences expirées
                If (Not row.Cells(_outOfQuotaColumn).Value) OrElse _licenceController.ModeVSW Then
                    licenceIds.Add(CInt(row.Cells(_idColumn).Value))
                End If
            Next
            '
            'parcourir la liste et modifier l'état des licences
            For Each licenceId In licenceIds
                'modifier l'état de la licence
                _licenceController.Basculer_Licence(licenceId, enable)
            Next
            '
            'rafraichir la datagrid
            RefreshGrid()
            ResultsGrid.ClearSelection()
            '
            'sélectionner les rows modifiés
            For Each licenceId In licenceIds
                SelectRowByLicence(licenceId)
            Next
            'rafraichir les commandes
            RefreshControls()
        End If
    End Sub

    Private Sub RefreshGrid()     'initialiser la datagrid
        ResultsGrid.Datasource = _dataView
        ApplyRowFilter()
        ResultsGrid.DataMember = ""
        ResultsGrid.ReadOnly = False
        SumBar.Refresh()
        SumBar.Calculate()
        ProcessRows()
        ResultsGrid.AutoResizeColumns()
        ResultsGrid.Refresh()
        ResultsGrid.Sort(ResultsGrid.Columns(_position), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    Private Sub ConfigureGrid()            'initialiser la grille
        _gridUpdating = True
        ResultsGrid.Reset()
        BuildGridColumns()
        ResultsGrid.Visible = False
        ResultsGrid.Visible = True
        _gridUpdating = False
    End Sub

End Class
