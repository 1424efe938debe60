Imports CalreVo.Kernel

Partial Public Class frmCleActivationLN
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shows keys that are already stored. Each CA string is split on "-" and needs ten groups,
    ''' otherwise its boxes are left untouched. Auto-tab is suspended while filling. The second
    ''' group is filled only for two-part licences and cleared otherwise. The status text follows:
    ''' options, then, for loaded keys only, the recoverable-key value and the last-contact line.
    ''' </summary>
    Private Sub DisplayKeys()

        _autoTabSuspended = True

        Dim CA1() As String = _activationKey.CA.Split("-")
        If UBound(CA1, 1) >= 9 Then
            KeyPart5TextBox.Text = CA1(0)
            KeyTextBox.Text = CA1(1)
            KeyPart10TextBox.Text = CA1(2)
            KeyPart9TextBox.Text = CA1(3)
            KeyPart8TextBox.Text = CA1(4)
            KeyPart7TextBox.Text = CA1(5)
            KeyPart1TextBox.Text = CA1(6)
            KeyPart6TextBox.Text = CA1(7)
            KeyPart4TextBox.Text = CA1(8)
            KeyPart3TextBox.Text = CA1(9)
        End If

        'On ne saisit des clés 2 que dans le cas ou la licence possède 2 parties
        If _licence.LIC_NbParties = 2 Then
            Dim CA2() As String = _activationKey2.CA.Split("-")
            If UBound(CA2, 1) >= 9 Then
                KeyPart4Box.Text = CA2(0)
                KeyPart10Box.Text = CA2(1)
                KeyPart9Box.Text = CA2(2)
                KeyPart8Box.Text = CA2(3)
                KeyPart7Box.Text = CA2(4)
                KeyPart6Box.Text = CA2(5)
                KeyPart1Box.Text = CA2(6)
                KeyPart5Box.Text = CA2(7)
                KeyPart3Box.Text = CA2(8)
                KeyPart2Box.Text = CA2(9)
            End If
        Else
            ClearSecondGroup()
        End If

        _autoTabSuspended = False

        KeyPart2TextBox.Text = _activationKey.Description
        StatusLabel2.Text = GetOptionsText()
        KeyPart3Label.Text = ""

        If _activationKey.Chargee Then
            If _activationKey.LIC_CRCE <> "" Then
                KeyPart3Label.Text &= _localisation.GetText(0, "FM7_Label7", "Valeur de Clé Récupérable : ", New String() {_activationKey.LIC_CRCE}) & " " & vbNewLine
            End If

            If _activationKey.Temporaire Then
                ' Temporary keys show their DL_Date as a short date. Permanent keys get a
                ' different localised line with no arguments.
                KeyPart3Label.Text &= _localisation.GetText(0, "FM7_Label_DDL", "Date de dernier contact : {0}", New String() {_activationKey.DL_Date.ToShortDateString()}) & vbNewLine
            Else
                KeyPart3Label.Text &= _localisation.GetText(0, "FM7_LabelDDL", "", New String() {}) & vbNewLine
            End If
        End If

        'Traitement les erreurs des clés d'activations.
        If _activationKey.Message_Erreur.Length > 0 Then
            KeyPart3Label.Text &= _activationKey.Message_Erreur
            ' An error on the first key ends the display here, so an error on the second key is
            ' shown only when the first has none.
            Exit Sub
        End If

        If _activationKey2.Message_Erreur.Length > 0 Then
            KeyPart3Label.Text &= _activationKey2.Message_Erreur & vbCrLf & " " & _localisation.GetText(0, "FM7_LabelModifier", "texte à modifier", New String() {2}) & " "
        End If
    End Sub

    ''' <summary>
    ''' Declares the first key from the ten boxes and updates the form from the result. LIC_VL and
    ''' the presence of permanent and temporary keys are captured before the call so the message
    ''' further down can detect a change. Nothing runs unless _flag1 is set.
    ''' </summary>
    Private Sub SubmitActivation()

        Dim IDP As String
        Dim Produit As dsLicencesNommees.Lic_ProduitRow
        Dim VLCOJE_Actuelle As Integer
        Dim Existe_CA_Permanente As Boolean
        Dim Existe_CA_Temporaire As Boolean

        VLCOJE_Actuelle = _licence.LIC_VL
        Existe_CA_Permanente = _licence.Existe_CA_Permanente()
        Existe_CA_Temporaire = _licence.Existe_CA_Temporaire()

        If _flag1 Then
            ' New licences have LIC_IL and LIC_NC reset to 0 before the key is declared against
            ' them.
            If _licence.Nouvelle Then
                _licence.LIC_IL = 0
                _licence.LIC_NC = 0
            End If

            _keyText = KeyPart5TextBox.Text & KeyTextBox.Text & KeyPart10TextBox.Text & KeyPart9TextBox.Text & KeyPart8TextBox.Text & KeyPart7TextBox.Text & KeyPart1TextBox.Text & KeyPart6TextBox.Text & KeyPart4TextBox.Text & KeyPart3TextBox.Text

            _activationKey = _licenceManager.Declarer_CA(_licence, _keyText, 1)
            ' Setting _flag3 lets VerifyPrimaryKey declare the key again on later edits.
            _flag3 = True

            If _activationKey.Valide Then
                ' When a second named licence is present, a valid key must also match its LIC_IL
                ' and LIC_NC. If not, confirmation is disabled and focus returns to the first box.
                If _namedLicence2 IsNot Nothing Then
                    If Not LicencesMatch() Then
                        CancelButton.Enabled = False
                        KeyPart5TextBox.Focus()
                        Exit Sub
                    End If
                End If
            End If

            If _activationKey.Valide Then
                StatusLabel2.Text = GetOptionsText()
                KeyPart3Label.Text = ""

                ' The product is looked up by a key built from the declared key's LIC_IL and
                ' LIC_VL. If no product is found, the product label and DescriptionBox are left as
                ' they were.
                IDP = ClaLicenceManagerRoot.Construire_Cle_Produit(_activationKey.LIC_IL, _activationKey.LIC_VL)
                Produit = _licenceManager.dsLicences.Lic_Produit.FindByCle_Produit(IDP)

                If Produit IsNot Nothing Then
                    KeyPart5Label.Text = Produit.Nom_Produit & "" & _localisation.GetText(ResourceIds.IdRes, "", "", New String() {}) & "" & _licence.LIC_NC
                    If String.IsNullOrWhiteSpace(DescriptionBox.Text) Then
                        DescriptionBox.Text = _localisation.GetText(0, "", "", New String() {Produit.Nom_Produit})
                    End If
                End If

                ' The information box appears only when LIC_VL changed and the licence has lost a
                ' kind of key it had before. Example: the licence held a permanent key, a
                ' temporary key with a different LIC_VL is entered, and Existe_CA_Permanente now
                ' returns False.
                If _licence.LIC_VL <> VLCOJE_Actuelle Then
                    If _activationKey.Temporaire Then
                        If Not _licence.Existe_CA_Permanente() Then
                            If Existe_CA_Permanente Then
                                MsgBox(_localisation.GetText(0, "FM7_LabelInfo", "", New String() {}) & vbCrLf & vbCrLf & _localisation.GetText(0, "FM7_LabelInfo2", "", New String() {}), MsgBoxStyle.Information, Text)
                            End If
                        End If
                    Else
                        If Not _licence.Existe_CA_Temporaire() Then
                            If Existe_CA_Temporaire Then
                                MsgBox(_localisation.GetText(0, "FM7_LabelInfo2", "", New String() {}) & vbCrLf & vbCrLf & _localisation.GetText(0, "FM7_LabelInfo2", "", New String() {}), MsgBoxStyle.Information, Text)
                            End If
                        End If
                    End If
                End If

                If _licence.LIC_NbParties = 1 Then
                    CancelButton.Enabled = True
                    KeyPart2TextBox.Focus()
                    SetButtonsState(False, False)
                Else
                    SetButtonsState(True, True)
                    KeyPart4Box.Focus()
                End If
                Exit Sub
            End If

            ' The key text is kept in _emptyValue only when the failed declaration carries no
            ' error code.
            If _activationKey.Code_Erreur = "" Then
                _emptyValue = _activationKey.CA
            End If

            ' The failure path resets the product label to _applicationText, clears the options
            ' text, shows the error, disables confirmation and hides the second group.
            KeyPart5Label.Text = _applicationText
            StatusLabel2.Text = ""
            KeyPart3Label.Text = _activationKey.Message_Erreur
            CancelButton.Enabled = False
            KeyPart5TextBox.Focus()
            SetButtonsState(False, False)
        End If
    End Sub

    Private Sub SubmitSecondKey()

        If _flag1 Then
            _activationCode = KeyPart4Box.Text & KeyPart10Box.Text & KeyPart9Box.Text & KeyPart8Box.Text & KeyPart7Box.Text & KeyPart6Box.Text & KeyPart1Box.Text & KeyPart5Box.Text & KeyPart3Box.Text & KeyPart2Box.Text

            ' Initialiser_Nouvelle_Licence is called on the licence manager before part 2 is
            ' declared, each time the second key is submitted.
            _licenceManager.Initialiser_Nouvelle_Licence()
            _activationKey2 = _licenceManager.Declarer_CA(_licence, _activationCode, 2)
            ' Setting _flag4 lets VerifySecondaryKey declare part 2 again on later edits.
            _flag4 = True

            If _activationKey2.Valide Then
                StatusLabel2.Text = GetOptionsText()
                KeyPart3Label.Text = ""
                CancelButton.Enabled = True
                KeyPart2TextBox.Focus()
                Exit Sub
            End If

            StatusLabel2.Text = ""
            KeyPart3Label.Text = _activationKey2.Message_Erreur & "" & _localisation.GetText(0, "", "", New String() {2}) & ""
            CancelButton.Enabled = False
            KeyPart4Box.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Final check on confirmation. Both key groups are read back from the boxes and declared
    ''' again, new licences are first reset as in SubmitActivation, and LicencesMatch applies when
    ''' there is a second named licence. For two parts, both keys must be valid and agree through
    ''' ActivationsEqual. Only then are descriptions stored, the keys added and, for a new licence,
    ''' the licence file written.
    ''' </summary>
    Private Function ValidateLicence() As Boolean

        Dim Valide As Boolean = False

        _keyText = KeyPart5TextBox.Text & KeyTextBox.Text & KeyPart10TextBox.Text & KeyPart9TextBox.Text & KeyPart8TextBox.Text & KeyPart7TextBox.Text & KeyPart1TextBox.Text & KeyPart6TextBox.Text & KeyPart4TextBox.Text & KeyPart3TextBox.Text
        _activationCode = KeyPart4Box.Text & KeyPart10Box.Text & KeyPart9Box.Text & KeyPart8Box.Text & KeyPart7Box.Text & KeyPart6Box.Text & KeyPart1Box.Text & KeyPart5Box.Text & KeyPart3Box.Text & KeyPart2Box.Text

        If _licence.Nouvelle Then
            _licence.LIC_IL = 0
            _licence.LIC_NC = 0
        End If

        _activationKey = _licenceManager.Declarer_CA(_licence, _keyText, 1)

        If _activationKey.Valide Then
            If _namedLicence2 IsNot Nothing Then
                If Not LicencesMatch() Then
                    Return False
                End If
            End If

            If _licence.LIC_NbParties = 1 Then
                Valide = True
            Else
                _activationKey2 = _licenceManager.Declarer_CA(_licence, _activationCode, 2)
                If _activationKey2.Valide Then
                    Valide = ActivationsEqual()
                Else
                    ' Error prefixes receive the part number (1 or 2) as their argument, so the
                    ' message names which key failed.
                    KeyPart3Label.Text = _localisation.GetText(0, "", "", New String() {2}) & "" & _activationKey2.Message_Erreur
                End If
            End If
        Else
            KeyPart3Label.Text = _localisation.GetText(0, "", "", New String() {1}) & "" & _activationKey.Message_Erreur
        End If

        If Not Valide Then
            Return False
        End If

        ' Only a new licence takes its description from DescriptionBox. Every added key takes its
        ' own description from KeyPart2TextBox.
        If _licence.Nouvelle Then
            _licence.Description = DescriptionBox.Text
        End If
        _activationKey.Description = KeyPart2TextBox.Text

        _licence.Ajouter_CA(_activationKey)
        If _licence.LIC_NbParties = 2 Then
            _licence.Ajouter_CA(_activationKey2)
        End If

        If _licence.Nouvelle Then
            _licence.Version_Application = claGlobalInfo.Version_Produit
            ' Only new licences are written here. On failure, the licence's error is shown in the
            ' label and in a message box, confirmation is disabled and the folder's write rights
            ' are checked before returning False.
            If Not _licenceManager.Ecrire_Fichier_Licence(_licence, False) Then
                KeyPart3Label.Text = _licence.Message_Erreur & "" & _localisation.GetText(0, "", "", New String() {})
                MsgBox(KeyPart3Label.Text, MsgBoxStyle.Critical, Text)
                CancelButton.Enabled = False
                _licenceManager.Verifier_Droits_Ecriture_Repertoire()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Compares only LIC_IL and LIC_NC between the declared first key and _namedLicence2, writing a
    ''' localised message at the first mismatch; LIC_VL is not compared.
    ''' </summary>
    Private Function LicencesMatch() As Boolean

        If _activationKey.LIC_IL <> _namedLicence2.LIC_IL Then
            KeyPart3Label.Text = _localisation.GetText(0, "", "", New String() {})
            Return False
        End If

        If _activationKey.LIC_NC <> _namedLicence2.LIC_NC Then
            KeyPart3Label.Text = _localisation.GetText(0, "", "", New String() {})
            Return False
        End If

        Return True
    End Function

End Class
