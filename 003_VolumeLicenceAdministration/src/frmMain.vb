' Main window of a licence administration tool. The constructor builds a shared ContextBag,
' applies the stored UI language and initialises the application, exiting the process if that
' fails. The first activation then loads the licence directory saved in user settings.
' Formulaire_Charger_Repertoire_Licences is the hub: it runs a chain of directory checks, replaces
' the bag's licence manager, binds a sorted DataView of licences to the grid, and enables or
' disables the create and modify buttons through _repertoireValide. The create and modify actions
' open dialogs on the bag and then reload the whole directory. Other actions build MAPI mails,
' open PDF guides or show an about box.
Imports VLA_AppData
Imports CalreVo.Controls

''' <summary>
''' The constructor records each new instance in _uniqueInstance, so the shared property always
''' points at the most recently built form.
''' </summary>
Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Form designer "

    ''' <summary>
    ''' Context handed to every dialog this form opens; its LicenceManager is replaced on each
    ''' directory load, so dialogs opened later always see the manager of the last load.
    ''' </summary>
    Private _bag As ContextBag

    Private _localisation As CalreVo.Kernel.ClaLocalisation
    Private _winMain As claWinMain

    Private Shared _uniqueInstance As frmMain
    ''' <summary>
    ''' Returns the last constructed form while it is not disposed; otherwise the getter reaches End
    ''' Get without a Return and Visual Basic yields Nothing.
    ''' </summary>
    Public Shared ReadOnly Property UniqueInstance() As frmMain
        Get
            If ((Not _uniqueInstance Is Nothing) AndAlso
                Not _uniqueInstance.IsDisposed) Then
                Return _uniqueInstance
            End If
        End Get
    End Property

    Private _fileSystemManager As CalreVo.Kernel.ClaFileSystemManager

