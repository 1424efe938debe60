Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports CalreVo.Kernel
Imports Volume_Licence_Administration
Imports Xunit

' The main window's jobs, each from the program's start: frmMain as the program opens it, a temporary
' home and settings, and a folder of licence files written by the Kernel.
Public Class MainWindowTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh root under the temporary folder for each test instance; the Guid in "N" form keeps
    ''' runs apart, and Dispose deletes the whole tree: licences, settings, mail and the explorer
    ''' log.
    ''' </summary>
    Private ReadOnly m_Racine As String = Path.Combine(Path.GetTempPath(), "vla_main_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly m_Licences As String = Path.Combine(m_Racine, "licences")
    ''' <summary>
    ''' Holds the values the four environment variables had before the constructor changed them. A
    ''' variable that was unset is stored as Nothing, and setting it back to Nothing in Dispose
    ''' removes it again.
    ''' </summary>
    Private ReadOnly m_Variables As New Dictionary(Of String, String)
    Private m_Main As frmMain

    ''' <summary>
    ''' Saves each variable before overwriting it, then points the home, config and mail folders
    ''' into the root. The stubs folder goes in front of the saved PATH, so a program launched by
    ''' name, such as explorer, resolves to the stub first.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(m_Licences)
        For Each l_Nom As String In {"HOME", "XDG_CONFIG_HOME", "VLA_MAIL_FOLDER", "PATH"}
            m_Variables(l_Nom) = Environment.GetEnvironmentVariable(l_Nom)
        Next
        Environment.SetEnvironmentVariable("HOME", m_Racine)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(m_Racine, ".config"))
        Environment.SetEnvironmentVariable("VLA_MAIL_FOLDER", Path.Combine(m_Racine, "mail"))
        Environment.SetEnvironmentVariable("PATH", Repertoire_Stubs() & Path.PathSeparator & m_Variables("PATH"))
    End Sub

    ''' <summary>
    ''' The main window is disposed before the variables are restored and the root is deleted, so it
    ''' does not hold files under the root while the tree is deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Main IsNot Nothing Then m_Main.Dispose()
        For Each l_Variable In m_Variables
            Environment.SetEnvironmentVariable(l_Variable.Key, l_Variable.Value)
        Next
        Directory.Delete(m_Racine, True)
    End Sub

#Region " Outils "

    ''' <summary>
    ''' Walks up from the test binaries' folder to the first ancestor that holds stubs/explorer, so
    ''' the tests find the stubs wherever the build output sits below them.
    ''' </summary>
    Private Shared Function Repertoire_Stubs() As String
        Dim l_Rep As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(l_Rep.FullName, "stubs", "explorer"))
            l_Rep = l_Rep.Parent
        End While
        Return Path.Combine(l_Rep.FullName, "stubs")
    End Function

    ' Fichier de licence écrit par le Kernel dans p_Repertoire
    Private Shared Function Ecrire_Licence(ByVal p_Repertoire As String, ByVal p_IL As Integer, ByVal p_NC As Integer, ByVal p_Produit As String,
                                          Optional ByVal p_Version As String = "1.0.0") As String
        ' The Kernel manager writes the file in the normal format. Version_Application records
        ' which program version wrote it, and the test with "0.9.0" uses this to make an older
        ' licence. The manager loads p_Repertoire before a new licence is initialised.
        Dim l_Manager As New claLicenceManagerServeurLN With {.Version_Application = p_Version}
        l_Manager.Charger_Licences_Serveur(p_Repertoire)
        Dim l_Licence As ClaLicenceNommee = l_Manager.Initialiser_Nouvelle_Licence()
        l_Licence.LIC_IL = p_IL
        l_Licence.LIC_VL = 1
        l_Licence.LIC_NC = p_NC
        l_Licence.Nom_Produit = p_Produit
        ' The description spans two lines. The grid and the tooltip show only "Site n", as the
        ' expected rows below show.
        l_Licence.Description = "Site " & p_NC & vbLf & "suite"
        ' If writing fails, the test fails here with the Kernel's own error message.
        Assert.True(l_Manager.Ecrire_Fichier_Licence(l_Licence, False), l_Licence.Message_Erreur)
        Return l_Licence.Path_SLN
    End Function

    ' Le programme démarre avec le répertoire des licences enregistré par l'utilisateur
    Private Function Demarrer(ByVal p_Repertoire As String) As frmMain
        ' The directory is saved in the user settings under the redirected config home before
        ' frmMain is built, because the window reads it when it starts. DoEvents lets the window's
        ' pending load and paint messages run before the test inspects it.
        Dim l_Settings As New claUserGlobalSettings
        l_Settings.Load("fr-FR")
        l_Settings.Save_Repertoire(p_Repertoire)

        m_Main = New frmMain
        m_Main.Show()
        Application.DoEvents()
        Return m_Main
    End Function

    ' Réponse à une fenêtre modale : elle est du type T ; p_Pendant s'y joue, puis elle se ferme
    Private Shared Function Fermer(Of T As Form)(Optional ByVal p_Pendant As Action = Nothing) As Action(Of Form)
        ' Used as a response for Avec_Reponses. p_Pendant runs while the modal window is still
        ' open, for example to write a licence that the list must show once it reloads. A failed
        ' type check is caught by Avec_Reponses, which closes the window and rethrows after the
        ' action returns.
        Return Sub(f)
                   Assert.IsType(Of T)(f)
                   If p_Pendant IsNot Nothing Then p_Pendant()
                   f.Close()
               End Sub
    End Function

    ''' <summary>
    ''' Sets the inner TextBox of the VSTextBox, then raises Validating through the protected
    ''' OnValidating, as focus leaving the box would. No real focus change is needed.
    ''' </summary>
    Private Shared Sub Saisir_Repertoire(ByVal p_Main As frmMain, ByVal p_Repertoire As String)
        Dim l_Box As TextBox = p_Main.PathTextBox.Controls.OfType(Of TextBox).First
        l_Box.Text = p_Repertoire
        GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Box, {New CancelEventArgs})
    End Sub

    ''' <summary>
    ''' The row count comes from the DataView, but each cell is read through the grid. The values
    ''' therefore come in displayed order and with the joined product name. For example, licence 3/2
    ''' gives "Produit A|2|Site 2|0/0|0/0".
    ''' </summary>
    Private Shared Function Lignes(ByVal p_Main As frmMain) As List(Of String)
        Dim l_Lignes As New List(Of String)
        Dim l_Liste As DataView = CType(p_Main.LicenceGrid.DataSource, DataView)
        For l_Ligne As Integer = 0 To l_Liste.Count - 1
            l_Lignes.Add(String.Join("|", Enumerable.Range(0, 5).Select(Function(c) CStr(p_Main.LicenceGrid.Item(l_Ligne, c)))))
        Next
        Return l_Lignes
    End Function

    ''' <summary>
    ''' Reads each .eml file in the mail folder that the constructor set through VLA_MAIL_FOLDER.
    ''' </summary>
    Private Function Mails() As List(Of String)
        Return Directory.GetFiles(Path.Combine(m_Racine, "mail"), "*.eml").Select(Function(f) File.ReadAllText(f)).ToList
    End Function

    ''' <summary>
    ''' Takes the text after the first base64 header and its blank line, cuts it at the next "--"
    ''' boundary, drops the CRLF line wraps and decodes the rest as UTF-8. The first base64 part is
    ''' taken as the body.
    ''' </summary>
    Private Shared Function Corps(ByVal p_Mail As String) As String
        Dim l_Partie As String = p_Mail.Split({"Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf}, StringSplitOptions.None)(1)
        Return Encoding.UTF8.GetString(Convert.FromBase64String(l_Partie.Split({"--"}, StringSplitOptions.None)(0).Replace(vbCrLf, "")))
    End Function

#End Region

    <Fact>
    Public Sub Demarrage_lit_les_parametres_montre_la_version_et_charge_le_repertoire_enregistre()
        Ecrire_Licence(m_Licences, 3, 12, "Produit A")
        Dim l_Main As frmMain = Demarrer(m_Licences)

        Assert.Equal("Volume Licence Administration - 1.0", l_Main.Text)
        Assert.StartsWith("Version 1.0.", l_Main.VersionLabel.Text)
        Assert.Equal(m_Licences, l_Main.PathTextBox.BoxText)
        Assert.Equal("", l_Main.ErrorLabel.Text)
        ' Only the one licence written above is in the saved folder.
        Assert.Single(Lignes(l_Main))
        Assert.True(l_Main.ModifyButton.Enabled)
    End Sub

    <Fact>
    Public Sub Repertoire_saisi_remplit_la_liste_et_repertoire_absent_montre_l_erreur()
        Dim l_Autre As String = Path.Combine(m_Racine, "autre")
        Directory.CreateDirectory(l_Autre)
        Ecrire_Licence(l_Autre, 3, 1, "Produit A")
        Ecrire_Licence(l_Autre, 3, 2, "Produit A")
        Dim l_Main As frmMain = Demarrer(m_Licences)
        Assert.Empty(Lignes(l_Main))

        Saisir_Repertoire(l_Main, l_Autre)
        Assert.Equal({"Produit A|1|Site 1|0/0|0/0", "Produit A|2|Site 2|0/0|0/0"}, Lignes(l_Main))
        Assert.True(Membre(Of ToolStripButton)(l_Main, "ts_btn_Liste_Nouveau").Enabled)

        ' The error text and the disabled buttons are checked after focus moves from the path box
        ' into the empty list.
        Saisir_Repertoire(l_Main, Path.Combine(m_Racine, "absent"))
        l_Main.ActiveControl = l_Main.PathTextBox
        l_Main.ActiveControl = l_Main.LicenceGrid   ' la touche Tab entre dans la liste vide
        Assert.Equal("Répertoire non trouvé", l_Main.ErrorLabel.Text)
        Assert.False(Membre(Of ToolStripButton)(l_Main, "ts_btn_Liste_Nouveau").Enabled)
        Assert.False(l_Main.ModifyButton.Enabled)
        ' The salmon background marks the path as not found.
        Assert.Equal(Drawing.Color.LightSalmon, l_Main.PathTextBox.BoxBackColor)
    End Sub

    <Fact>
    Public Sub Bouton_gauche_ouvre_le_repertoire_dans_l_explorateur()
        Dim l_Main As frmMain = Demarrer(m_Licences)

        ' Calls the box's private left-button action directly. The test then expects the explorer
        ' stub, found first on PATH, to have logged the one folder it received.
        GetType(CalreVo.Controls.VSTextBox).GetMethod("f_Action_LbtnClic", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(l_Main.PathTextBox, Nothing)

        Assert.Equal({m_Licences}, File.ReadAllLines(Path.Combine(m_Racine, "explorer.log")))
    End Sub

    <Fact>
    Public Sub Liste_une_ligne_triee_par_licence_et_infobulle_de_la_cellule()
        ' The licences are written out of order. The list sorts them by licence number, then by
        ' NC: 3/2, 3/9, 5/1.
        Ecrire_Licence(m_Licences, 5, 1, "Produit B")
        Ecrire_Licence(m_Licences, 3, 9, "Produit A")
        Ecrire_Licence(m_Licences, 3, 2, "Produit A")
        Dim l_Main As frmMain = Demarrer(m_Licences)

        Assert.Equal({"Produit A|2|Site 2|0/0|0/0", "Produit A|9|Site 9|0/0|0/0", "Produit B|1|Site 1|0/0|0/0"}, Lignes(l_Main))

        ' Calls the private click handler directly with the grid as sender. The expected tooltip
        ' is the site of the second sorted row, 3/9.
        GetType(frmMain).GetMethod("LicenceGrid_LeftClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(l_Main, {l_Main.LicenceGrid, New CalreVo.Controls.VSCellPositionEventArgs(1, 2, 0, 0)})
        Dim l_ToolTip As ToolTip = Membre(Of ToolTip)(l_Main, "_toolTip")
        Assert.Equal("Site 9", l_ToolTip.GetToolTip(l_Main.LicenceGrid))
    End Sub

    <Fact>
    Public Sub Nouvelle_licence_ouvre_la_saisie_de_cle_puis_recharge_la_liste()
        Dim l_Main As frmMain = Demarrer(m_Licences)

        ' The button opens the key dialog modally, and the response writes licence 3/4 while that
        ' dialog is open. The list reloaded after it closes must therefore hold that one row.
        Avec_Reponses(Sub() Membre(Of ToolStripButton)(l_Main, "ts_btn_Liste_Nouveau").PerformClick(),
                      Fermer(Of frmCleActivationLN)(Sub() Ecrire_Licence(m_Licences, 3, 4, "Produit A")))

        Assert.Single(Lignes(l_Main))
    End Sub

    <Fact>
    Public Sub Modifier_ouvre_la_licence_puis_recharge_la_liste_et_garde_la_ligne()
        Ecrire_Licence(m_Licences, 3, 2, "Produit A")
        Ecrire_Licence(m_Licences, 3, 3, "Produit A")
        Ecrire_Licence(m_Licences, 3, 4, "Produit A")
        Dim l_Main As frmMain = Demarrer(m_Licences)
        ' Row 0 is licence 3/2. While it is open, 3/1 is written and sorts before it, so after the
        ' reload the same licence is at index 1 of 4.
        l_Main.LicenceGrid.CurrentRowIndex = 0

        ' une licence écrite pendant ce temps se range avant la ligne ouverte
        Avec_Reponses(Sub() l_Main.ModifyButton.PerformClick(), Fermer(Of frmLicenceNommee)(Sub() Ecrire_Licence(m_Licences, 3, 1, "Produit A")))

        Assert.Equal(4, Lignes(l_Main).Count)
        Assert.Equal(1, l_Main.LicenceGrid.CurrentRowIndex)
    End Sub

    <Fact>
    Public Sub Licence_d_une_version_anterieure_montre_l_avertissement_sans_s_ouvrir()
        Ecrire_Licence(m_Licences, 3, 1, "Produit A", "0.9.0")
        Dim l_Main As frmMain = Demarrer(m_Licences)
        l_Main.LicenceGrid.CurrentRowIndex = 0

        ' The single OK response answers the warning box. Single also proves exactly one message
        ' box appeared.
        Dim l_Message As String = Avec_Reponses(Sub() l_Main.ModifyButton.PerformClick(), Repondre(DialogResult.OK)).Single()

        Assert.Contains("0.9.0 va mettre à jour ce fichier de licence", l_Message)
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(f) TypeOf f Is frmLicenceNommee)
    End Sub

    <Fact>
    Public Sub Envoi_des_licences_joint_chaque_fichier_au_mail()
        Ecrire_Licence(m_Licences, 3, 1, "Produit A")
        Ecrire_Licence(m_Licences, 4, 2, "Produit B")
        Dim l_Main As frmMain = Demarrer(m_Licences)

        ' Each attachment is named after the licence and NC numbers: licence 3 with NC 1 gives
        ' LN_3_1.sln.
        l_Main.MailMenuItem.PerformClick()

        Dim l_Mail As String = Mails().Single
        Assert.Contains("filename=""LN_3_1.sln""", l_Mail)
        Assert.Contains("filename=""LN_4_2.sln""", l_Mail)
        Assert.Equal("Vos licences " & m_Licences, Corps(l_Mail))
    End Sub

    <Fact>
    Public Sub Demande_de_licence_envoie_le_poste_le_chemin_et_l_environnement()
        Dim l_Main As frmMain = Demarrer(m_Licences)

        l_Main.MailInfoButton.PerformClick()

        Dim l_Corps As String = Corps(Mails().Single)
        Assert.Contains("Chemin d'accès aux licences du Produit :" & m_Licences, l_Corps)
        ' A new Kernel manager built here must give the same station key that the window put in
        ' the mail.
        Assert.Contains("Numéro Poste" & New claLicenceManagerServeurLN().ClePoste.CP, l_Corps)
        Assert.Contains("Machine : " & Environment.MachineName, l_Corps)
    End Sub

    <Fact>
    Public Sub A_propos_ouvre_la_boite_a_propos()
        Dim l_Main As frmMain = Demarrer(m_Licences)

        Avec_Reponses(Sub() l_Main.AboutMenuItem.PerformClick(), Fermer(Of frmAProposDe)())
    End Sub

    <Fact>
    Public Sub Configurer_choisit_le_repertoire_que_la_fenetre_principale_charge()
        Dim l_Autre As String = Path.Combine(m_Racine, "autre")
        Directory.CreateDirectory(l_Autre)
        Ecrire_Licence(l_Autre, 3, 1, "Produit A")
        Dim l_Main As frmMain = Demarrer(m_Licences)

        ' The configuration window is shown without blocking, so the test finds it in OpenForms
        ' and drives it directly. After OK it must be disposed, the main window must have
        ' reloaded, and the choice must be saved, as a fresh settings load confirms.
        l_Main.ConfigureMenuItem.PerformClick()
        Dim l_Config As frmConfig = Application.OpenForms.OfType(Of frmConfig).Single
        Assert.Equal(m_Licences, l_Config.PathTextBox.BoxText)
        l_Config.PathTextBox.BoxText = l_Autre
        l_Config.btn_OK.PerformClick()

        Assert.True(l_Config.IsDisposed)
        Assert.Equal(l_Autre, l_Main.PathTextBox.BoxText)
        Assert.Single(Lignes(l_Main))
        Dim l_Settings As New claUserGlobalSettings
        l_Settings.Load("fr-FR")
        Assert.Equal(l_Autre, l_Settings.Repertoire_Licence)
    End Sub

    <Fact>
    Public Sub Quitter_et_Fermer_ferment_la_fenetre_principale()
        Dim l_Main As frmMain = Demarrer(m_Licences)
        l_Main.QuitMenuItem.PerformClick()
        Assert.True(l_Main.IsDisposed)

        ' Starting again replaces m_Main. The first window is already disposed, and Dispose
        ' handles the second.
        l_Main = Demarrer(m_Licences)
        Membre(Of Button)(l_Main, "btn_Fermer").PerformClick()
        Assert.True(l_Main.IsDisposed)
    End Sub

End Class
