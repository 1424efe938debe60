''' <summary>Choix du répertoire par défaut des fichiers de licence de tous les produits</summary>
Public Class frmConfig

    ''' <summary>
    ''' Supplies both the user settings that hold the licence folder and the localisation object;
    ''' the form keeps it for its whole lifetime.
    ''' </summary>
    Private _bag As ContextBag
    Private _localisation As CalreVo.Kernel.ClaLocalisation

    Public Sub New(ByVal p_Bag As ContextBag)
        MyBase.New()

        InitializeComponent()

        _bag = p_Bag
        _localisation = _bag.Local
    End Sub

    ''' <summary>Affiche le répertoire des licences de l'utilisateur (seul le mode Modifier est utilisé)</summary>
    Public Sub Formulaire_Configurer(ByVal p_ModeSaisie As eModeSaisie, ByVal p_Erreur_Demarrage As Boolean)
        Me.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Config.Text", "Configuration")
        PathTextBox.LabelText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lblRepertoireLicences", "Répertoires des Fichiers de Licence") & " : "
        btn_OK.Text = _localisation.GetText(ResourceIds.IdRes, "BTN_OK", "OK")
        btn_Annuler.Text = _localisation.GetText(ResourceIds.IdRes, "BTN_Annuler", "Annuler")

        ' The current folder is read from the user's global settings. p_ModeSaisie is not read
        ' here, so every mode shows the same editable path.
        PathTextBox.BoxText = _bag.UserGlobalSettings.Repertoire_Licence

        ' The label is cleared before the test, so the startup error shows only when
        ' p_Erreur_Demarrage is True.
        ErrorLabel.Text = ""
        If p_Erreur_Demarrage Then
            ErrorLabel.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.TestConvertToUNC.RepTrouve", "Répertoire non trouvé")
        End If
    End Sub

    'clic sur le bouton de répertoire
    Private Sub OnFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PathTextBox.RightButtonClick
        Dim lFolderBrowserDialog As New FolderBrowserDialog

        With lFolderBrowserDialog
            ' The browser opens on the path currently typed, and its selection is copied back only
            ' on OK, so Cancel leaves the text unchanged.
            .SelectedPath = PathTextBox.BoxText
            .Description = _localisation.GetText(ResourceIds.IdRes, "FolderBrowserDialog_Chemins_Licences", "Sélectionner un répertoire destination")
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                PathTextBox.BoxText = .SelectedPath
            End If
        End With
    End Sub

    ''' <summary>Enregistre le répertoire et le fait charger par la fenêtre principale</summary>
    Private Sub OnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_OK.Click
        ' The typed text is saved as it stands; nothing here checks that the folder exists.
        _bag.UserGlobalSettings.Save_Repertoire(PathTextBox.BoxText)

        ' The main window reloads its configuration only when its single instance exists;
        ' otherwise the folder is just saved.
        If frmMain.UniqueInstance IsNot Nothing Then
            frmMain.UniqueInstance.Formulaire_Configurer()
        End If

        Me.Close()
    End Sub

    Private Sub OnAnnuler_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Annuler.Click
        Me.Close()
    End Sub

End Class
