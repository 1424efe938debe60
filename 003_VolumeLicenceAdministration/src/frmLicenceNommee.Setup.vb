Imports CalreVo.Kernel

Partial Public Class frmLicenceNommee
    Inherits Form

    ''' <summary>
    ''' Escape hides the form with a Cancel result instead of closing it, so the instance and its
    ''' DialogResult stay available to the caller; Hide does not raise FormClosing, so
    ''' HandleFormClosing does not run on this path.
    ''' </summary>
    Private Sub FormKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

		If (e.KeyCode = Keys.Escape) Then

			Me.DialogResult = Windows.Forms.DialogResult.Cancel

			Me.Hide()

		End If

	End Sub

    Private Sub RefreshGridLayout(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Runs on Shown, once the grid is on screen and LoadLicences has filled it, so column
        ' widths fit the loaded rows; layout is suspended so the resize is applied in one pass,
        ' then ResumeLayout(True) and Refresh redraw it.
        Me.ResultsGrid.SuspendLayout()

        Me.ResultsGrid.AutoResizeColumns()

        Me.ResultsGrid.ResumeLayout(True)

        Me.ResultsGrid.Refresh()

    End Sub

	Private Sub HandleListRefresh(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResultsGrid.Sorted

		' A sort reorders the grid rows, so ProcessRows runs again over the new order after every
		' sort.
		Call Me.ProcessRows()

	End Sub

	Private Sub HandleFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' FormClosing is raised for any close, from a button, the system menu or code, so the
        ' licence file is handled here and not by a particular button.
        _namedLicence.Fermer_Fichier_Licence()

    End Sub

	Private Sub ApplyLocalisedTexts()

		' Texts come from two lookups: _licenceBag.Local with ResourceIds.IdRes, and
		' _localisation, mostly with a source of 0. Each identifier pair is passed as given, and
		' SearchTextBox gets a colon appended after the lookup.
		Me.CustomerTextBox.LabelText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 12038, 5507)
		Me.NumberTextBox.LabelText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 14189, 46194)
		Me.EditButton.Text = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 58251, 61502)
		Me.ReportButton.Text = "Maintenance" & Me._localisation.GetText(0, 49572, 52587)
		Me.DeleteButton.Text = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 60719, 39923)
		Me.btn_Fermer.Text = Me._localisation.GetText(0, 24966, 42538)
		Me.CountToolLabel.Text = Me._localisation.GetText(0, 37095, 39951)
		Me.ListToolButton.Text = Me._localisation.GetText(0, 56045, 59566)
		Me.ts_btn_Liste_Nouveau.Text = Me._localisation.GetText(0, 62346, 46315)
		Me.SaveToolButton.Text = Me._localisation.GetText(0, 51761, 6837)
		Me.RefreshToolButton.Text = Me._localisation.GetText(0, 47484, 45100)
		Me.OptionsDropDown.Text = Me._localisation.GetText(ResourceIds.IdRes, 17292, 19655)
		Me.HelpMenuItem.Text = Me._localisation.GetText(ResourceIds.IdRes, 4512, 53526)
		Me.ExportMenuItem.Text = Me._localisation.GetText(ResourceIds.IdRes, 31387, 35677)
		Me.DateTextBox.LabelText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 20889, 3976)
		Me.QuantityTextBox.LabelText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 57906, 61642)
		Me.ProductTextBox.LabelText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 62816, 60983)
		Me.SearchTextBox.LabelText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 59901, 60327) & ":"
		Me.RemoveButton.Text = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 63420, 59307)
		Me.PrintButton.Text = Me._localisation.GetText(0, 5551, 29138)
		Me.ImportButton.Text = Me._localisation.GetText(0, 21085, 1966)
		Me.AddButton.Text = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 57643, 63282)
		Me.CancelButton.Text = Me._localisation.GetText(0, 27230, 34792)

	End Sub

	Public Function Formulaire_Configurer() As Boolean

		Call Me.ApplyLocalisedTexts()

		' If the controller reports protection and ShowPasswordDialog fails, the method returns
		' False without building the export menu or loading data. Texts are localised first, so
		' they are in place either way.
		If Me._licenceController.EstProtege AndAlso Not Me.ShowPasswordDialog() Then

			Formulaire_Configurer = False

			Return Formulaire_Configurer

		End If

		Me.BuildExportMenu()

		Call Me.LoadLicences()

		Formulaire_Configurer = True

		Return Formulaire_Configurer

	End Function

	''' <summary>
	''' Adds one drop-down entry per eTypeExportFichier value, in ascending enum order. Each entry
	''' takes its localised caption, with Description as the fallback, and its image from the
	''' resource that GetImageCritere names. The value is stored as Name and Tag, so
	''' ExportFileMenuClick can tell which format was picked.
	''' </summary>
	Private Sub BuildExportMenu()

		Dim vtePtmUti As eTypeExportFichier
		Dim vteFrmTdx As String
		Dim vteFrmDes As String
		Dim vteFrmMea As String
		Dim vteFrmImg As String
		Dim vteStmUti As Integer
		Dim vteFrmExp As ToolStripItem

		For Each vtePtmUti In [System].Enum.GetValues(GetType(eTypeExportFichier))

			vteFrmDes = claEnumAcces.GetDescription(vtePtmUti)

			vteFrmTdx = claEnumAcces.GetCodeLocalisation(vtePtmUti)

			vteFrmMea = claEnumAcces.GetSourceLocalisation(vtePtmUti, CStr(0))

			vteFrmImg = claEnumAcces.GetImageCritere(vtePtmUti)

			vteFrmExp = Me.PrintSplitButton.DropDownItems.Add(Me._licenceBag.Local.GetText(CInt(vteFrmMea), vteFrmTdx, vteFrmDes), CType(My.Resources.Images.ResourceManagerInstance.GetObject(vteFrmImg), Image), AddressOf Me.ExportFileMenuClick)

			vteFrmExp.Name = vtePtmUti.ToString()

			vteFrmExp.ToolTipText = vteFrmExp.Text

			vteFrmExp.Tag = vtePtmUti

		Next

		vteStmUti = CInt(Me._licenceBag.UserGlobalSettings.Tableur.Logiciel)

		' Index 0 is the Tableur entry when the drop-down starts empty, because Tableur is the
		' first enum value. Its caption and image are then reset from the user's spreadsheet
		' setting: 1 gives an empty fallback text and BitmapResource6, and any other value gives
		' the French default text and BitmapResource5.
		vteFrmExp = Me.PrintSplitButton.DropDownItems(0)

		If vteStmUti = 1 Then

			vteFrmExp.Text = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 30699, 3264, "")

			vteFrmExp.ToolTipText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 30699, 3264, "")

			vteFrmExp.Image = My.Resources.Images.BitmapResource6

		Else

			vteFrmExp.Text = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 30699, 3264, "&Exporter vers le tableur")

			vteFrmExp.ToolTipText = Me._licenceBag.Local.GetText(ResourceIds.IdRes, 30699, 3264, "&Exporter vers le tableur")

			vteFrmExp.Image = My.Resources.Images.BitmapResource5

		End If

		Me.UpdateExportButton(eTypeExportFichier.Tableur, vteFrmExp)

	End Sub

	Private Sub LoadLicences()

		' The data set is fetched and _dataView is taken from Liste_Affichage before the grid is
		' built and refreshed. Row 0 is selected only when a row exists, so an empty list leaves
		' nothing selected.
		Call Me.RefreshControls()

		Me.LicenceData = Me._licenceController.getDataSetLicence()

		Me._dataView = Me.LicenceData.Liste_Affichage.DefaultView

		Call Me.BuildGridColumns()

		Me.RefreshGrid()

		If Me.ResultsGrid.Rows.Count > 0 Then

			Me.ResultsGrid.RowSelectionChange(0)

		End If

		Call Me.UpdateToolbar()

	End Sub

	Private Sub RestoreSortState()

        Dim vteCrsDGV As String

        ' SortString is saved before the reload because the view is replaced. After the grid is
        ' reconfigured and refreshed and ProcessRows has run, the string is written back, so the
        ' user's sort survives Recharger.
        vteCrsDGV = Me.ResultsGrid.SortString

        Me.LicenceData = Me._licenceController.Recharger

        Me._dataView = Me.LicenceData.Liste_Affichage.DefaultView

        Call Me.ConfigureGrid()

        Call Me.RefreshControls()

		Me.RefreshGrid()

        Call Me.ProcessRows()

        Me.ResultsGrid.SortString = vteCrsDGV

	End Sub

End Class
