' Partial form code that keeps a named-licence administration window in step with its licence
' controller and runs the dialogs that change that licence. RefreshControls reads the controller's
' validity, mode, protection, server list and permanent and temporary seat counts to set buttons,
' counters, colours and expiry warnings, then calls UpdateToolbar, which enables toolbar items
' from the same counts and the grid selection. The action methods open modal dialogs on the shared
' _namedLicence, _licenceController and _licenceBag fields, mark the controller modified when the
' licence changed, and call RestoreSortState. Replacing a licence reloads the licence file and
' builds a new controller, so any reference kept to the previous licence or controller no longer
' matches the form.
Imports CalreVo.Kernel

Partial Public Class frmLicenceNommee
	Inherits System.Windows.Forms.Form

	'====================================================================================================================
	' PROPRIETES
	'____________________________________________________________________________________________________________________


	'====================================================================================================================
	' METHODES PRIVEES
	'____________________________________________________________________________________________________________________
	Private Sub RefreshControls()

		' Holds the time until expiry in one branch and the time since expiry in the other.
		Dim dbl_TimeSpan_Avant As TimeSpan
		Dim int_Nombre_Jours As Integer
		' Set only when the temporary licence has already expired; it later forces the temporary
		' counter red as soon as any seat is taken.
		Dim isExpired As Boolean = False

		' Editing controls follow controller validity; print, report and refresh are governed
		' separately by whether a file is loaded.
		If Not _licenceController.EstValide Then
			RemoveButton.Enabled = False
			CancelButton.Enabled = False
			AddButton.Enabled = False
			DeleteButton.Enabled = False
			ResultsGrid.Enabled = False
		Else
			RemoveButton.Enabled = True
			CancelButton.Enabled = True
			AddButton.Enabled = True
			DeleteButton.Enabled = True
			ResultsGrid.Enabled = True
		End If

		If _namedLicence.Fichier_charge Then
			PrintButton.Enabled = True
		Else
			PrintButton.Enabled = False
		End If

		' Date.MinValue is treated as no connection journal start date, so report and refresh also
		' need a recorded date.
		If _namedLicence.Fichier_charge AndAlso _licenceController.Date_Debut_Journal_Connexions > Date.MinValue Then
			ReportButton.Enabled = True
			RefreshToolButton.Enabled = True
		Else
			ReportButton.Enabled = False
			RefreshToolButton.Enabled = False
		End If

		If _licenceController.ModeVSW Then
			StatusLabel.Visible = True
			StatusLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 62074), StringDecryptor.Decrypt("", 57456))
			EditButton.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 57493), StringDecryptor.Decrypt("", 57512))
			ValidateButton.Visible = True
		Else
			StatusLabel.Visible = False
			EditButton.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 62733), StringDecryptor.Decrypt("", 58082))
			ValidateButton.Visible = False
		End If

		If _licenceController.EstProtege Then
			AddButton.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 60659), StringDecryptor.Decrypt("", 57803))
			AddButton.Image = My.Resources.Images.BitmapResource1
		Else
			AddButton.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 59492), StringDecryptor.Decrypt("", 58858))
			AddButton.Image = My.Resources.Images.BitmapResource2
		End If

		CustomerTextBox.Value = _licenceController.Numero_Configuration
		LicenceNameTextBox.Value = _licenceController.Nom_Configuration
		NumberTextBox.Value = _licenceController.Statut_Configuration
		' Cleared so that the prefix and suffix wrapping applied in the temporary-licence block
		' starts from empty text when no warning is chosen.
		TitleLabel.Text = ""

		' The server list is shown after localized text and a separator; with no servers the label
		' is hidden.
		If _licenceController.List_Servers.Count <> 0 Then
			InfoLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 59312), StringDecryptor.Decrypt("", 60277)) & StringDecryptor.Decrypt("", 60359) & _licenceController.Get_List_Servers_ToString()
			InfoLabel.Visible = True
		Else
			InfoLabel.Visible = False
		End If

		If _licenceController.ExisteLicencePermanente() Then
			DateTextBox.Visible = True
			' Shows taken seats, a separator, then available permanent lines, for example 3 taken
			' of 5.
			DateTextBox.Value = _licenceController.getNombreLicencesPermanentePrises() & StringDecryptor.Decrypt("", 63390) & _licenceController.getNombreLignesPermanentes()
		Else
			DateTextBox.Visible = False
		End If

		' Red only when taken exceeds available, e.g. 6 against 5; 5 against 5 stays normal. This
		' test runs even when the box is hidden.
		If _licenceController.getNombreLicencesPermanentePrises() > _licenceController.getNombreLignesPermanentes() Then
			DateTextBox.BoxRoBackColor = Color.Red
			DateTextBox.BoxRoForeColor = Color.White
		Else
			DateTextBox.BoxRoBackColor = Color.LemonChiffon
			DateTextBox.BoxRoForeColor = Color.Black
		End If

		If _licenceController.ExisteLicenceTemporaire() Then
			QuantityTextBox.Visible = True
			ProductTextBox.Visible = True
			' The displayed total comes from getNombreLignesTemporairesMemePerimee, while the
			' colour test further down compares against getNombreLignesTemporaires.
			QuantityTextBox.Value = _licenceController.getNombreLicencesTemporairePrises() & StringDecryptor.Decrypt("", 63390) & _licenceController.getNombreLignesTemporairesMemePerimee()
			ProductTextBox.Value = _licenceController.DateExpirationLicenceTemporaire.ToShortDateString()

			' Warning window is one month from now: with today 10 March, an expiry on 5 April
			' warns, one on 20 April keeps normal colours.
			If _licenceController.DateExpirationLicenceTemporaire <= Date.Now.AddMonths(1) Then

				' An expiry exactly equal to Now falls into the expired branch.
				If _licenceController.DateExpirationLicenceTemporaire > Date.Now Then
					ProductTextBox.BoxRoBackColor = Color.Orange
					ProductTextBox.BoxRoForeColor = Color.Black
					TitleLabel.Visible = True
					ProductTextBox.LabelText = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 57626), StringDecryptor.Decrypt("", 58208))

					' Counted from Today at midnight and truncated by Days: expiry later today
					' gives 0, expiry tomorrow at 15:00 gives 1, so each picks its own text.
					dbl_TimeSpan_Avant = _licenceController.DateExpirationLicenceTemporaire.Subtract(Today)
					Dim int_Jours_Restants As Integer = dbl_TimeSpan_Avant.Days

					If int_Jours_Restants = 0 Then
						TitleLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 61163), StringDecryptor.Decrypt("", 58025))
					ElseIf int_Jours_Restants = 1 Then
						TitleLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 60368), StringDecryptor.Decrypt("", 60984))
					Else
						' Only the general case passes the day count into the localized text.
						TitleLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 62186), StringDecryptor.Decrypt("", 58914), CStr(int_Jours_Restants))
					End If

				Else
					isExpired = True
					ProductTextBox.BoxRoBackColor = Color.Red
					ProductTextBox.BoxRoForeColor = Color.White
					TitleLabel.Visible = True
					ProductTextBox.LabelText = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 57705), StringDecryptor.Decrypt("", 57592))

					' Measured from Now, so Days truncates: expired 30 hours ago gives 1, expired
					' 10 hours ago gives 0 and uses the general text with 0.
					dbl_TimeSpan_Avant = Date.Now.Subtract(_licenceController.DateExpirationLicenceTemporaire)
					int_Nombre_Jours = dbl_TimeSpan_Avant.Days

					If int_Nombre_Jours = 1 Then
						TitleLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 57361), StringDecryptor.Decrypt("", 63069))
					Else
						TitleLabel.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 57674), StringDecryptor.Decrypt("", 59362), CStr(int_Nombre_Jours))
					End If

				End If

			Else
				' More than a month left: normal colours and no title warning.
				ProductTextBox.BoxRoBackColor = Color.LemonChiffon
				ProductTextBox.BoxRoForeColor = Color.Black
				TitleLabel.Visible = False
			End If

			' Wrapping happens in every temporary-licence case, even when the title is hidden.
			TitleLabel.Text = StringDecryptor.Decrypt("", 60511) & TitleLabel.Text & StringDecryptor.Decrypt("", 59766)

			' Normal when seats taken fit the quota and the licence is not expired; otherwise red
			' if at least one seat is taken. E.g. expired with 0 taken stays normal, 2 taken of 1
			' turns red.
			If _licenceController.getNombreLicencesTemporairePrises() <= _licenceController.getNombreLignesTemporaires() AndAlso Not isExpired Then
				QuantityTextBox.BoxRoBackColor = Color.LemonChiffon
				QuantityTextBox.BoxRoForeColor = Color.Black
			ElseIf _licenceController.getNombreLicencesTemporairePrises() > 0 Then
				QuantityTextBox.BoxRoBackColor = Color.Red
				QuantityTextBox.BoxRoForeColor = Color.White
			Else
				QuantityTextBox.BoxRoBackColor = Color.LemonChiffon
				QuantityTextBox.BoxRoForeColor = Color.Black
			End If

		Else
			QuantityTextBox.Visible = False
			ProductTextBox.Visible = False
			TitleLabel.Visible = False
		End If

		' Window caption receives product name and version as arguments of the localized text.
		Me.Text = _licenceBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 59927), StringDecryptor.Decrypt("", 59257), _licenceController.Nom_Produit, _licenceController.Nom_Version)

		' The toolbar depends on the same controller state, so it is refreshed last.
		Call UpdateToolbar()

	End Sub

	''' <summary>
	''' On an invalid licence it disables items and returns early, leaving OptionsDropDown.Enabled
	''' and the menu items as they were.
	''' </summary>
	Private Sub UpdateToolbar()

		If _licenceController.EstValide = False Then
			ts_btn_Liste_Nouveau.Enabled = False
			ListToolButton.Enabled = False
			SaveToolButton.Enabled = False
			OptionsDropDown.Visible = False
			Exit Sub
		End If

		' Disabled only when every existing licence kind is full (taken >= lines) outside VSW
		' mode; a kind that does not exist counts as full. E.g. permanent 5 of 5 with no temporary
		' disables it, VSW mode keeps it enabled.
		If (Not _licenceController.ExisteLicencePermanente() OrElse _licenceController.getNombreLicencesPermanentePrises() >= _licenceController.getNombreLignesPermanentes()) _
			AndAlso (Not _licenceController.ExisteLicenceTemporaire() OrElse _licenceController.getNombreLicencesTemporairePrises() >= _licenceController.getNombreLignesTemporaires()) _
			AndAlso _licenceController.ModeVSW = False Then

			ts_btn_Liste_Nouveau.Enabled = False

		Else

			ts_btn_Liste_Nouveau.Enabled = True

		End If

		' Needs exactly one selected row, and the required-field check uses the current row's
		' index.
		If ResultsGrid.SelectedRows.Count = 1 Then

			If HasRequiredFields(ResultsGrid.CurrentRow.Index) Then
				ListToolButton.Enabled = True
			Else
				ListToolButton.Enabled = False
			End If

		Else
			ListToolButton.Enabled = False

		End If

		If ResultsGrid.SelectedRows.Count > 0 Then

			OptionsDropDown.Enabled = True

			' Any selected Hors_Contexte row blocks saving outside VSW mode; otherwise only the
			' current row's required fields decide, not every selected row.
			If HasSelectedRowOfType(eType.Hors_Contexte) AndAlso _licenceController.ModeVSW = False Then
				SaveToolButton.Enabled = False

			ElseIf HasRequiredFields(ResultsGrid.CurrentRow.Index) Then
				SaveToolButton.Enabled = True

			Else
				SaveToolButton.Enabled = False

			End If

		Else
			OptionsDropDown.Enabled = False
			SaveToolButton.Enabled = False

		End If

		' The options drop-down is shown only when both licence kinds exist; help needs a purely
		' temporary selection, export a purely permanent one, and mixed or Hors_Contexte
		' selections disable both.
		If _licenceController.ExisteLicencePermanente() Then
			If _licenceController.ExisteLicenceTemporaire() Then

				OptionsDropDown.Visible = True

				If HasSelectedRowOfType(eType.Temporaire) AndAlso Not HasSelectedRowOfType(eType.Permanent) AndAlso Not HasSelectedRowOfType(eType.Hors_Contexte) Then
					HelpMenuItem.Enabled = True
					ExportMenuItem.Enabled = False
				ElseIf HasSelectedRowOfType(eType.Permanent) AndAlso Not HasSelectedRowOfType(eType.Temporaire) AndAlso Not HasSelectedRowOfType(eType.Hors_Contexte) Then
					HelpMenuItem.Enabled = False
					ExportMenuItem.Enabled = True
				Else
					HelpMenuItem.Enabled = False
					ExportMenuItem.Enabled = False

				End If
			Else
				OptionsDropDown.Visible = False
			End If
		Else
			OptionsDropDown.Visible = False
		End If

	End Sub

	''' <summary>
	''' Returns True only when the dialog closes with OK; Controle_Securite is set before
	''' Formulaire_Configurer, and the dialog is disposed before returning.
	''' </summary>
	Private Function ShowPasswordDialog() As Boolean

		Dim objLicencePassword As frmPasswordLicenceNommee = New frmPasswordLicenceNommee(_licenceBag)

		Dim blnControlled As Boolean = False
		objLicencePassword.Controle_Securite = True
		objLicencePassword.Formulaire_Configurer(_licenceController)

		If objLicencePassword.ShowDialog = DialogResult.OK Then
			blnControlled = True
		End If

		objLicencePassword.Dispose()

		Return blnControlled

	End Function

	''' <summary>
	''' Without a loaded file the replacement flow runs; with one, a new key is added.
	''' </summary>
	Private Sub ActionNewOrReplaceLicence()

		If Not _namedLicence.Fichier_charge Then
			f_Action_Remplacer_Licence()
		Else
			f_Action_Nouvelle_Cle_Licence()
		End If

	End Sub

	Public Sub f_Action_Voir_Licence()

		Dim blnMode_Saisie As Boolean = True

		' Both flags are reset first so the check after the dialog reflects only changes made in
		' it.
		_namedLicence.DescriptionModifiee = False
		_namedLicence.LicenceModifiee = False

		Dim objFrmCleActivationLN As frmClesLicenceNommee = New frmClesLicenceNommee(_licenceBag, _namedLicence, blnMode_Saisie)
		objFrmCleActivationLN.Formulaire_Configurer()
		objFrmCleActivationLN.ShowDialog()
		objFrmCleActivationLN.Dispose()

		If _namedLicence.LicenceModifiee Then
			_licenceController.EstModifie = True
			RestoreSortState()
		End If

	End Sub

	Public Sub f_Action_Nouvelle_Cle_Licence()

		' Flags are not reset here, so a LicenceModifiee already True also leads to the modified
		' marking.
		Dim objFrmCleActivationLN As frmCleActivationLN = New frmCleActivationLN(_licenceBag, _namedLicence, Nothing, _licenceFolder, True)
		objFrmCleActivationLN.Formulaire_Configurer()
		objFrmCleActivationLN.ShowDialog(Me)
		objFrmCleActivationLN.Dispose()

		If _namedLicence.LicenceModifiee Then
			_licenceController.EstModifie = True
			RestoreSortState()
		End If

	End Sub

	'REMPLACER UNE CLE ACTIVATION DE LA LN
	Public Sub f_Action_Remplacer_Licence()

		Dim objNewLicence As ClaLicenceNommee = Nothing
		Dim objUsers As SortedDictionary(Of Integer, claXMLServeurLNUser) = Nothing
		' Path taken before the current licence is closed, because it is reloaded from this path
		' afterwards.
		Dim strFichierSln As String = CStr(_namedLicence.Path_SLN)

		' Users are copied before replacement so they can be put back on the reloaded licence.
		objUsers = _namedLicence.Get_Copie_Liste_Users()

		objNewLicence = _licenceBag.LicenceManager.Initialiser_Nouvelle_Licence()

		objNewLicence.Remplacement = True

		' The dialog works on the new licence and receives the current one through
		' AncienneLicence.
		Dim objFrmCleActivationLN As frmCleActivationLN = New frmCleActivationLN(_licenceBag, objNewLicence, Nothing, _localisation.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 61683), StringDecryptor.Decrypt("", 59803)), True) With {.AncienneLicence = _namedLicence}
		objFrmCleActivationLN.Formulaire_Configurer()
		objFrmCleActivationLN.ShowDialog()
		objFrmCleActivationLN.Dispose()

		' The new licence file is closed whether or not the dialog changed anything.
		objNewLicence.Fermer_Fichier_Licence()

		If objNewLicence.LicenceModifiee Then

			'CLOSE AND DISPOSE OLD LICENCE
			_namedLicence.Fermer_Fichier_Licence()
			_namedLicence = _licenceBag.LicenceManager.Charger_Fichier_Licence(strFichierSln)

			If Not _namedLicence.Fichier_charge Then
				MessageBox.Show(_namedLicence.Message_Erreur, StringDecryptor.Decrypt("", 58861), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Me.Close()
			End If

			' Copied users are reattached, then a new controller is built on the reloaded licence;
			' EstRemplacee is set only when at least one user carried over.
			_namedLicence.Dic_Users = objUsers
			_licenceController = New claControleurLicenceNommee(_licenceBag, _namedLicence)

			If _namedLicence.Dic_Users.Count > 0 Then
				_licenceController.EstRemplacee = True
			End If

			RestoreSortState()

		End If

	End Sub

	Private Sub ShowPasswordThenRefresh()

		Dim objLicencePassword As frmPasswordLicenceNommee = New frmPasswordLicenceNommee(_licenceBag)
		objLicencePassword.Formulaire_Configurer(_licenceController)

		' Any result other than None triggers a refresh; unlike ShowPasswordDialog,
		' Controle_Securite is not set.
		If objLicencePassword.ShowDialog() <> DialogResult.None Then
			RefreshControls()
		End If

		objLicencePassword.Dispose()

	End Sub

	Private Sub ShowServerDialog()

		Dim objSaisieServeur As frmSaisieServeurs = New frmSaisieServeurs(_licenceBag)
		objSaisieServeur.Formulaire_Configurer(_licenceController)

		If objSaisieServeur.ShowDialog() <> DialogResult.None Then
			RefreshControls()
		End If

		objSaisieServeur.Dispose()

	End Sub

	Private Sub EditConfigurationName()

		Dim objFormNom As frmSaisieNomConfiguration = New frmSaisieNomConfiguration(_licenceBag)

		With objFormNom

			.Nom_Configuration = _licenceController.Nom_Configuration
			.Memo_Configuration = _licenceController.Memo_Configuration

			' Only on OK: the name goes through Change_Nom_Configuration, the memo is assigned
			' directly, then controls refresh; otherwise the controller is untouched.
			If .ShowDialog(Me) = DialogResult.OK Then
				_licenceController.Change_Nom_Configuration(.Nom_Configuration)
				_licenceController.Memo_Configuration = .Memo_Configuration
				Call RefreshControls()
			End If

		End With

		objFormNom.Dispose()
		objFormNom = Nothing

	End Sub

	'====================================================================================================================
	' EVENEMENTS
	'____________________________________________________________________________________________________________________


End Class
