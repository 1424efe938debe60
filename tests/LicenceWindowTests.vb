Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports CalreVo.Kernel
Imports Volume_Licence_Administration
Imports Xunit

' La fenêtre d'une licence nommée (frmLicenceNommee) et ses dialogues, ouverts comme le programme les ouvre,
' sur des fichiers de licence écrits par le Kernel dans un répertoire temporaire.
Public Class LicenceWindowTests
    Implements IDisposable

    Private ReadOnly m_Repertoire As String = Path.Combine(Path.GetTempPath(), "licence_window_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly m_Bag As LicenceBag
    ''' <summary>
    ''' Held in a field so Dispose can release the window even when a test fails before closing it.
    ''' </summary>
    Private m_Form As frmLicenceNommee

    Public Sub New()
        Directory.CreateDirectory(m_Repertoire)
        m_Bag = New LicenceBag
        ' User settings are loaded with the localisation's language before any window opens.
        m_Bag.UserGlobalSettings.Load(m_Bag.Local.Language)
        m_Bag.LicenceManager.Charger_Licences_Serveur(m_Repertoire)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Form IsNot Nothing Then m_Form.Dispose()
        Directory.Delete(m_Repertoire, True)
    End Sub

#Region " Outils "

    ' Licence écrite par le Kernel, puis ses utilisateurs (qu'aucune clé valide ne permet d'ajouter ici) posés dans le fichier
    Private Function Ecrire_Licence(Optional ByVal p_Password As String = "", Optional ByVal p_Cnx As Integer = 0, Optional ByVal p_Cle As XElement = Nothing) As String
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Initialiser_Nouvelle_Licence()
        l_Licence.Nom_Produit = "Produit" : l_Licence.LIC_IL = 3 : l_Licence.LIC_VL = 1 : l_Licence.LIC_NC = 7
        l_Licence.Description = "Atelier"
        l_Licence.Version_Application = claGlobalInfo.Version_Produit
        ' The password is set only when one is given, so the default licence stays unprotected.
        If p_Password <> "" Then l_Licence.Modifier_Password(p_Password)
        Assert.True(m_Bag.LicenceManager.Ecrire_Fichier_Licence(l_Licence, False), l_Licence.Message_Erreur)
        Dim l_Path As String = l_Licence.Path_SLN

        Dim l_Doc As XDocument = XDocument.Load(l_Path)
        ' The optional key element is used by the test with the expired temporary key.
        If p_Cle IsNot Nothing Then l_Doc.Root.Element("Cles").Add(p_Cle)
        ' Two permanent users, Id 3 on PC1 and Id 5 on PC2, so grid rows can be found by login and
        ' checked against the file.
        l_Doc.Root.Element("Users").Add(
            <User Id="3" Nom="Martin" Prenom="Luc" WindowsName="lmartin" MachineName="PC1" Site="Lyon" Hors_Contingent="false" Temporaire="false"/>,
            <User Id="5" Nom="Durand" Prenom="Eve" WindowsName="edurand" MachineName="PC2" Site="" Hors_Contingent="false" Temporaire="false"/>)
        l_Doc.Save(l_Path)
        If p_Cnx > 0 Then
            ' Line i names machine PC1 when i is even and PC9 otherwise, and user 3's login when i
            ' is a multiple of 3.
            File.WriteAllLines(Path.ChangeExtension(l_Path, ".cnx"), Enumerable.Range(1, p_Cnx).Select(
                Function(i) String.Format("2024-01-01 08:00:00{0}u{1}{0}{2}{0}{3}{0}{4}{0}00-11{0}SRV", vbTab, i, If(i Mod 2 = 0, "PC1", "PC9"), l_Path, If(i Mod 3 = 0, "lmartin", "autre"))))
        End If
        Return l_Path
    End Function

    ' Ouvre la licence comme frmMain.Action_Modifier_Configuration
    Private Function Ouvrir(ByVal p_Path As String) As Boolean
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Charger_Fichier_Licence(p_Path)
        m_Form = New frmLicenceNommee(m_Bag, l_Licence, True)
        ' A False result, as after a cancelled password prompt, leaves the form unshown but still
        ' in m_Form for Dispose.
        If Not m_Form.Formulaire_Configurer() Then Return False
        m_Form.WindowState = FormWindowState.Normal
        m_Form.Show()
        ' DoEvents processes the messages queued by Show, so the grid and controls are ready
        ' before the tests read them.
        Application.DoEvents()
        Return True
    End Function

    Private ReadOnly Property Grille As CalreVo.Controls.VSDataGridView
        Get
            Return Membre(Of CalreVo.Controls.VSDataGridView)(m_Form, "ResultsGrid")
        End Get
    End Property

    Private ReadOnly Property Controleur As claControleurLicenceNommee
        Get
            ' The controller is a private field of the form, reached by its name.
            Return Membre(Of claControleurLicenceNommee)(m_Form, "_licenceController")
        End Get
    End Property

    Private Sub Cliquer(ByVal p_Form As Object, ByVal p_Nom As String)
        Dim l_Controle As Object = Membre(p_Form, p_Nom)
        ' Anything that is not a Button is cast to ToolStripItem, so any other control type throws
        ' InvalidCastException; DoEvents then lets the effects of the click be processed.
        If TypeOf l_Controle Is Button Then CType(l_Controle, Button).PerformClick() Else CType(l_Controle, ToolStripItem).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Saisir(ByVal p_Nom As String, ByVal p_Texte As String) As Action(Of Form)
        ' Saisir and Clic build handlers for one dialog, which the tests combine through Puis.
        Return Sub(f) Membre(Of CalreVo.Controls.VSTextBox)(f, p_Nom).BoxText = p_Texte
    End Function

    Private Function Clic(ByVal p_Nom As String) As Action(Of Form)
        Return Sub(f) Membre(Of Button)(f, p_Nom).PerformClick()
    End Function

    Private Function Utilisateurs_Du_Fichier(ByVal p_Path As String) As String()
        ' Returns the users as login/Nom pairs in document order, read from the saved file rather
        ' than from the window.
        Return XDocument.Load(p_Path).Root.Element("Users").Elements("User").Select(Function(u) u.@WindowsName & "/" & u.@Nom).ToArray
    End Function

    Private Sub Selectionner(ByVal p_Ligne As Integer)
        Grille.ClearSelection()
        ' CurrentCell is set in the first visible column, because DataGridView throws when the
        ' current cell is in a hidden column.
        Grille.CurrentCell = Grille.Rows(p_Ligne).Cells(Grille.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.Visible).Index)
        Grille.Rows(p_Ligne).Selected = True
        Application.DoEvents()
    End Sub

    Private Function Ligne_De(ByVal p_Login As String) As Integer
        ' The row is found through the column bound to Windows_Name rather than by position; First
        ' throws if the login is absent.
        Return Grille.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(Grille.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "Windows_Name").Index).Value) = p_Login).Index
    End Function

#End Region

#Region " Les travaux de la fenêtre "

    <Fact>
    Public Sub Ouvrir_une_licence_protegee_demande_son_mot_de_passe_puis_montre_ses_utilisateurs()
        Dim l_Path As String = Ecrire_Licence("secret")

        Dim l_Ouverte As Boolean = True
        ' First round: a wrong password, one error message answered with OK, then Cancel, so
        ' Ouvrir returns False.
        Dim l_Messages As List(Of String) = Avec_Reponses(Sub() l_Ouverte = Ouvrir(l_Path),
                      Puis(Saisir("PasswordTextBox", "faux"), Clic("OkButton")), Repondre(DialogResult.OK), Clic("CancelButton"))
        Assert.False(l_Ouverte)
        Assert.Equal({"Mot de passe incorrect."}, l_Messages)
        ' The first window is disposed before Ouvrir replaces m_Form.
        m_Form.Dispose()

        Avec_Reponses(Sub() l_Ouverte = Ouvrir(l_Path), Puis(Saisir("PasswordTextBox", "secret"), Clic("OkButton")))
        Assert.True(l_Ouverte)
        ' The customer box shows LIC_NC, which is 7.
        Assert.Equal("7", CStr(Membre(Of CalreVo.Controls.VSTextBox)(m_Form, "CustomerTextBox").Value))
        Assert.Equal("Atelier", Membre(Of CalreVo.Controls.VSTextBox)(m_Form, "LicenceNameTextBox").BoxText)
        Assert.Equal(2, Grille.Rows.Count)
        ' aucune clé valide : aucune ligne ne peut être ajoutée
        Assert.False(Membre(Of ToolStripButton)(m_Form, "ts_btn_Liste_Nouveau").Enabled)
    End Sub

    <Fact>
    Public Sub Modifier_un_utilisateur_par_double_clic_puis_sauvegarder_et_fermer()
        Dim l_Path As String = Ecrire_Licence()
        Assert.True(Ouvrir(l_Path))
        Dim l_Ligne As Integer = Ligne_De("edurand")
        Selectionner(l_Ligne)

        ' The grid's protected OnCellMouseDoubleClick is invoked by reflection for column 3 of the
        ' selected row, with a left-button event of two clicks.
        Dim l_DoubleClic As MethodInfo = GetType(DataGridView).GetMethod("OnCellMouseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic)
        Avec_Reponses(Sub() l_DoubleClic.Invoke(Grille, {New DataGridViewCellMouseEventArgs(3, l_Ligne, 1, 1, New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0))}),
                      Puis(Saisir("NomTextBox", "Dupont"), Saisir("MachineNameTextBox", "PC3"), Clic("OkButton")))
        ' Accepting the user form marks the controller as modified.
        Assert.True(Controleur.EstModifie)

        Dim l_Licence As ClaLicenceNommee = Membre(Of ClaLicenceNommee)(m_Form, "_namedLicence")
        ' EditButton saves and closes the window, after which the licence object is no longer
        ' loaded.
        Cliquer(m_Form, "EditButton")
        Assert.False(m_Form.Visible)
        Assert.False(l_Licence.Fichier_charge)
        Assert.Equal({"lmartin/Martin", "edurand/Dupont"}, Utilisateurs_Du_Fichier(l_Path))
        ' User 5 is last in the file and keeps the edit to its machine.
        Assert.Equal("PC3", XDocument.Load(l_Path).Root.Element("Users").Elements("User").Last().@MachineName)
    End Sub

    <Fact>
    Public Sub Supprimer_un_utilisateur_apres_confirmation_puis_fermer_en_enregistrant()
        Dim l_Path As String = Ecrire_Licence()
        Assert.True(Ouvrir(l_Path))
        Selectionner(Ligne_De("lmartin"))

        ' The delete needs confirmation: No keeps both rows, and Yes removes the selected one.
        Avec_Reponses(Sub() Cliquer(m_Form, "SaveToolButton"), Repondre(DialogResult.No))
        Assert.Equal(2, Grille.Rows.Count)
        Avec_Reponses(Sub() Cliquer(m_Form, "SaveToolButton"), Repondre(DialogResult.Yes))
        Assert.Equal(1, Grille.Rows.Count)

        ' fermer : la fenêtre demande d'enregistrer
        Avec_Reponses(Sub() Cliquer(m_Form, "btn_Fermer"), Repondre(DialogResult.Yes))
        ' Only user 5 remains in the file after closing with Yes.
        Assert.Equal({"edurand/Durand"}, Utilisateurs_Du_Fichier(l_Path))
    End Sub

    <Fact>
    Public Sub Historique_des_connexions_d_une_ligne_filtre_sa_machine_et_son_login()
        Dim l_Path As String = Ecrire_Licence(p_Cnx:=6)
        Assert.True(Ouvrir(l_Path))
        Selectionner(Ligne_De("lmartin"))

        Dim l_Lignes As Integer = -1
        Avec_Reponses(Sub() Cliquer(m_Form, "RefreshToolButton"),
                      Sub(f)
                          ' mview is the history dialog's filtered view; its Count is read before
                          ' the dialog closes.
                          l_Lignes = Membre(Of DataView)(f, "mview").Count
                          f.Close()
                      End Sub)
        Assert.Equal(4, l_Lignes)
    End Sub

    <Fact>
    Public Sub Historique_des_connexions_purge_au_dela_de_1000_lignes()
        ' 1005 lines put the journal over the 1000-line limit, so the purge button is enabled.
        Dim l_Path As String = Ecrire_Licence(p_Cnx:=1005)
        Assert.True(Ouvrir(l_Path))

        Avec_Reponses(Sub() Cliquer(m_Form, "ReportButton"),
                      Sub(f)
                          Dim l_Purge As Button = Membre(Of Button)(f, "PurgeButton")
                          Assert.True(l_Purge.Enabled)
                          l_Purge.PerformClick()
                          Application.DoEvents()
                          ' la grille montre le journal relu
                          Assert.True(Membre(Of DataGrid)(f, "HistoryGrid").VisibleRowCount > 0)
                          f.Close()
                      End Sub,
                      Repondre(DialogResult.Yes), Repondre(DialogResult.OK))
        Assert.Equal(1000, File.ReadAllLines(Path.ChangeExtension(l_Path, ".cnx")).Length)
    End Sub

    <Fact>
    Public Sub Nom_de_configuration_obligatoire_puis_renomme()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Avec_Reponses(Sub() Cliquer(m_Form, "CancelButton"),
                      Puis(Saisir("NameTextBox", " "), Clic("OkButton")), Repondre(DialogResult.OK),
                      Puis(Saisir("NameTextBox", "Bureau"), Saisir("MemoTextBox", "note"), Clic("OkButton")))
        Assert.Equal("Bureau", Membre(Of CalreVo.Controls.VSTextBox)(m_Form, "LicenceNameTextBox").BoxText)
        Assert.Equal("note", Controleur.Memo_Configuration)
        Assert.True(Controleur.EstModifie)
    End Sub

    <Fact>
    Public Sub Options_de_la_licence_rendues_au_controleur()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Avec_Reponses(Sub() Cliquer(m_Form, "OptionsButton"),
                      Puis(Sub(f) Membre(f, "SelectAllCheckBox").Checked = True, Saisir("SiteTextBox", "Lyon"), Clic("OkButton")))
        Assert.True(Controleur.Selectionner_Toutes_Options)
        Assert.Equal("Lyon", Controleur.Site_Par_Defaut)
    End Sub

    <Fact>
    Public Sub Mot_de_passe_change_apres_confirmation_d_au_moins_3_caracteres()
        Assert.True(Ouvrir(Ecrire_Licence()))
        ' Three entries: a mismatched confirmation and then a 2-character password are each
        ' refused with one message, and a matching 3-character password is accepted.
        Dim l_Messages As List(Of String) = Avec_Reponses(Sub() Cliquer(m_Form, "AddButton"),
                      Puis(Saisir("PasswordTextBox", "abc"), Saisir("ConfirmTextBox", "abd"), Clic("OkButton")), Repondre(DialogResult.OK),
                      Puis(Saisir("PasswordTextBox", "ab"), Saisir("ConfirmTextBox", "ab"), Clic("OkButton")), Repondre(DialogResult.OK),
                      Puis(Saisir("PasswordTextBox", "abc"), Saisir("ConfirmTextBox", "abc"), Clic("OkButton")))
        Assert.Equal(2, l_Messages.Count)
        Assert.True(Controleur.EstProtege)
        Assert.True(Controleur.Controle_Securite("abc"))
    End Sub

    <Fact>
    Public Sub Mode_VSW_refuse_un_code_faux()
        Assert.True(Ouvrir(Ecrire_Licence()))
        ' RemoveButton opens the VSW code prompt; a wrong code gives a message, and neither the
        ' controller nor the manager switches mode.
        Avec_Reponses(Sub() Cliquer(m_Form, "RemoveButton"),
                      Puis(Saisir("PasswordTextBox", "1234"), Clic("OkButton")), Repondre(DialogResult.OK))
        Assert.False(Controleur.ModeVSW)
        Assert.False(m_Bag.LicenceManager.Mode_VSW)
        ' la liste des serveurs n'est offerte qu'en mode VSW
        Assert.False(Membre(Of Button)(m_Form, "ValidateButton").Visible)
    End Sub

    <Fact>
    Public Sub Sauvegarder_avec_une_cle_temporaire_perimee_propose_de_la_retirer()
        ' The temporary key's DL_Date is long past, which the window treats as expired.
        Dim l_Path As String = Ecrire_Licence(p_Cle:=<Cle CA="A-BCDE" Partie="1" Temporaire="true" DL_Date="2001-01-01T00:00:00"/>)
        Assert.True(Ouvrir(l_Path))
        ' clé temporaire échue : date en rouge
        Assert.Equal(Color.Red, Membre(Of CalreVo.Controls.VSTextBox)(m_Form, "ProductTextBox").BoxRoBackColor)

        ' Cancel on the removal proposal keeps the window open; Yes removes the key, saves and
        ' closes, leaving Cles empty.
        Avec_Reponses(Sub() Cliquer(m_Form, "EditButton"), Repondre(DialogResult.Cancel))
        Assert.True(m_Form.Visible)
        Avec_Reponses(Sub() Cliquer(m_Form, "EditButton"), Repondre(DialogResult.Yes))
        Assert.False(m_Form.Visible)
        Assert.Empty(XDocument.Load(l_Path).Root.Element("Cles").Elements())
    End Sub

    <Fact>
    Public Sub Cles_d_activation_affichees_et_saisie_d_une_cle_ouverte()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Dim l_Ouvertes As New List(Of String)
        ' Records the type of each dialog that opens and then closes it, so the order of the two
        ' buttons' dialogs can be checked.
        Dim l_Fermer As Action(Of Form) = Sub(f)
                                              l_Ouvertes.Add(f.GetType().Name)
                                              f.Close()
                                          End Sub
        Avec_Reponses(Sub() Cliquer(m_Form, "ImportButton"), l_Fermer)
        Avec_Reponses(Sub() Cliquer(m_Form, "PrintButton"), l_Fermer)
        Assert.Equal({"frmClesLicenceNommee", "frmCleActivationLN"}, l_Ouvertes)
    End Sub

    <Fact>
    Public Sub Export_csv_de_la_grille_par_le_menu_d_export()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Dim l_Fichier As String = Path.Combine(m_Repertoire, "export.csv")
        Dim l_Item As ToolStripItem = Membre(Of ToolStripSplitButton)(m_Form, "PrintSplitButton").DropDownItems.Cast(Of ToolStripItem).
            First(Function(i) i.Tag.Equals(VLA_AppData.eTypeExportFichier.CSV_pointvirgule))
        ' The save dialog receives the file name, then a single message reports the end of the
        ' export.
        Dim l_Messages As List(Of String) = Avec_Reponses(Sub() l_Item.PerformClick(), Enregistrer_Sous(l_Fichier), Repondre(DialogResult.OK))
        Assert.Equal({"L'exportation est terminée."}, l_Messages)
        Dim l_Lignes() As String = File.ReadAllLines(l_Fichier)
        ' Four lines are expected for the two users.
        Assert.Equal(4, l_Lignes.Length)
        Assert.Contains(l_Lignes, Function(l) l.Contains("lmartin") AndAlso l.Contains("PC1"))
    End Sub

    ' Export vers le tableur (Excel) après un dialogue : ni erreur sur la colonne d'en-tête sans valeur, ni totaux
    ' effacés par Mono (qui désactive la fenêtre pendant le dialogue)
    <Fact>
    Public Sub Export_tableur_apres_un_dialogue_avec_ses_lignes_et_ses_totaux()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Avec_Reponses(Sub() Cliquer(m_Form, "OptionsButton"), Repondre(DialogResult.Cancel))

        Dim l_Erreurs As New List(Of String)
        ' The Windows Forms timer ticks on the UI thread every 100 ms while the export runs,
        ' closing any MessageBoxForm and keeping its text, so an error box shows up as a failure
        ' instead of blocking the test.
        Using l_Timer As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler l_Timer.Tick, Sub()
                                         For Each l_Boite As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList
                                             l_Erreurs.Add(CStr(Membre(l_Boite, "msgbox_text")))
                                             l_Boite.Close()
                                         Next
                                     End Sub
            ' PerformButtonClick runs the split button's main action, the spreadsheet export,
            ' rather than one of its menu items.
            Membre(Of ToolStripSplitButton)(m_Form, "PrintSplitButton").PerformButtonClick()
        End Using
        Assert.Empty(l_Erreurs)
        ' The last created application instance holds the sheet that was just exported.
        Dim l_Feuille As Stubs.ExcelWorksheet = Stubs.ExcelApplication.Instances.Last().Workbooks(1).Worksheets(1)
        ' The user rows land on sheet rows 6 and 7, column 3, in either order.
        Assert.Contains("lmartin", {l_Feuille.Cells(6, 3).Value, l_Feuille.Cells(7, 3).Value})
        ' Row 8, column 2 holds the total for the two users.
        Assert.Equal("2 / 0", l_Feuille.Cells(8, 2).Value)
    End Sub

    ' Répond à la boîte "Enregistrer sous" de Mono : nom du fichier puis bouton d'enregistrement
    Private Shared Function Enregistrer_Sous(ByVal p_Fichier As String) As Action(Of Form)
        Return Sub(f)
                   Dim l_Controles As New List(Of Control)
                   ' A stack walks every nested control, since the file name box and the Save
                   ' button sit inside containers.
                   Dim l_Pile As New Stack(Of Control)({f})
                   While l_Pile.Count > 0
                       For Each l_Enfant As Control In l_Pile.Pop().Controls
                           l_Controles.Add(l_Enfant)
                           l_Pile.Push(l_Enfant)
                       Next
                   End While
                   ' The editable combo box (DropDown style) is the file name field.
                   l_Controles.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = p_Fichier
                   l_Controles.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
               End Sub
    End Function

#End Region

#Region " Les règles "

    <Fact>
    Public Sub Jetons_et_lignes_refuses_sans_quota()
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Charger_Fichier_Licence(Ecrire_Licence())
        ' The controller is built without a window; getDataSetLicence fills it before the quota
        ' checks.
        Dim l_Controleur As New claControleurLicenceNommee(m_Bag, l_Licence)
        l_Controleur.getDataSetLicence()

        ' With no activation key there is no quota, so tokens are refused, both permanent and
        ' temporary, and no line can be added.
        Assert.False(l_Controleur.PrendJeton(3, 1, False))
        Assert.False(l_Controleur.PrendJeton(3, 1, True))
        Assert.False(l_Controleur.PeutAjouterPermanent())
        Assert.False(l_Controleur.PeutAjouterTemporaire())
        Assert.False(l_Controleur.Ajoute_Licence(New claXMLServeurLNUser With {.WindowsName = "nouveau"}))
    End Sub

    <Fact>
    Public Sub Doublon_et_login_vide_refuses_par_la_fiche_utilisateur()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Dim l_Fiche As New frmDetailLicenceNommee(m_Bag, Controleur)
        ' The form edits user 5, found by the Num_Ordre value of its grid row.
        l_Fiche.Configurer_Formulaire(VLA_AppData.eModeSaisie.EditionService, Nothing, CInt(Grille.Rows(Ligne_De("edurand")).Cells(Grille.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "Num_Ordre").Index).Value))
        Dim l_Messages As List(Of String) = Avec_Reponses(Sub() l_Fiche.ShowDialog(),
                      Puis(Saisir("WindowsNameTextBox", ""), Clic("OkButton")), Repondre(DialogResult.OK),
                      Puis(Saisir("WindowsNameTextBox", "lmartin"), Saisir("MachineNameTextBox", "PC1"), Clic("OkButton")), Repondre(DialogResult.OK),
                      Clic("CancelButton"))
        ' An empty login and a duplicate of user 3's login and machine each give one message;
        ' Cancel then leaves user 5 and the modified flag untouched.
        Assert.Equal(2, l_Messages.Count)
        Assert.Equal("edurand", Controleur.Licence(5).WindowsName)
        Assert.False(Controleur.EstModifie)
    End Sub

    <Fact>
    Public Sub Desactiver_puis_activer_des_lignes()
        Assert.True(Ouvrir(Ecrire_Licence()))
        Selectionner(Ligne_De("lmartin"))

        ' HelpMenuItem deactivates the selected row after confirmation; No leaves Date_Suppression
        ' at Date.MinValue.
        Avec_Reponses(Sub() Cliquer(m_Form, "HelpMenuItem"), Repondre(DialogResult.No))
        Assert.Equal(Date.MinValue, Controleur.Licence(3).Date_Suppression)
        Avec_Reponses(Sub() Cliquer(m_Form, "HelpMenuItem"), Repondre(DialogResult.Yes))
        Assert.True(Controleur.Licence(3).Date_Suppression > Date.MinValue)
        ' Only the selected row is affected.
        Assert.Equal(Date.MinValue, Controleur.Licence(5).Date_Suppression)
        Assert.True(Controleur.EstModifie)
        ' ExportMenuItem reactivates the row after Yes, resetting Date_Suppression.
        Avec_Reponses(Sub() Cliquer(m_Form, "ExportMenuItem"), Repondre(DialogResult.Yes))
        Assert.Equal(Date.MinValue, Controleur.Licence(3).Date_Suppression)
    End Sub

#End Region

End Class
