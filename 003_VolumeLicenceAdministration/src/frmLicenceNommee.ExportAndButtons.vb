Imports VLA_AppData
Imports CalreVo.Kernel
Imports CalreVo.Presentation

Partial Public Class frmLicenceNommee
    Inherits Form

#Region "Variables de classes"

#End Region

#Region "Methodes Privées"

    ''' <summary>
    ''' Asks for a target path with a save dialog, then writes ResultsGrid to that file in the
    ''' format chosen by e. The default extension, the filter label and the filter's resource key
    ''' all come from claEnumAcces lookups on the enum value, so the dialog adapts to each type
    ''' without branching. A progress display is shown while the grid writes, and a completion
    ''' message appears only when the grid export method returned True.
    ''' </summary>
    Private Sub ExportToFile(ByVal e As eTypeExportFichier)
        Dim Titre_Fenetre As String
        Dim sfdg As New SaveFileDialog
        Dim strExtension As String = claEnumAcces.GetAttribut_Source(e)
        Dim strDescription As String = claEnumAcces.GetDescription(e)
        Dim strLocalisationFiltre As String = claEnumAcces.GetCodeLocalisation(e)

        With sfdg
            .DefaultExt = strExtension
            .Title = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_Titre_fenetre", "Exporter la liste des licences nommées")
            ' The filter holds two entries, the chosen type first and then all files, each written
            ' as label|pattern; for an extension csv it reads "<type label>|*.csv|<all files
            ' label>|*.*", and FilterIndex 1 preselects the first entry.
            .Filter = _
            _licenceBag.Local.GetText(ResourceIds.IdRes, strLocalisationFiltre _
                                , strDescription _
                                ) _
                                    & "|*." & strExtension _
                                    & "|" _
                                    & _licenceBag.Local.GetText(ResourceIds.IdRes, "Filtre_Tous_Fichiers", "Tous les fichiers") _
                                    & "|*.*"
            .FilterIndex = 1
            .RestoreDirectory = True

            ' The suggested file name is the localized title with {0} filled by the form caption,
            ' passed through Convert_String_to_FileName before the extension is appended.
            Titre_Fenetre = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_FichierCreeEn", "Licences nommées {0}", Me.Text)

            .FileName = FileTools.Convert_String_to_FileName(Titre_Fenetre) & "." & strExtension
            ' When the dialog is cancelled nothing else runs: no progress display, no grid
            ' changes, no message.
            If .ShowDialog = DialogResult.OK Then

                ' Only the wording of the progress title differs between branches; every type
                ' other than XLSX and Tableur, including the CSV and tab-separated ones, takes the
                ' wording of the last branch.
                If e = eTypeExportFichier.XLSX Then
                    _licenceBag.Progression.Titre = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_TITRE_Progression", "une demande de licence Nommée à afficher", "au format XLSX")
                ElseIf e = eTypeExportFichier.Tableur Then
                    _licenceBag.Progression.Titre = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_TITRE_Progression", "une demande de licence Nommée à afficher", "avec Excel")
                Else
                    _licenceBag.Progression.Titre = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_TITRE_Progression", "une demande de licence Nommée à afficher", "avec OpenOffice")
                End If

                _licenceBag.Progression.EtatText = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_ETAT_Progression", "Exportation en cours...")

                _licenceBag.Progression.AfficherBoutonAnnuler = True
                _licenceBag.Progression.Start()

                ' The export title and header lines are rebuilt from the current text boxes on
                ' every export; ClearTitleLine runs before AddTitleLine so lines from an earlier
                ' export do not pile up.
                With ResultsGrid
                    .Title = (CustomerTextBox.LabelText & " : " & CustomerTextBox.BoxText _
                                                            & " - " & LicenceNameTextBox.BoxText)
                    .ClearTitleLine()

                    ' The date line is added only when a permanent licence exists and the quantity
                    ' line only when a temporary one exists, so an export can carry both lines,
                    ' one, or neither.
                    If _licenceController.ExisteLicencePermanente() Then
                        .AddTitleLine(DateTextBox.LabelText & " : " & DateTextBox.BoxText, False)
                    End If
                    If _licenceController.ExisteLicenceTemporaire() Then
                        .AddTitleLine(QuantityTextBox.LabelText & " : " & QuantityTextBox.BoxText, False)
                    End If

                    ' Ajout des totaux
                    .Export_Sum_Values = True
                    ' parsing_success keeps its default False when the Select reaches Case Else or
                    ' when an export call throws, so in both cases the completion message below is
                    ' skipped.
                    Dim parsing_success As Boolean
                    Try
                        ' Each value maps to one grid export call: XLSX uses ExportOpenXML, the
                        ' three text formats share ExportCSV and differ only in separator (tab,
                        ' semicolon, comma); any other value, Tableur included, reaches Case Else
                        ' and writes nothing.
                        Select Case e
                            Case eTypeExportFichier.XLSX
                                parsing_success = .ExportOpenXML(sfdg.FileName)
                            Case eTypeExportFichier.TXT_tab
                                parsing_success = .ExportCSV(sfdg.FileName, vbTab)
                            Case eTypeExportFichier.CSV_pointvirgule
                                parsing_success = .ExportCSV(sfdg.FileName, ";")
                            Case eTypeExportFichier.CSV_virgule
                                parsing_success = .ExportCSV(sfdg.FileName, ",")
                            Case Else
                                parsing_success = False
                        End Select

                    Catch ex As Exception
                        ' The exception text is appended under the localized message; execution
                        ' then continues below, so the progress display is still stopped after a
                        ' failed export.
                        MessageBox.Show(_licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_MessageErreurLorsImportDuChemin", "Une erreur est survenue lors de l'exportation :") _
                                        & vbNewLine & vbNewLine _
                                        & ex.Message _
                                        , "Administration des licences" _
                                        , MessageBoxButtons.OK _
                                        , MessageBoxIcon.Warning _
                                        )
                    End Try

                    ' Stop runs after both success and failure so the progress display closes; any
                    ' error it raises is discarded so it cannot prevent the completion message.
                    Try
                        _licenceBag.Progression.Stop()
                    Catch ex As Exception

                    End Try
                    ' Lets pending window messages, such as repainting after the progress display
                    ' closes, be handled before the modal message box appears.
                    Application.DoEvents()

                    If parsing_success Then
                        MessageBox.Show(_licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_MessageExportTermine", "L'exportation est terminée.") _
                                        , "Administration des licences" _
                                        , MessageBoxButtons.OK _
                                        , MessageBoxIcon.Information _
                                        )
                    End If

                End With

            End If
        End With
    End Sub

    ''' <summary>
    ''' Sends the grid to the spreadsheet application selected in the user settings instead of
    ''' writing a file. The title and header lines are built exactly as in ExportToFile, and the
    ''' same setting test is made twice so the progress label and the export call always agree;
    ''' OpenOffice_Calc picks OpenOffice and every other value picks Excel.
    ''' </summary>
    Private Sub ExportSpreadsheet()

        If _licenceBag.UserGlobalSettings.Tableur.Logiciel = eVSLogicielTableur.OpenOffice_Calc Then
            _licenceBag.Progression.Titre = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_TITRE_Progression", "une demande de licence Nommée à afficher", "OpenOffice")
        Else
            _licenceBag.Progression.Titre = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_TITRE_Progression", "une demande de licence Nommée à afficher", "Excel")
        End If

        _licenceBag.Progression.EtatText = _licenceBag.Local.GetText(ResourceIds.IdRes, "ExportInventaireLicenceNommee_ETAT_Progression", "Exportation en cours...")

        _licenceBag.Progression.AfficherBoutonAnnuler = True
        _licenceBag.Progression.Start()

        With ResultsGrid
            .Title = (CustomerTextBox.LabelText & " : " & CustomerTextBox.BoxText _
                                                    & " - " _
                                                    & LicenceNameTextBox.BoxText)
            .ClearTitleLine()

            If _licenceController.ExisteLicencePermanente() Then
                .AddTitleLine(DateTextBox.LabelText & " : " & DateTextBox.BoxText, False)
            End If
            If _licenceController.ExisteLicenceTemporaire() Then
                .AddTitleLine(QuantityTextBox.LabelText & " : " & QuantityTextBox.BoxText, False)
            End If

            ' Ajout des totaux
            .Export_Sum_Values = True

            ' Same test as at the start of the method; changing one without the other would label
            ' the progress with one application and export to the other.
            If _licenceBag.UserGlobalSettings.Tableur.Logiciel = eVSLogicielTableur.OpenOffice_Calc Then
                .ExportOpenOffice()
            Else
                .ExportExcel()
            End If

            ' Errors from stopping the progress display are discarded; unlike ExportToFile, no
            ' completion message follows.
            Try
                _licenceBag.Progression.Stop()
            Catch ex As Exception

            End Try
        End With

    End Sub

    ' Met à jour le bouton d'export avec l'élément choisi
    Private Sub UpdateExportButton(ByVal p_TypeExport As eTypeExportFichier _
                                   , ByVal p_Item_Cache_A_Cocher As ToolStripItem _
                                   )
        ' The drop-down is closed first, then the chosen item's text, tooltip and image are copied
        ' onto the split button so its main face shows the last choice; a null item leaves the
        ' button unchanged.
        PrintSplitButton.HideDropDown()

        If p_Item_Cache_A_Cocher IsNot Nothing Then
            PrintSplitButton.Text = p_Item_Cache_A_Cocher.Text
            PrintSplitButton.ToolTipText = p_Item_Cache_A_Cocher.ToolTipText
            PrintSplitButton.Image = p_Item_Cache_A_Cocher.Image
        End If

    End Sub

#End Region

#Region "DEBUT ACTIONS EXPORT BARRE OUTILS"

    Private Sub OnViewLicenceClick(ByVal sender As Object _
                                   , ByVal e As EventArgs _
                                   ) Handles ImportButton.Click
        f_Action_Voir_Licence()
    End Sub

    Private Sub OnNewLicenceKeyClick(ByVal sender As Object _
                                    , ByVal e As EventArgs _
                                    ) Handles PrintButton.Click
        ActionNewOrReplaceLicence()
    End Sub

    Private Sub OnPasswordClick(ByVal sender As Object _
                                   , ByVal e As EventArgs _
                                   ) Handles AddButton.Click
        ShowPasswordThenRefresh()
    End Sub

    Private Sub OnConfigurationNameClick(ByVal sender As Object _
                                    , ByVal e As EventArgs _
                                    ) Handles CancelButton.Click
        EditConfigurationName()
    End Sub

    Private Sub OnServersClick(ByVal sender As Object _
                                   , ByVal e As EventArgs _
                                   ) Handles ValidateButton.Click
        ShowServerDialog()
    End Sub

    Private Sub OnConnectionHistoryClick(ByVal sender As Object _
                                      , ByVal e As EventArgs _
                                      ) Handles ReportButton.Click
        ' -1 is passed when the history is opened from the toolbar, while the row handler passes
        ' the index of the current grid row.
        ShowConnectionHistory(-1)
    End Sub

    Private Sub OnSaveAndCloseClick(ByVal sender As Object _
                                         , ByVal e As EventArgs _
                                         ) Handles EditButton.Click
        ' The form is closed only when SaveLicenceFile returns True, so a save that reports
        ' failure leaves the form open with its data intact.
        If SaveLicenceFile() Then
            ConfirmAndClose()
        End If
    End Sub

    Private Sub OnCloseClick(ByVal sender As Object _
                                   , ByVal e As EventArgs _
                                   ) Handles btn_Fermer.Click
        ConfirmAndClose()
    End Sub

    Private Sub OnVswModeClick(ByVal sender As Object _
                                     , ByVal e As EventArgs _
                                     ) Handles RemoveButton.Click
        CheckVswPassword()
    End Sub

    Private Sub OnOptionsClick(ByVal sender As Object _
                                    , ByVal e As EventArgs _
                                    ) Handles OptionsButton.Click
        ShowOptions()
    End Sub

    Private Sub OnRowConnectionHistoryClick(ByVal sender As Object _
                                 , ByVal e As EventArgs _
                                 ) Handles RefreshToolButton.Click
        ' Nothing happens when the grid has no current row, so the history is never opened with a
        ' missing row.
        If ResultsGrid.CurrentRow IsNot Nothing Then
            ShowConnectionHistory(ResultsGrid.CurrentRow.Index)
        End If

    End Sub

    Private Sub OnNewLineClick(ByVal sender As Object _
                                 , ByVal e As EventArgs _
                                 ) Handles ts_btn_Liste_Nouveau.Click
        ' With no current row, -1 is passed to EditLicenceDetail; otherwise the current row's
        ' index is passed.
        If ResultsGrid.CurrentRow Is Nothing Then
            EditLicenceDetail(-1)
        Else
            EditLicenceDetail(ResultsGrid.CurrentRow.Index)
        End If

        ' UpdateToolbar runs after every edit so the toolbar reflects the changed grid contents.
        UpdateToolbar()
    End Sub

    Private Sub OnEditLineClick(ByVal sender As Object _
                                , ByVal e As EventArgs _
                                ) Handles ListToolButton.Click
        ' Editing and deleting act on the current row only and do nothing, not even a toolbar
        ' update, when there is none.
        If ResultsGrid.CurrentRow IsNot Nothing Then
            EditSelectedLicence(ResultsGrid.CurrentRow.Index)
            UpdateToolbar()
        End If
    End Sub

    Private Sub OnDeleteLineClick(ByVal sender As Object _
                                  , ByVal e As EventArgs _
                                  ) Handles SaveToolButton.Click
        If ResultsGrid.CurrentRow IsNot Nothing Then
            DeleteSelectedLicences(ResultsGrid.CurrentRow.Index)
            UpdateToolbar()
        End If
    End Sub

    Private Sub OnActivateLinesClick(ByVal sender As Object _
                                     , ByVal e As EventArgs _
                                     ) Handles ExportMenuItem.Click
        ' Activation and deactivation act on every selected row rather than on the current row;
        ' with no selection the click does nothing.
        If ResultsGrid.SelectedRows.Count <> 0 Then
            ToggleSelectedLicences(True)
            UpdateToolbar()

        End If
    End Sub

    Private Sub OnDeactivateLinesClick(ByVal sender As Object _
                                       , ByVal e As EventArgs _
                                       ) Handles HelpMenuItem.Click
        If ResultsGrid.SelectedRows.Count <> 0 Then
            ToggleSelectedLicences(False)
            UpdateToolbar()
        End If
    End Sub

    ''' <summary>
    ''' Clicking the main part of the split button, rather than a drop-down item, always exports
    ''' with the Tableur type.
    ''' </summary>
    Private Sub OnTableurExportClick(ByVal sender As Object, ByVal e As EventArgs) Handles PrintSplitButton.ButtonClick
        ExportFile(eTypeExportFichier.Tableur)
    End Sub

    Private Sub OnSearchKeyPress(ByVal sender As Object _
                                 , ByVal e As KeyPressEventArgs _
                                 ) Handles SearchTextBox.KeyPress

        ' Only the Enter key applies the filter; other keys are typed into the box without
        ' filtering.
        If e.KeyChar.Equals(ControlChars.Cr) Then
            ApplyRowFilter()
        End If
    End Sub

    Private Sub OnSearchClick(ByVal sender As Object, ByVal e As EventArgs) Handles ArchiveButton.Click
        ApplyRowFilter()
    End Sub

    Private Sub OnSearchClearClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        ' Emptying the text before filtering makes ApplyRowFilter set an empty RowFilter, so every
        ' row is shown again.
        SearchTextBox.BoxText = ""
        ApplyRowFilter()
    End Sub

#End Region

End Class