#End Region

    'Liste des licences
    Protected _dv_Liste As DataView

    ''' <summary>
    ''' A single tooltip reused by LicenceGrid_LeftClick for whichever cell was clicked last; its
    ''' delays are set at the end of Formulaire_Initialiser.
    ''' </summary>
    Private _toolTip As New ToolTip

    Private _etatInitial As Boolean = False
    Private _quitterDemande As Boolean = False
    ''' <summary>
    ''' Set just before the process exits when application initialisation fails.
    ''' </summary>
    Private _arretDemande As Boolean = False
    ''' <summary>
    ''' Result of the last directory load; Action_Creer_Configuration and
    ''' Action_Modifier_Configuration do nothing while it is False.
    ''' </summary>
    Private _repertoireValide As Boolean = False
    ''' <summary>
    ''' Guards Formulaire_Configurer so it runs once, although Activated fires again each time the
    ''' window regains focus.
    ''' </summary>
    Private _formulaireConfigure As Boolean = False
    ''' <summary>
    ''' Raw text passed to the last directory load, compared case-insensitively by OnBox_Annuler to
    ''' decide whether a new load is needed.
    ''' </summary>
    Private _repertoireCourant As String = ""
    ''' <summary>
    ''' Together with _numeroLicenceCourant, the key of the row memorised before a modification so
    ''' it can be reselected after the reload; -1 means no row.
    ''' </summary>
    Private _idProduitCourant As Integer = -1
    Private _numeroLicenceCourant As Integer = -1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _uniqueInstance = Me
        ' _winMain must exist before the handler is registered, because AddressOf binds
        ' OnApplicationError to this particular instance; unhandled UI-thread exceptions are then
        ' routed to it.
        _winMain = New claWinMain
        _fileSystemManager = New CalreVo.Kernel.ClaFileSystemManager
        AddHandler System.Windows.Forms.Application.ThreadException, New Threading.ThreadExceptionEventHandler(AddressOf _winMain.OnApplicationError)

        ' Runs inside the constructor, before the form is shown; reading the licence directory is
        ' deferred to the first Activated or Shown event.
        Me.Formulaire_Initialiser()
    End Sub

    ''' <summary>
    ''' Handles both Activated and Shown; whichever fires first performs the one-time configuration.
    ''' </summary>
    Private Sub frmMain_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.Shown
        If Not _formulaireConfigure Then
            Me.Formulaire_Configurer()
            _formulaireConfigure = True
        End If
    End Sub

    Public Sub Formulaire_Initialiser()

        _bag = New ContextBag()

        ' Order matters: the localisation comes from the new bag, the language is read, and the
        ' thread UI culture is set before the settings load for that language and before any
        ' caption is fetched.
        _localisation = _bag.Local
        _bag.Progression.Formulaire_Principal = Me
        _localisation.ReadLanguage()
        System.Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(_localisation.Language)
        _bag.UserGlobalSettings.Load(_localisation.Language)

        ' On failure the flag is set and Environment.Exit(0) ends the process at once, so no
        ' caption, tooltip or grid setup runs.
        If Not _winMain.Initialiser_Application(_bag) Then
            _arretDemande = True

            System.Environment.Exit(0)
        End If

        ' Captions are set only now, once the language and culture are known.
        Me.Formulaire_Initialiser_Controles()

        '--- Infos version ---
        VersionLabel.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lblVersion.Text", "Version ") & "" & claGlobalInfo.Version_Produit

        'Initialisation du tooltip
        _toolTip.AutoPopDelay = 2000
        ' Delays are in milliseconds: a tooltip appears after 1 s, stays 2 s, and needs 0.5 s
        ' before showing again for another cell.
        _toolTip.InitialDelay = 1000
        _toolTip.ReshowDelay = 500
        _toolTip.ShowAlways = True
    End Sub

    Private Sub Formulaire_Initialiser_Controles()
        ' Each caption is looked up by key in the resource set ResourceIds.IdRes; the new-licence
        ' and modify buttons use one key for both their text and their tooltip.
        ListMenu.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.mnuFichier.Text", "Fichier")

        ConfigureMenuItem.Text = _localisation.GetText(ResourceIds.IdRes, "", "") & ""

        MailMenuItem.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.mnu_envoyer_licence_Client.Text", "Envoyer Fichiers de Licence...") & ""

        QuitMenuItem.Text = _localisation.GetText(ResourceIds.IdRes, "BTN_Fermer", "Fermer")

        UserGuideMenuItem.Text = _localisation.GetText(ResourceIds.IdRes, "", "") & ""

        AboutMenuItem.Text = _localisation.GetText(ResourceIds.IdRes, "", "", "")

        ' PathTextBox combines a label, the directory text and two buttons: the left one opens the
        ' folder, the right one browses for a new one.
        PathTextBox.LabelText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lblRepertoireLicences", "Répertoires des Fichiers de Licence") & " : "

        btn_Fermer.Text = _localisation.GetText(ResourceIds.IdRes, "BTN_Fermer", "Fermer")

        HelpButton.Text = _localisation.GetText(ResourceIds.IdRes, "", "")

        HelpButton.ToolTipText = _localisation.GetText(ResourceIds.IdRes, "", "") & ""

        MailInfoButton.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lblContenuLicences", "Contenu des Fichiers de Licence")

        MailInfoButton.ToolTipText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lblContenuLicences_Tooltip", "Contenu des Fichiers de Licence Fabrikam")

        ts_btn_Liste_Nouveau.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.ts_btn_Liste_Nouveau.ToolTipText", "Créer une nouvelle licence")

        ts_btn_Liste_Nouveau.ToolTipText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.ts_btn_Liste_Nouveau.ToolTipText", "Créer une nouvelle licence")

        ModifyButton.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.mnu_fichier_modifier_config.Text", "Modifier Licence(s)...")

        ModifyButton.ToolTipText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.mnu_fichier_modifier_config.Text", "Modifier Licence(s)...")
    End Sub

    ''' Afficher ou modifier le formulaire
    Public Sub Formulaire_Configurer()
        '--- Titre formulaire
        Me.Formulaire_Configurer_Titre()

        ' The settings menu stays hidden whatever the licence state.
        SettingsMenu.Visible = False

        '--- Lecture rep licences
        Me.Formulaire_Charger_Repertoire_Licences(_bag.UserGlobalSettings.Repertoire_Licence)
    End Sub

    Private Sub Formulaire_Desactiver_Liste()
        Call Formulaire_Mettre_A_Jour_Infos_Barre_Status()
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub Formulaire_Configurer_Titre()
        Me.Text = "Volume Licence Administration - " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor

    End Sub

    Public Sub Formulaire_Mettre_A_Jour_Infos_Barre_Status()
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        '--- Tableau de licences
        LicenceGrid.CalcAutosize()
    End Sub

#Region " Actions utilisateur "

#Region " Fichier "

#Region " Action_Configurer "
    ''' Ouvre le dialogue pour choisir le répertoire par défaut de tous les produits
    Public Sub Action_Configurer(ByVal Erreur_Demarrage As Boolean)
        ' The configuration dialog gets the shared bag and is shown modeless with Show, so this
        ' method returns at once, before any change is made; Erreur_Demarrage is passed through
        ' unchanged.
        Dim lfrm As frmConfig
        lfrm = New frmConfig(_bag)
        lfrm.Formulaire_Configurer(eModeSaisie.Modifier, Erreur_Demarrage)
        lfrm.Show()
    End Sub


#End Region

