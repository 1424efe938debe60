Imports System.IO
Imports CalreVo.Kernel
Imports Xunit

''' <summary>
''' xUnit creates a new instance for each test, so every test gets its own directory from the field
''' initialiser, created by the constructor and removed with all its content by Dispose.
''' </summary>
Public Class KernelLicenceTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in "N" format is 32 hex digits without hyphens, which keeps the directories of
    ''' concurrent runs apart.
    ''' </summary>
    Private ReadOnly m_Repertoire As String = Path.Combine(Path.GetTempPath(), "kernel_licence_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_Repertoire)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Repertoire, True)
    End Sub

    ' Fichier de licence tel qu'un poste l'a écrit dans ce répertoire
    Private Function Ecrire_Fixture(ByVal p_Nom As String, ByVal p_Produit As String, ByVal p_IL As Integer, ByVal p_Cles As String) As String
        ' The file's own location goes into the Path attribute, so a copy made elsewhere still
        ' names the first location; Fichier_deplace_non_charge depends on this.
        Dim l_Path As String = Path.Combine(m_Repertoire, p_Nom & ".sln")
        ' The description spans two lines, user 3 holds one token for option 2 and has a machine,
        ' and user 5 is temporary with no machine or site; the loading tests assert on exactly
        ' these values.
        File.WriteAllText(l_Path,
            "<LicenceNommee Version_Application=""1.0.0"" Nom_Produit=""" & p_Produit & """ Nom_Version=""V1"" IL=""" & p_IL & """ VL=""1"" NC=""7"" NbParties=""1"" CRCE="""" Path=""" & l_Path & """ CP="""">" &
            "<Description>Siège" & vbLf & "Bâtiment B</Description><Memo>note</Memo><Password /><Parametres ToutesOptions=""true"" Site=""Lyon"" />" &
            "<Cles>" & p_Cles & "</Cles>" &
            "<Users>" &
            "<User Id=""3"" Nom=""Martin"" Prenom=""Luc"" WindowsName=""lmartin"" MachineName=""PC1"" Site=""Lyon"" DDU="""" Cpt_Utilisation=""4"" Hors_Contingent=""false"" Temporaire=""false"" Date_Suppression="""" User_Suppression=""""><Jeton Num_Option=""2"" Temporaire=""false"" /></User>" &
            "<User Id=""5"" Nom=""Durand"" Prenom=""Eve"" WindowsName=""edurand"" MachineName="""" Site="""" DDU="""" Cpt_Utilisation=""0"" Hors_Contingent=""false"" Temporaire=""true"" Date_Suppression="""" User_Suppression="""" />" &
            "</Users><Servers><Server Name=""SRV1"" /></Servers></LicenceNommee>")
        Return l_Path
    End Function

    <Fact>
    Public Sub Licence_ecrite_puis_relue_garde_users_jetons_serveurs_memo_et_password()
        Dim l_Manager As New claLicenceManagerServeurLN
        ' Loading the still-empty directory already succeeds, and the same manager then reads the
        ' single file.
        Assert.True(l_Manager.Charger_Licences_Serveur(m_Repertoire))
        Dim l_Path As String = Ecrire_Fixture("lic", "Produit A", 1, "")

        Dim l_Licence As ClaLicenceNommee = l_Manager.Charger_Fichier_Licence(l_Path)
        Assert.True(l_Licence.Fichier_charge, l_Licence.Message_Erreur)
        l_Licence.Memo = "mémo modifié"
        l_Licence.List_Servers.Add(New claXMLServeurLNServer With {.Name = "SRV2"})
        Assert.True(l_Licence.Modifier_Password("secret"))
        Assert.True(l_Manager.Ecrire_Fichier_Licence(l_Licence, False), l_Licence.Message_Erreur)
        ' The password set through Modifier_Password must not be stored as clear text.
        Assert.DoesNotContain("secret", File.ReadAllText(l_Path))

        Dim l_Relue As ClaLicenceNommee = l_Manager.Charger_Fichier_Licence(l_Path)
        Assert.True(l_Relue.Fichier_charge, l_Relue.Message_Erreur)
        Assert.Equal("mémo modifié", l_Relue.Memo)
        ' Servers are created through Name but compared through MachineName; the added server
        ' comes after the one read from the file.
        Assert.Equal({"SRV1", "SRV2"}, l_Relue.List_Servers.Select(Function(s) s.MachineName).ToArray)
        Assert.Equal({3, 5}, l_Relue.Dic_Users.Keys.ToArray)
        Assert.Equal("lmartin", l_Relue.Dic_Users(3).WindowsName)
        Assert.True(l_Relue.Dic_Users(5).Temporaire)
        ' Only user 3's non-temporary token for option 2 is counted, giving 1.
        Assert.Equal(1, l_Relue.Get_Nb_Jetons_Pris(2, False))
        Assert.True(l_Relue.Existe_Password())
        Assert.True(l_Relue.Controler_Password("secret"))
        Assert.False(l_Relue.Controler_Password("autre"))
        ' After the rejected password check, Message_Retour is no longer empty.
        Assert.NotEqual("", l_Relue.Message_Retour)
    End Sub

    <Fact>
    Public Sub Chargement_du_repertoire_une_ligne_par_fichier_avec_son_produit()
        Ecrire_Fixture("a", "Produit A", 1, "")
        Ecrire_Fixture("b", "Produit B", 2, "")
        ' A .sln file that is not XML does not make the directory load fail; it is only named in
        ' Message_Erreur.
        File.WriteAllText(Path.Combine(m_Repertoire, "c.sln"), "pas du xml")

        Dim l_Manager As New claLicenceManagerServeurLN
        Assert.True(l_Manager.Charger_Licences_Serveur(m_Repertoire))

        Dim l_Lignes = l_Manager.dsLicences.lic_licence.Cast(Of dsLicencesNommees.lic_licenceRow).ToList
        Assert.Equal(2, l_Lignes.Count)
        ' The rows are expected in file order, so the second row is b.sln and its parent product
        ' row carries its product name.
        Assert.Equal("Produit B", l_Lignes(1).GetParentRow(l_Manager.dsLicences.lic_licence.ParentRelations(0))("Nom_Produit"))
        Assert.Equal("Siège", l_Lignes(0)("Description_1ere_ligne"))
        ' With IL set to 1 and one non-temporary user, the column reads 1/0.
        Assert.Equal("1/0", l_Lignes(0)("str_Users_Perm"))
        Assert.Equal(2, l_Manager.dsLicences.Lic_Produit.Rows.Count)
        Assert.Contains("c.sln", l_Manager.Message_Erreur)

        ' A missing directory makes the load return False and leaves an error message.
        Assert.False(l_Manager.Charger_Licences_Serveur(Path.Combine(m_Repertoire, "absent")))
        Assert.NotEqual("", l_Manager.Message_Erreur)
    End Sub

    <Fact>
    Public Sub Fichier_deplace_non_charge()
        Dim l_Path As String = Ecrire_Fixture("lic", "Produit A", 1, "")
        Dim l_Autre As String = Path.Combine(m_Repertoire, "autre")
        Directory.CreateDirectory(l_Autre)
        ' The copy keeps the original's Path attribute, so loading it from the other directory
        ' flags it as moved and not loaded, yet its two users are still read.
        File.Copy(l_Path, Path.Combine(l_Autre, "lic.sln"))

        Dim l_Licence As ClaLicenceNommee = New claLicenceManagerServeurLN().Charger_Fichier_Licence(Path.Combine(l_Autre, "lic.sln"))
        Assert.False(l_Licence.Fichier_charge)
        Assert.True(l_Licence.Fichier_deplace)
        Assert.Equal(2, l_Licence.Dic_Users.Count)
    End Sub

    <Fact>
    Public Sub Epuration_du_journal_garde_les_connexions_les_plus_recentes()
        Dim l_Path As String = Ecrire_Fixture("lic", "Produit A", 1, "")
        ' Five lines, one per day from the first to the fifth, each a timestamp followed by six
        ' tab-separated fields with the licence path as the fourth.
        File.WriteAllLines(Path.ChangeExtension(l_Path, ".cnx"),
            Enumerable.Range(1, 5).Select(Function(j) String.Format("2024-03-0{0} 08:00:00" & vbTab & "user{0}" & vbTab & "PC{0}" & vbTab & "{1}" & vbTab & "dom\user{0}" & vbTab & "00-11" & vbTab & "SRV1", j, l_Path)))

        Dim l_Licence As ClaLicenceNommee = New claLicenceManagerServeurLN().Charger_Fichier_Licence(l_Path)
        Assert.Equal(5, l_Licence.Nb_Lignes_Journal_Connexions)
        Assert.Equal(#3/1/2024 8:00:00 AM#, l_Licence.Date_Debut_Journal_Connexions)

        ' Keeping the 3 most recent lines drops the first two days, so the journal then starts on
        ' the third day.
        Assert.True(l_Licence.Epurer_Fichier_Journal_Connexions(3))
        ' The counters are only refreshed by rereading the file after the purge.
        l_Licence.Lire_Fichier_Journal_Connexions()
        Assert.Equal(3, l_Licence.Nb_Lignes_Journal_Connexions)
        Assert.Equal(#3/3/2024 8:00:00 AM#, l_Licence.Date_Debut_Journal_Connexions)
        ' IDs count from 1 over the kept lines in file order, so ID 3 is the last line, user5.
        Assert.Equal("user5", l_Licence.dt_Cnx.Select("ID = 3")(0)("Utilisateur_Connecte"))
    End Sub

End Class
