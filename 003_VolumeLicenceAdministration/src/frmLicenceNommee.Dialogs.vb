Imports VLA_AppData
Imports CalreVo.Kernel
Imports CalreVo.Controls
Imports CalreVo.Kernel.Licence.ULicence

Partial Public Class frmLicenceNommee
    Inherits System.Windows.Forms.Form

#Region "Membres privés"

    'Index de colonne dans la grille des licences

#End Region '/Membres privés

#Region "Méthodes privées"

    ''' <summary>Enregistre le fichier actif de licence</summary>
    ''' <returns>True si l'action s'est terminée sans erreur, sinon False</returns>
    ''' <remarks></remarks>
    Private Function SaveLicenceFile() As Boolean

        ' Holds the user's answer when the first write fails and expired accreditations exist.
        Dim enuReponseUtilisateur As MsgBoxResult

        'Renseigner le numéro de version de l'application
        _namedLicence.Version_Application = claGlobalInfo.Version_Produit

        'Enregistrer le fichier
        If Not _licenceBag.LicenceManager.Ecrire_Fichier_Licence(_namedLicence, False) Then

            ' The first write is attempted with False. On failure, expired accreditations lead to
            ' a three-way choice; any other failure shows the error and stops.
            If _namedLicence.Existe_Accreditations_Perimees Then

                ' DefaultButton2 makes No the default answer, so pressing Enter takes the branch
                ' that rewrites the file with True.
                enuReponseUtilisateur = MsgBox(_licenceBag.Local.GetText(ResourceIds.IdRes, "tiLicenceInvalide") & vbNewLine & _licenceBag.Local.GetText(ResourceIds.IdRes, "tiQuestionLicenceInvalide"), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, Me.Text)

                Select Case enuReponseUtilisateur

                    Case MsgBoxResult.Cancel

                        ' Returning before the flags are reset leaves EstModifie and EstRemplacee
                        ' set, so ConfirmAndClose keeps the form open.
                        Return False

                    Case MsgBoxResult.Yes

                        ' Yes removes the temporary CA and the temporary users first, then retries
                        ' the same write as the first attempt.
                        _namedLicence.Supprimer_CA_Temporaire()
                        _namedLicence.Supprimer_Users_Temporaires()

                        If Not _licenceBag.LicenceManager.Ecrire_Fichier_Licence(_namedLicence, False) Then

                            MsgBox(_namedLicence.Message_Erreur, MsgBoxStyle.Critical, Me.Text)
                            Return False

                        End If

                    ' No, or any other answer except Cancel, retries the write with the second
                    ' argument set to True and keeps the temporary entries.
                    Case Else

                        If Not _licenceBag.LicenceManager.Ecrire_Fichier_Licence(_namedLicence, True) Then

                            MsgBox(_namedLicence.Message_Erreur, MsgBoxStyle.Critical, Me.Text)
                            Return False

                        End If

                End Select

            Else

                MsgBox(_namedLicence.Message_Erreur, MsgBoxStyle.Critical, Me.Text)
                ' After the error is shown, the server manager checks the write rights on the
                ' licence folder; the method still returns False.
                _licenceManagerServer.Verifier_Droits_Ecriture_Repertoire()
                Return False

            End If

        End If

        ' Both flags are cleared only after a successful write, so a later ConfirmAndClose closes
        ' without asking again.
        _licenceController.EstModifie = False
        _licenceController.EstRemplacee = False

        Return True

    End Function

    ''' <summary>Affiche l'historique des connexions</summary>
    ''' <param name="intRowIndex">Index de la ligne sélectionnée, -1 si aucune</param>
    ''' <remarks></remarks>
    Private Sub ShowConnectionHistory(ByVal intRowIndex As Integer)

        Dim frmHistoriqueConnexions As frmHistoriqueConnexions
        ' Stays Nothing when no row is given or the controller returns no user; empty machine and
        ' account names are then passed on.
        Dim clsUser As claXMLServeurLNUser = Nothing
        Dim objId As Object
        Dim strMachine As String
        Dim strCompte As String

        strMachine = ""
        strCompte = ""

        If intRowIndex > -1 Then

            ' The identifier column value is converted with CInt and used to look up the user in
            ' the controller.
            objId = Me.ResultsGrid.Rows(intRowIndex).Cells(_identifierColumn).Value
            clsUser = Me._licenceController.Licence(CInt(objId))

        End If

        If clsUser Is Nothing Then

            strMachine = ""
            strCompte = ""

        Else

            strMachine = clsUser.MachineName
            strCompte = clsUser.WindowsName

        End If

        frmHistoriqueConnexions = New frmHistoriqueConnexions

        ' The last argument tells the history form whether the controller lists at least one
        ' server.
        frmHistoriqueConnexions.Formulaire_Charger(Me._licenceBag, Me._namedLicence, strMachine, strCompte, Me._licenceController.List_Servers.Count > 0)

        frmHistoriqueConnexions.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is released
        ' explicitly here.
        frmHistoriqueConnexions.Dispose()

    End Sub

    ''' <summary>Demande l'enregistrement de la licence
    ''' si elle a été modifiée ou remplacée,
    ''' puis ferme le formulaire.</summary>
    ''' <remarks></remarks>
    Private Sub ConfirmAndClose()

        ' A prompt is shown only if the licence was modified or replaced; otherwise the form
        ' closes silently with OK.
        If Me._licenceController.EstModifie _
            OrElse Me._licenceController.EstRemplacee Then

            Dim strMsg As String
            Dim enuReponseUtilisateur As MsgBoxResult

            ' When both flags are set, the replacement message is the one shown.
            If Me._licenceController.EstRemplacee Then

                strMsg = Me._licenceBag.Local.GetText(ResourceIds.IdRes, "tiMsgControleurModifie")
                strMsg = strMsg & vbNewLine & vbNewLine & Me._licenceBag.Local.GetText(ResourceIds.IdRes, "tiMsgLicenceRemplacee")
                strMsg = strMsg & vbNewLine & vbNewLine & Me._licenceBag.Local.GetText(ResourceIds.IdRes, "tiMsgFichierEnregistreAvant")

            Else

                strMsg = Me._licenceBag.Local.GetText(ResourceIds.IdRes, "tiMsgDemandeEnregistrement")
                strMsg = strMsg & vbNewLine & vbNewLine & Me._licenceBag.Local.GetText(ResourceIds.IdRes, "tiMsgEnregistrerModifications")

            End If

            ' No is the default button, so pressing Enter closes without saving.
            enuReponseUtilisateur = MsgBox(strMsg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, Me.Text)

            Select Case enuReponseUtilisateur

                Case MsgBoxResult.Yes

                    'Sauvegardé sans erreur
                    If Me.SaveLicenceFile() Then

                        ' The form closes only when the save succeeds. A failed or cancelled save
                        ' leaves it open with the flags still set.
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()

                    End If

                ' Cancel keeps the form open and the pending changes in memory.
                Case MsgBoxResult.Cancel
                    'Annuler ... rien ne se passe
                Case Else

                    'Ne pas sauvegarder => Fermer
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    ' Closing without saving still returns OK to the caller.
                    Me.Close()

            End Select

        Else

            'Le fichier n'a pas été modifié : on ferme sans prévenir
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        End If

    End Sub

    ''' <summary>Afficher les options de la licence</summary>
    ''' <remarks></remarks>
    Private Sub ShowOptions()

        Dim frmOptionsLicenceNommee As frmOptionsLicenceNommee

        ' The options form receives the controller's current settings, and they are copied back
        ' only when the user confirms with OK.
        frmOptionsLicenceNommee = New frmOptionsLicenceNommee(_licenceBag)

        frmOptionsLicenceNommee.Licence = Me._namedLicence
        frmOptionsLicenceNommee.Selectionner_Toutes_Options = Me._licenceController.Selectionner_Toutes_Options
        frmOptionsLicenceNommee.Site_Par_Defaut = Me._licenceController.Site_Par_Defaut
        frmOptionsLicenceNommee.Formulaire_Configurer()

        If frmOptionsLicenceNommee.ShowDialog(Me) = DialogResult.OK Then

            'récupérer les informations
            Me._licenceController.Selectionner_Toutes_Options = frmOptionsLicenceNommee.Selectionner_Toutes_Options
            Me._licenceController.Site_Par_Defaut = frmOptionsLicenceNommee.Site_Par_Defaut

        End If

        'Libérer les ressources
        frmOptionsLicenceNommee.Dispose()
        frmOptionsLicenceNommee = Nothing

    End Sub

    ''' <summary>Vérifie le mot de passe du mode VSW ou désactive ce mode</summary>
    ''' <remarks></remarks>
    Private Sub CheckVswPassword()

        Dim frmAbout As frmPasswordCheckvsw
        Dim strMsg As String

        ' Acts as a toggle. When VSW mode is off, the password form is shown; when it is on, it is
        ' switched off directly with no password.
        If Not Me._licenceController.ModeVSW Then

            frmAbout = New frmPasswordCheckvsw(_licenceBag, Me._licenceController)

            If frmAbout.ShowDialog(Me) = DialogResult.OK Then

                ' The error appears only when the password form returns OK with invalid access;
                ' cancelling it shows nothing.
                If Not frmAbout.Acces_Valide Then

                    strMsg = _licenceBag.Local.GetText(ResourceIds.IdRes, "tiMessageStrict")

                    MessageBox.Show(Me, _licenceBag.Local.GetText(ResourceIds.IdRes, "tiMessageDesactivationSurveillance"), strMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If

            End If

        Else

            Me._licenceController.DesActiveModeVSW()

        End If

        ' Controls are refreshed in every branch, so the toolbar matches the new VSW state.
        Me.RefreshControls()

    End Sub

    ''' <summary>Affiche la fiche de saisie d'une nouvelle licence</summary>
    ''' <param name="e_Index">Index de la ligne sélectionnée</param>
    ''' <remarks></remarks>
    Private Sub EditLicenceDetail(ByVal e_Index As Integer)

        Dim frmDetailLicenceNommee As frmDetailLicenceNommee
        Dim strTriEnCours As String
        ' Becomes False only when no row is selected and the controller has neither a permanent
        ' nor a temporary licence; the form is then never shown.
        Dim blnTypeConnu As Boolean = True

        frmDetailLicenceNommee = New frmDetailLicenceNommee(_licenceBag, Me._licenceController)

        ' With a row selected, the type is copied from that row. A row flagged out-of-quota also
        ' gets Temporaire or Permanent set, but Valider gives out-of-quota precedence.
        If e_Index >= 0 Then

            'Déduire les informations à partir de la ligne sélectionnée
            If CBool(Me.ResultsGrid.Rows(e_Index).Cells(_temporaryColumn).Value) Then

                frmDetailLicenceNommee.Temporaire = True

            ElseIf CBool(Not Me.ResultsGrid.Rows(e_Index).Cells(_temporaryColumn).Value) Then

                frmDetailLicenceNommee.Permanent = True

            End If

            If CBool(Me.ResultsGrid.Rows(e_Index).Cells(_outOfQuotaColumn).Value) Then

                frmDetailLicenceNommee.Hors_Contingent = True

            End If

        Else

            ' With no row selected, permanent is preferred over temporary. Hors_Contingent is
            ' never set on this path.
            If Me._licenceController.ExisteLicencePermanente() Then

                frmDetailLicenceNommee.Permanent = True

            ElseIf Me._licenceController.ExisteLicenceTemporaire() Then

                frmDetailLicenceNommee.Temporaire = True

            Else

                blnTypeConnu = False

            End If

        End If

        If blnTypeConnu Then

            ' Always add mode with -1, whatever row was used to choose the type.
            frmDetailLicenceNommee.Configurer_Formulaire(eModeSaisie.Ajout, Me._namedLicence, -1)

            'demande d'affichage.
            If frmDetailLicenceNommee.ShowDialog(Me) = DialogResult.OK Then

                ' The sort string is saved before RefreshGrid and restored after it, so the user's
                ' sort order survives the reload.
                strTriEnCours = Me.ResultsGrid.SortString

                'Actualiser l'affichage
                Me.RefreshGrid()
                Me.UpdateToolbar()
                Me.RefreshControls()

                Me.ResultsGrid.SortString = strTriEnCours

            End If

        End If

        'Libérer les ressources
        frmDetailLicenceNommee.Dispose()
        frmDetailLicenceNommee = Nothing

        ' ProcessRows runs even when the form was cancelled or never shown.
        Me.ProcessRows()

    End Sub


    ''' <summary>Modifier les détails de la licence</summary>
    ''' <param name="intRowIndex">Index de la ligne sélectionnée</param>
    ''' <remarks></remarks>
    Private Sub EditSelectedLicence(ByVal intRowIndex As Integer)

        Dim frmDetailLicenceNommee As frmDetailLicenceNommee
        Dim strTriEnCours As String

        frmDetailLicenceNommee = New frmDetailLicenceNommee(_licenceBag, Me._licenceController)

        If CBool(Me.ResultsGrid.Rows(intRowIndex).Cells(_temporaryColumn).Value) Then

            frmDetailLicenceNommee.Temporaire = True

        ElseIf CBool(Not Me.ResultsGrid.Rows(intRowIndex).Cells(_temporaryColumn).Value) Then

            frmDetailLicenceNommee.Permanent = True

        End If

        If CBool(Me.ResultsGrid.Rows(intRowIndex).Cells(_outOfQuotaColumn).Value) Then

            frmDetailLicenceNommee.Hors_Contingent = True

        End If

        ' Out-of-quota rows open in read-only Edition only outside VSW mode. For example, an
        ' out-of-quota row with ModeVSW=True opens in EditionService and can be changed.
        If CBool(Me.ResultsGrid.Rows(intRowIndex).Cells(_outOfQuotaColumn).Value) = True AndAlso Me._licenceController.ModeVSW = False Then

            ' The ID column value becomes the detail form's NumOrdre, which it uses to fetch the
            ' user from the controller.
            frmDetailLicenceNommee.Configurer_Formulaire(eModeSaisie.Edition, Me._namedLicence, CInt(Me.ResultsGrid.Rows(intRowIndex).Cells(_idColumn).Value))

        Else

            frmDetailLicenceNommee.Configurer_Formulaire(eModeSaisie.EditionService, Me._namedLicence, CInt(Me.ResultsGrid.Rows(intRowIndex).Cells(_idColumn).Value))

        End If

        'afficher la fiche
        If frmDetailLicenceNommee.ShowDialog(Me) = DialogResult.OK Then

            'Sauvegarder le tri
            strTriEnCours = Me.ResultsGrid.SortString

            'Actualiser l'affichage pour
            'prendre en compte les nouvelles données
            Me.RefreshGrid()

            'Rétablir le tri
            Me.ResultsGrid.SortString = strTriEnCours

        End If

        'Libérer les ressources
        frmDetailLicenceNommee.Dispose()
        frmDetailLicenceNommee = Nothing

    End Sub

#End Region '/Méthodes privées

End Class
