Imports System.ComponentModel
Imports VLA_AppData.modAppData_enums
Imports CalreVo.Controls
Imports VSCtlDotNet
Imports VSKernel10

Partial Public Class frmLicenceNommee
    Inherits System.Windows.Forms.Form

#Region "Attributes"

#End Region

#Region " Utile "


    ''' <summary>
    ''' Colours each cell of ResultsGrid as it is formatted. The column pass runs first, for cells
    ''' from _firstEditableColumn onward. When it sets formatOK, the row pass below is skipped, so a
    ''' column colour always wins over a row colour. Otherwise the row's delete, temporary and
    ''' out-of-quota cells pick the colour, and the licence controller's existence and expiry state
    ''' decide between them. Exceptions are shown in a message box and not rethrown.
    ''' </summary>
    Private Sub HighlightCellFormatting(ByRef sender As Object, ByRef e As VSDataGridViewCellFormatEventArg) Handles ResultsGrid.CellFormating
        Dim formatOK As Boolean = False

        Try
            'En fonction de la valeur de Type pour le numéro de ligne on affiche une couleur

            If e.ColumnIndex >= _firstEditableColumn Then
                If ResultsGrid.Columns(e.ColumnIndex).DataPropertyName.EndsWith("") Then

                    'Coloration de la colonne numero de serie
                    If ResultsGrid.Columns(e.ColumnIndex).HeaderCell.Value.ToString.Contains(_licenceBag.Local.GetText(ResourceIds.IdRes, "TC_Num_Serie", "", New String() {})) Then
                        ' The serial-number column is found by matching its header against the
                        ' localized "TC_Num_Serie" text from the resource bag. Changing that
                        ' resource text changes which column turns salmon.
                        e.CellStyle.BackColor = Color.LightSalmon
                    Else
                        If _licenceController.EstPerimee Then
                            ' On an expired licence (EstPerimee), editable cells get the same pale
                            ' red (245, 205, 205) that the row pass uses. Otherwise they are light
                            ' grey.
                            e.CellStyle.BackColor = Color.FromArgb(245, 205, 205)
                        Else
                            e.CellStyle.BackColor = Color.LightGray
                        End If
                    End If

                    ' Setting formatOK stops the row-level colouring below from overwriting this
                    ' colour.
                    formatOK = True
                Else
                    'Coloration des colonnes impactant la gestion de la ligne
                    If ResultsGrid.Columns(e.ColumnIndex).HeaderCell.Value.ToString.Contains(_licenceBag.Local.GetText(ResourceIds.IdRes, "TC_Num_Serie", "", New String() {})) Then
                        e.CellStyle.BackColor = Color.LightSalmon
                        formatOK = True
                    End If
                End If
            End If

            'Griser la ligne suivant que le produit est une licence temporaire ou permanente ou encore perimee
            If Not formatOK Then
                ' Rows whose delete cell is True get no row colour and keep the grid's default
                ' style. A Nothing value converts to False here, so an empty cell counts as not
                ' deleted.
                If Not CBool(ResultsGrid.Rows(e.RowIndex).Cells(_deleteColumnIndex).Value) Then
                    ' Temporary rows are salmon when the controller reports no temporary licence.
                    ' When one exists, they are pale red if it is expired and grey if not.
                    If CBool(ResultsGrid.Rows(e.RowIndex).Cells(_temporaryColumn).Value) Then
                        If Not _licenceController.ExisteLicenceTemporaire() Then
                            e.CellStyle.BackColor = Color.LightSalmon
                        Else
                            If _licenceController.EstPerimee Then
                                e.CellStyle.BackColor = Color.FromArgb(245, 205, 205)
                            Else
                                e.CellStyle.BackColor = Color.LightGray
                            End If
                        End If
                    Else
                        'Licence permanente
                        If CBool(ResultsGrid.Rows(e.RowIndex).Cells(_outOfQuotaColumn).Value) Then
                            ' The out-of-quota flag is tested before permanent licence existence.
                            ' An out-of-quota permanent row is therefore light blue even when no
                            ' permanent licence exists.
                            e.CellStyle.BackColor = Color.FromArgb(128, 204, 255)
                        Else
                            ' A permanent row within quota turns salmon only when no permanent
                            ' licence exists. Otherwise it keeps the default colour.
                            If Not _licenceController.ExisteLicencePermanente() Then
                                e.CellStyle.BackColor = Color.LightSalmon
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds two sort keys when the grid asks for its default sort. The first key is the temporary
    ''' flag, descending, so True rows sort before False rows. The second key is the out-of-quota
    ''' flag, ascending.
    ''' </summary>
    Private Sub SortLicenceColumns(ByVal sender As Object, ByVal e As EventArgs) Handles ResultsGrid.DefaultSort
        Try
            ResultsGrid.AddSort(ResultsGrid.Columns(_temporaryColumn), System.ComponentModel.ListSortDirection.Descending)
            ResultsGrid.AddSort(ResultsGrid.Columns(_outOfQuotaColumn), System.ComponentModel.ListSortDirection.Ascending)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ValidateCellValue(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles ResultsGrid.CellValidating

        ' While _gridUpdating is set, validation is skipped, so programmatic changes are never
        ' refused here.
        If _gridUpdating Then Exit Sub

        Try
            ' Cancelling keeps the user in the cell until ValidateLicenceCell accepts it. If an
            ' exception is thrown before this assignment, Cancel stays False and the edit goes
            ' through.
            e.Cancel = Not ValidateLicenceCell(e.RowIndex, e.ColumnIndex)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes or releases a licence token when a grid cell value changes. If PrendJeton refuses a
    ''' checked cell, the cell is reset to False. That reset raises CellValueChanged again with
    ''' _gridUpdating still clear, so the handler re-enters and calls LibereJeton for the same
    ''' server and serial number.
    ''' </summary>
    Private Sub ToggleLicenceToken(sender As Object, s As DataGridViewCellEventArgs) Handles ResultsGrid.CellValueChanged

        Dim nIDServeur As Integer

        Dim bPermanent As Boolean
        Dim nNumeroSerie As Integer

        If _gridUpdating Then Exit Sub

        Try
            'On traite le cas de la colonne permanente et temporaire
            nIDServeur = CInt(ResultsGrid.Rows(s.RowIndex).Cells(_identifierColumn).Value)

            ' The serial number comes from the column's DataPropertyName through ParseLeadingInt,
            ' not from the cell value.
            nNumeroSerie = ParseLeadingInt(ResultsGrid.Columns(s.ColumnIndex).DataPropertyName)

            ' Editable columns count as permanent. PrendJeton receives the negation, so a checked
            ' cell in a non-editable column requests a temporary token.
            bPermanent = IsEditableColumn(s.ColumnIndex)

            If CBool(ResultsGrid.Rows(s.RowIndex).Cells(s.ColumnIndex).Value) Then
                If Not _licenceController.PrendJeton(nIDServeur, nNumeroSerie, Not bPermanent) Then
                    ResultsGrid.Rows(s.RowIndex).Cells(s.ColumnIndex).Value = False
                End If
            Else
                _licenceController.LibereJeton(nIDServeur, nNumeroSerie)
            End If

            ' ConfigureRow runs after both branches, and after a refused take, so the row reflects
            ' the resulting token state.
            ConfigureRow(s.RowIndex)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub HandleCellContentClick(sender As Object, s As DataGridViewCellEventArgs) Handles ResultsGrid.CellValidated
        If _gridUpdating Then Exit Sub

    End Sub

    Private Sub RefreshLicences(ByVal e As Object, ByVal s As EventArgs) Handles ResultsGrid.SelectionChanged
        Try
            ' Selection changes only refresh the toolbar.
            UpdateToolbar()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid's context menu each time it is shown. Every item routes to
    ''' ContextMenuItemClick, which dispatches on the item's Name, so each Name set here must match
    ''' a Case there. A header click offers creation only on the top-left corner cell. A cell click
    ''' can add create, delete, date, and temporary or permanent items.
    ''' </summary>
    Private Sub BuildContextMenu(sender As Object, s As VSDataGridViewContextMenuEventArg) Handles ResultsGrid.ContextMenuShow

        Dim bTempOK As Boolean

        ' Clearing first stops items from an earlier showing from accumulating.
        s.ContextMenu.Items.Clear()

        If Me.ResultsGrid.SelectedRows.Count = 1 Then
            DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "CM_SELECTED", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                "ContextMenuFreezeLicenceNew3"
            ' An empty-text item acts as a spacer after the single-selection entry.
            s.ContextMenu.Items.Add("")
        End If

        If s.RowIndex < 0 Then
            If s.ColumnIndex < 0 Then
                ' Creation is allowed when either pool still has a free line, or in ModeVSW. For
                ' example, with no temporary licence, 3 permanent lines and 3 taken, and ModeVSW
                ' False, the handler exits with no create item.
                If Not _licenceController.ExisteLicencePermanente() OrElse _licenceController.getNombreLicencesPermanentePrises() >= _licenceController.getNombreLignesPermanentes() Then
                    If Not _licenceController.ExisteLicenceTemporaire() OrElse _licenceController.getNombreLicencesTemporairePrises() >= _licenceController.getNombreLignesTemporaires() Then
                        If Not _licenceController.ModeVSW Then Exit Sub
                    End If
                End If

                DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "CM_NEW", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                    "ContextMenuCreerLicence"
            End If

        Else
            'Espace Genérique
            If Not _licenceController.ExisteLicencePermanente() OrElse _licenceController.getNombreLicencesPermanentePrises() >= _licenceController.getNombreLignesPermanentes() Then
                ' Applies the same creation rule as the corner case. The create item appears when
                ' either pool has room, and otherwise only in ModeVSW.
                If Not _licenceController.ExisteLicenceTemporaire() OrElse _licenceController.getNombreLicencesTemporairePrises() >= _licenceController.getNombreLignesTemporaires() Then
                    If _licenceController.ModeVSW Then
                        DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "CM_NEW", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                            "ContextMenuCreerLicence"
                    End If
                Else
                    DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "CM_NEW", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                        "ContextMenuCreerLicence"
                End If
            Else
                DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "CM_NEW", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                    "ContextMenuCreerLicence"
            End If

            'Suppression
            If HasRequiredFields(s.RowIndex) AndAlso Me.ResultsGrid.SelectedRows.Count = 1 Then
                ' Deletion is offered only when exactly one row is selected and HasRequiredFields
                ' accepts the clicked row.
                DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "TC_DELETE_LICENCE", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                    "ContextMenuSuppressionLicence"
            End If


            'DateTime
            If HasSelectedRowOfType(eType.Hors_Contexte) AndAlso Not _licenceController.ModeVSW Then Exit Sub

            ' Because of the exit just above, a selected Hors_Contexte row outside ModeVSW gets no
            ' date item and no temporary or permanent item.
            If HasRequiredFields(s.RowIndex) Then
                DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "TC_Date_Heure", "", New String() {}), Nothing, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                    "ContextMenuDatePeremption"

                ' bTempOK records that the temporary item already added a spacer, so the permanent
                ' item does not add a second one.
                bTempOK = False

                If Me.ResultsGrid.SelectedRows.Count < 1 Then Exit Sub

                If Not HasSelectedRowOfType(eType.Hors_Contexte) Then

                    'Temporaire
                    If _licenceController.ExisteLicenceTemporaire() AndAlso HasSelectedRowOfType(eType.Permanent) AndAlso
                        _licenceController.getNombreLicencesTemporairePrises() < _licenceController.getNombreLignesTemporaires() Then

                        ' The temporary item needs a selected permanent row and a free temporary
                        ' line. For example, 2 taken of 3 qualifies, while 3 of 3 does not. A
                        ' selection mixing both types can show both items.
                        bTempOK = True

                        s.ContextMenu.Items.Add("")
                        DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "TC_TEMP", "", New String() {}), My.Resources.BitmapResource, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                            "ContextMenuNewLicenceNommeeTemp"
                    End If

                    'Permanente
                    If _licenceController.ExisteLicencePermanente() AndAlso HasSelectedRowOfType(eType.Temporaire) AndAlso
                        _licenceController.getNombreLicencesPermanentePrises() < _licenceController.getNombreLignesPermanentes() Then

                        If Not bTempOK Then s.ContextMenu.Items.Add("")

                        DirectCast(s.ContextMenu.Items.Add(_licenceBag.Local.GetText(ResourceIds.IdRes, "TC_PERM", "", New String() {}), My.Resources.BitmapResource, AddressOf ContextMenuItemClick), ToolStripMenuItem).Name =
                        "ContextMenuNewLicenceNommeePerm"
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ContextMenuItemClick(ByVal e As Object, ByVal s As EventArgs)
        Dim item As ToolStripMenuItem
        Dim X As Integer
        Dim Y As Integer

        ' X and Y stay -1 when there is no current cell. The cases below guard against that value,
        ' except creation, which passes Y unchanged.
        Y = -1
        X = -1

        item = DirectCast(e, ToolStripMenuItem)

        If Me.ResultsGrid.CurrentCell IsNot Nothing Then
            Y = ResultsGrid.CurrentCell.RowIndex
            X = ResultsGrid.CurrentCell.ColumnIndex
        End If

        Select Case item.Name
            Case "ContextMenuCreerLicence"
                EditLicenceDetail(Y)

            Case "ContextMenuFreezeLicenceNew3"
                ' X > 0 rules out column 0 as well as the -1 case.
                If Y > -1 AndAlso X > 0 Then
                    EditSelectedLicence(Y)
                End If

            Case "ContextMenuSuppressionLicence"
                If ResultsGrid.SelectedRows.Count > 0 Then
                    If X > 0 Then
                        DeleteSelectedLicences(Y)
                    End If
                End If

            Case "ContextMenuLicenceNommeeVSW"
                If ResultsGrid.SelectedRows.Count > 0 Then
                    ToggleSelectedLicences(True)
                End If
            Case "ContextMenuNotLicenceNommeeVSW"
                If ResultsGrid.SelectedRows.Count > 0 Then
                    ToggleSelectedLicences(False)
                End If

            Case "ContextMenuDatePeremption"
                If ResultsGrid.SelectedRows.Count = 1 Then
                    ShowConnectionHistory(Y)
                End If
        End Select

    End Sub

    Private Sub ExportFileMenuClick(sender As Object, e As EventArgs)

        ' A Nothing sender is ignored. Otherwise its Tag must hold an eTypeExportFichier value for
        ' the late-bound conversion to succeed.
        If sender Is Nothing Then Exit Sub
        ExportFile(CType(sender.Tag, eTypeExportFichier))
    End Sub

    Private Sub ExportFile(ByVal e As eTypeExportFichier)

        ' TEXTCONTROL and Tableur both go to the spreadsheet export. Every other kind is passed
        ' unchanged to ExportToFile.
        Select Case e
            Case eTypeExportFichier.TEXTCONTROL, eTypeExportFichier.Tableur
                ExportSpreadsheet()

            Case Else
                ExportToFile(e)
        End Select
    End Sub

#End Region
End Class