#Region " Action_Creer_Configuration "

    ''' Saisie d'une nouvelle licence
    Public Sub Action_Creer_Configuration()
        Dim lobj_LicenceModifiee As CalreVo.Kernel.ClaLicenceNommee

        ' Nothing happens while the directory is invalid; the toolbar button is also disabled in
        ' that state.
        If _repertoireValide Then
            ' The new licence object comes from the manager of the current directory.
            lobj_LicenceModifiee = _bag.LicenceManager.Initialiser_Nouvelle_Licence()

            '--- Dialogues de saisie du produit
            Dim lfrm As frmCleActivationLN
            lfrm = New frmCleActivationLN(_bag, lobj_LicenceModifiee, Nothing, _localisation.GetText(ResourceIds.IdRes, "LICENCE_SAISIE_CONFIGURATION", "Création d'une nouvelle licence"), True)
            lfrm.Formulaire_Configurer()
            ' Modal: the dialog is disposed and the licence file closed only after the user leaves
            ' it, whatever the dialog's result.
            lfrm.ShowDialog()
            lfrm.Dispose()

            lobj_LicenceModifiee.Fermer_Fichier_Licence()

            '--- Maj liste
            Me.Formulaire_Charger_Repertoire_Licences(PathTextBox.BoxText)
        End If

    End Sub

#End Region

#Region " Action_Modifier_Configuration "

    Public Sub Action_Modifier_Configuration()
        Dim lvsg_TableauLicences_Selectionnees As CalreVo.Kernel.dsLicencesNommees.lic_licenceRow
        Dim lvsg_LicenceSelectionnee As CalreVo.Kernel.ClaLicenceNommee

        ' Needs a valid directory and a current grid row; CurrentRowIndex is -1 when no row is
        ' current.
        If _repertoireValide AndAlso LicenceGrid.CurrentRowIndex <> -1 Then
            ' The key is memorised before the reload because the reload builds a new DataView and
            ' rebinds the grid, which loses the selection.
            Call Grille_Memoriser_Ligne_Courante()

            'Lecture de la ligne dans la base
            lvsg_TableauLicences_Selectionnees = CType(_dv_Liste.Item(LicenceGrid.CurrentRowIndex).Row, CalreVo.Kernel.dsLicencesNommees.lic_licenceRow)

            ' The licence file is opened from the Path column of the selected row.
            lvsg_LicenceSelectionnee = _bag.LicenceManager.Charger_Fichier_Licence(lvsg_TableauLicences_Selectionnees.Path)

            ' Loading is refused only when the file is neither loaded nor flagged as moved; a
            ' moved file still goes on to the editor.
            If Not lvsg_LicenceSelectionnee.Fichier_charge Then
                '--- Verifier déplacement
                If Not lvsg_LicenceSelectionnee.Fichier_deplace Then

                    MessageBox.Show(lvsg_LicenceSelectionnee.Message_Erreur, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If

            '--- Avertissement mise à jour avec version plus récente du produit
            If CalreVo.Kernel.StringTools.Comparer_Versions(lvsg_LicenceSelectionnee.Version_Application, claGlobalInfo.Version_Produit, 3) = -1 Then
                MessageBox.Show(_localisation.GetText(0, "MSG_VERSION", "{0} {1} va mettre à jour ce fichier de licence ver. {2}.", "", lvsg_LicenceSelectionnee.Version_Application) _
                        & Environment.NewLine() _
                        & _localisation.GetText(0, "MSG_VERSION2", "Ceci aura pour conséquence que l'ancienne version de {0} ne pourra plus ouvrir ce fichier.", ""),
                        "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                Exit Sub
            End If


            Dim lfrm_fr As frmLicenceNommee
            '--- Lancement de l'IHM suivant le type
            lfrm_fr = New frmLicenceNommee(_bag, lvsg_LicenceSelectionnee, True)

            '--- Chargement de la configuration si erreur
            If Not lfrm_fr.Formulaire_Configurer Then
                lfrm_fr.Dispose()
                Exit Sub
            End If

            ' Modal and owned by this form, so the list reload below waits until the editor
            ' closes.
            lfrm_fr.ShowDialog(Me)

            lfrm_fr.Dispose()

            '--- Maj liste
            Me.Formulaire_Charger_Repertoire_Licences(PathTextBox.BoxText)

            ' Restores the row memorised before the edit by its product id and licence number, or
            ' falls back to the first row.
            Call Grille_Select_Ligne_Courante()

        End If

    End Sub

#End Region

#Region " Action_EnvoyerLicences "

    ''' <summary>
    ''' Builds one mail with every licence file of the current manager attached, and the directory
    ''' text in the body.
    ''' </summary>
    Private Sub Action_EnvoyerLicences()
        Dim lmma_LN_Mail As New CalreVo.Kernel.claMailMAPI
        Dim ls_Sujet As String
        Dim ls_MailText As String

        '--- Licences nommées
        ls_Sujet = String.Empty
        ls_MailText = String.Empty

        lmma_LN_Mail.AddRecipientTo("Adressé à une personne physique")

        ls_Sujet = ""
        ls_MailText = "Vos licences " & PathTextBox.BoxText

        ' Iterates the dataset table rather than _dv_Liste, so every loaded licence row is
        ' attached whatever the view's filter or sort.
        For Each lrow As CalreVo.Kernel.dsLicencesNommees.lic_licenceRow In _bag.LicenceManager.dsLicences.lic_licence
            lmma_LN_Mail.AddAttachment(lrow.Path)
        Next

        'envoi du mail
        lmma_LN_Mail.SendMailPopup(ls_Sujet, ls_MailText, False)

    End Sub

#End Region

#Region " Demande de licence "
    ''' <summary>
    ''' Builds a licence request mail: localised lines with the server licence path and the
    ''' workstation key's CP value, followed by the environment text from claEnvInfos.
    ''' </summary>
    Private Sub GenererEnvoi()
        Dim lmma_ilem_Mail As New CalreVo.Kernel.claMailMAPI
        Dim lei As CalreVo.Kernel.claEnvInfos
        Dim ls_Sujet As String
        Dim ls_MailText As String

        lei = New CalreVo.Kernel.claEnvInfos
        ls_Sujet = String.Empty
        ls_MailText = String.Empty

        ls_Sujet = _localisation.GetText(0, "Form_Main.GenererEnvoi.Sujet", "Votre demande de licence")

        ls_MailText = _localisation.GetText(0, "Form_Main.GenererEnvoi.IDPoste", "Cette licence devra être chargée sur le poste identifié par ")
        ls_MailText &= ""
        ls_MailText = ls_MailText & _localisation.GetText(0, "", "") & vbCrLf
        ls_MailText = ls_MailText & _localisation.GetText(0, "", "") & vbCrLf
        ls_MailText = ls_MailText & _localisation.GetText(0, "", "") & vbCrLf
        ls_MailText = ls_MailText & _localisation.GetText(0, "Form_Main.GenererEnvoi_Produit2.ServeurMiralinM", "Chemin d'accès aux licences du Produit :") & _bag.LicenceManager.Path_Repertoire_Serveur & vbCrLf
        ls_MailText = ls_MailText & _localisation.GetText(0, "Form_Main.GenererEnvoi.CP", "Numéro Poste") & _bag.LicenceManager.ClePoste.CP & vbCrLf
        ls_MailText = ls_MailText & _localisation.GetText(0, "", "") & ""
        ls_MailText = ls_MailText & _localisation.GetText(0, "", "") & vbCrLf

        ' The environment text is built from the current licence manager and appended after all
        ' the localised lines.
        lei.Construire_Infos_Demande_Licence(_bag.LicenceManager)

        ls_MailText &= lei.InfosText

        lmma_ilem_Mail.AddRecipientTo("")

        'envoi du mail
        If lmma_ilem_Mail.SendMailPopup(ls_Sujet, ls_MailText, True) > 1 Then

            'Copie du texte dans le presse-papier
            'facilite le collage dans certains clients mail 
            Try
                ' A clipboard failure is ignored so that the message box is still shown.
                Clipboard.SetDataObject(ls_MailText)
            Catch
            End Try

            MsgBox(_localisation.GetText(0, "Form_Main.GenererEnvoi.Message1", "Il ne reste plus qu'à compléter le mail avec un médiateur pour permettre d'établir votre demande.") & vbCrLf _
                   & _localisation.GetText(0, "Form_Main.GenererEnvoi.Message2", "Si besoin, vous pouvez coller le contenu de ce mail B (dans le presse-papier).") & vbCrLf _
                   & _localisation.GetText(0, "Form_Main.GenererEnvoi.Msg3", "Voilà. Elle sera traitée par un médiateur le plus rapidement possible ne vous inquiétez pas, ce message automatique peut vous paraitre rébarbatif mais il a le mérite de vous informer." & vbCrLf) _
                   & "" & lmma_ilem_Mail.GetLastError(), MsgBoxStyle.Exclamation, "")
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Opens a document from the application folder; AS_Nom_Fichier may hold a {0} placeholder that
    ''' receives the UI language, so "Guide{0}.pdf" with language "Eng" becomes "GuideEng.pdf".
    ''' </summary>
    Private Sub Charger_Fichier_Outil_Produit(ByVal AS_Nom_Fichier As String)

        Dim ls_Chemin_Produit As String = Application.StartupPath + "" + String.Format(AS_Nom_Fichier, _localisation.Language)

        'Test fichiers issus de l'installation client (Local Resources)
        If Not My.Computer.FileSystem.FileExists(ls_Chemin_Produit) Then
            'Test fichiers déployés (clickOnce)
            ls_Chemin_Produit = Application.StartupPath + "" + String.Format(AS_Nom_Fichier, "Fra")
            ' If neither the language-specific file nor the "Fra" fallback exists, the method
            ' returns silently.
            If Not My.Computer.FileSystem.FileExists(ls_Chemin_Produit) Then Exit Sub
        End If

        Try
            ' Opens the file with its associated program; any failure to start it is ignored.
            Process.Start(ls_Chemin_Produit)
        Catch
        End Try

    End Sub

#End Region

#End Region

#Region " Affichage / Acces Fichier licences "
    ''' Modification du répertoire des licences
    Private Sub Formulaire_Charger_Repertoire_Licences(ByVal AS_Rep_Licence As String)
        ' Runs the checks in a fixed order, each only while the directory is still valid: blank
        ' input, conversion to UNC, existence of the UNC path, loading by a new licence manager,
        ' and write access. The first failure decides the error label.
        Dim ls_Rep_Licence_Reseau As String = ""

        ' Starts out valid with a cleared error label; the box shows the input in lower case until
        ' a UNC form replaces it.
        _repertoireValide = True
        _repertoireCourant = AS_Rep_Licence
        ErrorLabel.Text = ""
        PathTextBox.BoxText = AS_Rep_Licence.ToLower

        ' A blank or whitespace-only path sets no error text; it only disables the open button and
        ' keeps the normal background.
        If String.IsNullOrWhiteSpace(AS_Rep_Licence) Then
            _repertoireValide = False

            PathTextBox.LbtnEnabled = False
            PathTextBox.BoxBackColor = SystemColors.Window
        End If

        If _repertoireValide Then
            '--- Ajout du répertoire de base
            If Not _fileSystemManager.TryConvertToUNC(AS_Rep_Licence, ls_Rep_Licence_Reseau) Then
                _repertoireValide = False

                If My.Computer.FileSystem.DirectoryExists(AS_Rep_Licence) Then
                    ErrorLabel.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.TestConvertToUNC.Reponse", "Accès direct non partagé")
                Else
                    ErrorLabel.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.TestConvertToUNC.RepTrouve", "Répertoire non trouvé")
                End If
            End If
        End If

        If _repertoireValide Then
            ' From here the box holds the UNC path, which
            ' Formulaire_Charger_Repertoire_Licences_Ouvrir_Initaliser_Serveur_LN reads, so this
            ' assignment must come before that call.
            PathTextBox.BoxText = ls_Rep_Licence_Reseau

            If Not My.Computer.FileSystem.DirectoryExists(ls_Rep_Licence_Reseau) Then
                _repertoireValide = False
                ErrorLabel.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.TestRepertoire.Erreur", "Une erreur est survenue sur le répertoire affecté")
            End If

        End If

        If _repertoireValide Then
            ' Replaces the bag's licence manager; on failure that function has already set the
            ' error label and emptied the grid.
            If Not Formulaire_Charger_Repertoire_Licences_Ouvrir_Initaliser_Serveur_LN() Then
                _repertoireValide = False
            End If
        End If


        If _repertoireValide Then
            '--- test si on peut écrire dans le répertoire
            If Not _bag.LicenceManager.Ecriture_Fichier_Licence_Possible Then
                _repertoireValide = False
                ErrorLabel.Text = _localisation.GetText(ResourceIds.IdRes, "Form_Main.TestEcritureFichierLicence.Erreur", "")
            End If
        End If


        '--- maj licences
        If _repertoireValide Then
            '--- Activation Bouton
            PathTextBox.LbtnEnabled = True

            PathTextBox.BoxBackColor = SystemColors.Window

            '--- maj utilisateur
            _bag.UserGlobalSettings.Save_Repertoire(ls_Rep_Licence_Reseau)

            ts_btn_Liste_Nouveau.Enabled = True
            ModifyButton.Enabled = True
        Else
            '--- Désélection du bouton
            PathTextBox.LbtnEnabled = False

            ' The salmon background marks an invalid directory; the grid is emptied so no licence
            ' of an earlier directory stays visible.
            PathTextBox.BoxBackColor = Color.LightSalmon

            ts_btn_Liste_Nouveau.Enabled = False
            ModifyButton.Enabled = False

            Grille_Initialiser_Vide_Sans_Licence()
        End If

        'Initialisation de la saisie
        LicenceGrid.Focus()

    End Sub

    ''' <summary>
    ''' Discards the previous manager for a new one, sets the product version before loading, and
    ''' empties the grid first so it never shows rows of the old manager. It returns False with the
    ''' manager's error message when loading fails; otherwise it builds the column styles, then
    ''' binds the licences.
    ''' </summary>
    Private Function Formulaire_Charger_Repertoire_Licences_Ouvrir_Initaliser_Serveur_LN() As Boolean
        _bag.LicenceManager = New CalreVo.Kernel.claLicenceManagerServeurLN

        '--- Version Produit
        _bag.LicenceManager.Version_Application = claGlobalInfo.Version_Produit

        Grille_Initialiser_Vide_Sans_Licence()

        '--- Chargement des licences et ressources client
        If Not _bag.LicenceManager.Charger_Licences_Serveur(PathTextBox.BoxText) Then
            ErrorLabel.Text = _bag.LicenceManager.Message_Erreur

            Call Formulaire_Desactiver_Liste()

            Return False
        End If

        '--- Formulaire
        Grille_Initialiser()

        '--- chargement des ressources
        Grille_Charger_Licences()

        '--- Maj de l'entête des licences
        Call Formulaire_Desactiver_Liste()

        Return True
    End Function
#End Region

#Region " Gestion Grille "
    'Grille des licences
    Public Sub Grille_Memoriser_Ligne_Courante()
        ' Stores the key of the current view row; with no current row both fields become -1, so
        ' the later reselection falls back to the first row.
        Dim ldr_LigneCourante As DataRow

        If LicenceGrid.CurrentRowIndex < 0 Then
            _idProduitCourant = -1
            _numeroLicenceCourant = -1

            Exit Sub
        End If

        ldr_LigneCourante = (CType(_dv_Liste.Item(LicenceGrid.CurrentRowIndex).Row, DataRow))

        'Sauvegarde de l'index
        _idProduitCourant = CType(ldr_LigneCourante.Item("Id_Produit"), Integer)

        _numeroLicenceCourant = CType(ldr_LigneCourante.Item("lic_numero"), Integer)
    End Sub

    ''' <summary>
    ''' Reselects after a reload: a single row is always selected; with several rows the one
    ''' matching both the product id and the licence number is chosen, else the first. With rows
    ''' keyed (3,1), (3,2), (5,1) and (3,2) memorised, index 1 is selected. An empty view leaves
    ''' nothing selected.
    ''' </summary>
    Public Sub Grille_Select_Ligne_Courante()
        Dim li_Temp As Integer
        Dim lb_ligneTrouvee As Boolean

        lb_ligneTrouvee = False

        'Déselection des lignes courantes
        LicenceGrid.UnSelectAllRows()

        If _dv_Liste.Count = 1 Then
            LicenceGrid.Select(0)
            Exit Sub
        End If

        If _dv_Liste.Count > 1 Then
            'On cherche la ligne en fonction de la clé primaire
            If _idProduitCourant > -1 Then
                For li_Temp = 0 To _dv_Liste.Count - 1
                    If _dv_Liste.Item(li_Temp)("Id_Produit") = _idProduitCourant Then

                        If _dv_Liste.Item(li_Temp)("lic_numero") = _numeroLicenceCourant Then
                            LicenceGrid.Select(li_Temp)
                            lb_ligneTrouvee = True

                            If lb_ligneTrouvee Then Exit For
                        End If
                    End If
                Next
            End If

            If Not lb_ligneTrouvee Then
                'On sélectionne la première ligne
                LicenceGrid.Select(0)
            End If

        End If
    End Sub


    ''' <summary>
    ''' Builds six column styles. Column 0 is a join column that receives the name of the first
    ''' parent relation of lic_licence and the Nom_Produit column of Lic_Produit, while columns 1 to
    ''' 5 are plain text columns. Every column raises CellFormat to OnGrid_Format.
    ''' </summary>
    Private Sub Grille_Initialiser()
        Dim lfr_Style As New DataGridTableStyle
        Dim larr_ColonneStyles(5) As VSDataGridTextBoxColumn

        'alimente les colonnes de la requete
        For li_Init As Integer = 0 To 5
            If li_Init = 0 Then
                larr_ColonneStyles(li_Init) = New VSDataGridJoinTextBoxColumn(li_Init, _bag.LicenceManager.dsLicences.lic_licence.ParentRelations(0).RelationName, _bag.LicenceManager.dsLicences.Lic_Produit.Nom_ProduitColumn)
            Else
                larr_ColonneStyles(li_Init) = New VSDataGridTextBoxColumn(li_Init)
            End If

            AddHandler larr_ColonneStyles(li_Init).CellFormat, AddressOf Me.OnGrid_Format
        Next

        ' Clearing first keeps a single style when the directory is reloaded many times.
        LicenceGrid.TableStyles.Clear()

        '--- Affectation 
        LicenceGrid.TableStyles.Add(lfr_Style)

        With lfr_Style

            '--- Ajout des colonnes
            .GridColumnStyles.AddRange(larr_ColonneStyles)
            .GridLineStyle = DataGridLineStyle.None
            ' The style's MappingName is the licence table name, which ties the style to that
            ' bound table.
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.TableName
            .ReadOnly = True
            .RowHeadersVisible = False
            .AllowSorting = True

        End With

        'Produit
        With larr_ColonneStyles(0)
            .HeaderText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lvsg_column.Texte", "Produit")
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.Cle_ProduitColumn.ColumnName
            .ColumnType = CType(eTextBoxColumnType.Texte, eTextBoxColumnType)
            'largeur
            .Width = 120
        End With

        'NC
        With larr_ColonneStyles(1)
            .HeaderText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lvsg_column_NC.Texte", "NC")
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.NCColumn.ColumnName
            'largeur
            .Width = 40
            .ColumnType = CType(eTextBoxColumnType.Numeric, eTextBoxColumnType)
            .TextAlignment = StringAlignment.Center
        End With

        'Libellé 1er
        With larr_ColonneStyles(2)
            .HeaderText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lvsg_column_txt1er.Texte", "Fichier")
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.Description_1ere_ligneColumn.ColumnName
            'largeur
            .Width = 75
            .ColumnType = CType(eTextBoxColumnType.Texte, eTextBoxColumnType)
            ' Only this column is autosized; CalcAutosize below and in frmMain_Resize recompute
            ' it.
            .Autosize = True
        End With

        'Perm
        With larr_ColonneStyles(3)
            .HeaderText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lvsg_column_Perm.Texte", "Perm.")
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.str_Users_PermColumn.ColumnName
            'largeur
            .Width = 80
            .ColumnType = CType(eTextBoxColumnType.Texte, eTextBoxColumnType)
            .TextAlignment = StringAlignment.Center
            ' The permanent and temporary user columns are given eTextBoxZero.DoNothing for zero
            ' values.
            .ZeroValue = eTextBoxZero.DoNothing
        End With

        'Temp
        With larr_ColonneStyles(4)
            .HeaderText = _localisation.GetText(ResourceIds.IdRes, "", "")
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.str_Users_TempColumn.ColumnName
            'largeur
            .Width = 80
            .ColumnType = CType(eTextBoxColumnType.Texte, eTextBoxColumnType)
            .TextAlignment = StringAlignment.Center
            .ZeroValue = eTextBoxZero.DoNothing
        End With

        'Date
        With larr_ColonneStyles(5)
            .HeaderText = _localisation.GetText(ResourceIds.IdRes, "Form_Main.lvsg_column_Date.Texte", "Date")
            .MappingName = _bag.LicenceManager.dsLicences.lic_licence.DL_DateColumn.ColumnName
            'largeur
            .Width = 80
            .ColumnType = CType(eTextBoxColumnType.ShortDate, eTextBoxColumnType)
        End With

        ' Autosize is computed only after all column widths and flags are set.
        LicenceGrid.CalcAutosize()

    End Sub

    ''' <summary>
    ''' Called at the start of every manager load and for an invalid directory; _dv_Liste becomes an
    ''' unbound empty view, so Grille_Select_Ligne_Courante finds Count 0 and selects nothing.
    ''' </summary>
    Private Sub Grille_Initialiser_Vide_Sans_Licence()
        'pas de source pour la grille : on la délie puis on lui lie une liste vide, et la vue repart à vide pour la suppression
        'Mono garde sinon l'ancien style de même MappingName à la liaison suivante : on le retire tant que la grille est liée
        If LicenceGrid.TableStyles.Count > 0 Then LicenceGrid.TableStyles.RemoveAt(0)
        LicenceGrid.DataSource = Nothing
        'Mono garde sinon les colonnes de l'ancienne liste sans ligne (affichées, et l'entrée ou le clavier y lèvent une exception) : une liste vide sans colonne les retire
        LicenceGrid.DataSource = New DataTable
        _dv_Liste = New DataView
    End Sub

    Private Sub Grille_Charger_Licences()
        '--- pas de source pour la grille on positionne les deux au nothing pour la suprression
        LicenceGrid.DataSource = Nothing

        ' A fresh view over the licence table of the current manager, with no filter.
        _dv_Liste = New DataView()

        _dv_Liste.Table = _bag.LicenceManager.dsLicences.lic_licence

        _dv_Liste.RowFilter = ""

        'liste en lecture seule (sinon Mono ouvre l'édition d'une ligne à ajouter quand la grille vide reçoit le focus)
        _dv_Liste.AllowNew = False

        ' Rows are ordered by the IL, VL, CRCE and NC columns in turn, each ascending since no
        ' direction is given; grid indexes used by the modify action follow this order.
        _dv_Liste.Sort = _bag.LicenceManager.dsLicences.lic_licence.ILColumn.ColumnName & ", " & _bag.LicenceManager.dsLicences.lic_licence.VLColumn.ColumnName & ", " & _bag.LicenceManager.dsLicences.lic_licence.CRCEColumn.ColumnName & ", " & _bag.LicenceManager.dsLicences.lic_licence.NCColumn.ColumnName

        LicenceGrid.DataSource = _dv_Liste

        ' The view itself is the data source, so no member name is needed.
        LicenceGrid.DataMember = ""

        LicenceGrid.Refresh_Columns()

        LicenceGrid.Refresh()

    End Sub

    ''' Coloriage des cellules
    Private Sub OnGrid_Format(ByVal sender As Object, ByVal e As VSFormatCellEventArgs)
        'Méthode RowColor
        LicenceGrid.SetRowBrushes(e)

    End Sub


    ''' Traitement à faire lors du double clic sur une cellule
    Private Sub OnGrid_CellDoubleClick(ByVal sender As Object, ByVal e As VSCellPositionEventArgs) _
                                                            Handles LicenceGrid.DoubleClick
        ' Goes through the same validity and row checks as the modify button.
        Action_Modifier_Configuration()

    End Sub

    ''' Traitement à faire lors du clic sur une cellule
    Private Sub LicenceGrid_LeftClick(ByVal sender As Object, ByVal e As VSCellPositionEventArgs) _
                                                            Handles LicenceGrid.LeftClick
        Dim lstr_ToolTipText As String

        ' DBNull cells leave the previous tooltip text in place; any other value is shown as text
        ' for the clicked cell.
        If Not IsDBNull(LicenceGrid.Item(e.Row, e.Column)) Then
            lstr_ToolTipText = CStr(LicenceGrid.Item(e.Row, e.Column))
            _toolTip.SetToolTip(LicenceGrid, lstr_ToolTipText)
        End If

    End Sub
#End Region

    Private Sub OnBox_LeftButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles PathTextBox.LeftButtonClick
        ' An empty box does nothing; a missing directory gives a warning instead of opening it.
        If PathTextBox.BoxText.Length > 0 Then
            If My.Computer.FileSystem.DirectoryExists(PathTextBox.BoxText) Then
                Try
                    ' Shell with Wait set to True and a timeout of -1 blocks until the started
                    ' explorer process ends; failures to start it are ignored.
                    Call Shell("explorer " + PathTextBox.BoxText + "", AppWinStyle.NormalFocus, True, -1)
                Catch
                End Try
            Else
                MessageBox.Show(_localisation.GetText(ResourceIds.IdRes, "MSG_Repertoire_Licence_Non_Existant", "Ce répertoire de licence n'existe pas"), "Erreur", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    'clic sur le bouton de répertoire        
    Private Sub OnFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PathTextBox.RightButtonClick
        'Affichage du dialoge de sélection d'un répertoire
        Dim lFolderBrowserDialog As New FolderBrowserDialog

        ' The browser starts at the current directory text, and only an OK result triggers a new
        ' load.
        With lFolderBrowserDialog
            .SelectedPath = PathTextBox.BoxText
            .Description = _localisation.GetText(ResourceIds.IdRes, "FolderBrowserDialog_Chemins_Licences", "Sélectionner un répertoire destination")
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Formulaire_Charger_Repertoire_Licences(.SelectedPath)
            End If
        End With
    End Sub

    ''' Validation de la saisie d'un répertoire de licence
    Private Sub OnBox_Annuler(ByVal sender As Object, ByVal e As CalreVo.Controls.VSCancelEventArgs) _
                      Handles PathTextBox.ValidatingValue
        ' Reloads only when the text differs, ignoring case, from the last loaded input. After a
        ' load that turned a mapped path into a UNC path, the box holds the UNC form while
        ' _repertoireCourant holds the original, so the next validation reloads once with the UNC
        ' path.
        If Not String.Compare(PathTextBox.BoxText, _repertoireCourant, True) = 0 Then
            'Pour limiter le test sur le répertoire sur une modif s'il y a changement
            Formulaire_Charger_Repertoire_Licences(PathTextBox.BoxText)
        End If
    End Sub

    Private Sub OnParametrer_Produit(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles ConfigureMenuItem.Click
        ' From the menu the startup-error flag is always False.
        Action_Configurer(False)
    End Sub

    Private Sub Menu_Envoyer_Licences_Client_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MailMenuItem.Click
        Action_EnvoyerLicences()
    End Sub
#Region "Menu"

    Private Sub Menu_Fichier_Quitter_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles QuitMenuItem.Click
        _quitterDemande = True

        Me.Close()
    End Sub

    Private Sub Menu_Fichier_Aide_Produit_Click_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles UserGuideMenuItem.Click
        ' The name has no {0} placeholder, so the language fallback in
        ' Charger_Fichier_Outil_Produit looks up the same file name twice.
        Me.Charger_Fichier_Outil_Produit("MiraLin.pdf")
    End Sub

    Private Sub Menu_Fichier_A_Propos_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles AboutMenuItem.Click
        Dim l_AProposDe As CalreVo.Kernel.frmAProposDe

        ' The about box is built on the bag's freeware licence manager; workstation-key entry is
        ' disabled and the dialog is disposed once closed.
        l_AProposDe = New CalreVo.Kernel.frmAProposDe(_bag.LicenceManager_Freeware, False)

        l_AProposDe.Texte_Copyright = "Copyright © 2003 - 2004 Fabrikam"
        l_AProposDe.DicUrl.Add(_bag.LicenceManager_Freeware.Nom_Produit, "http://www.fabrikam.example")
        l_AProposDe.Logo = My.Resources.Images.BitmapResource13
        l_AProposDe.IconPng = My.Resources.Images.BitmapResource3

        l_AProposDe.Icon = Me.Icon
        l_AProposDe.Saisie_CP_Activee = False
        l_AProposDe.ShowDialog()

        l_AProposDe.Dispose()
    End Sub

#Region "Action Licences"

    Private Sub mnu_fichier_quitter_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles btn_Fermer.Click
        ' Closes the form without setting _quitterDemande, unlike the Quit menu item.
        Me.Close()
    End Sub


    Private Sub Menu_Fichier_Nouveau_Outil_Licence_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles ts_btn_Liste_Nouveau.Click
        Action_Creer_Configuration()
    End Sub

    Private Sub mnu_fichier_modifier_config_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles ModifyButton.Click
        Action_Modifier_Configuration()
    End Sub

    Private Sub Menu_Outil_Produit_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles MailInfoButton.Click
        ' This button sends the licence request mail built by GenererEnvoi, not the licence files.
        GenererEnvoi()
    End Sub


    Private Sub Menu_Outils_Aide_Produit_Click(ByVal AK_Object As Object, ByVal AK_EventArgs As System.EventArgs) Handles HelpButton.Click
        ' Same lookup as the user guide; without a placeholder the language fallback finds the
        ' same name.
        Me.Charger_Fichier_Outil_Produit("VolumeLicence.pdf")
    End Sub

#End Region
#End Region

End Class
