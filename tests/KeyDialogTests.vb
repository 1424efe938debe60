Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports CalreVo.Kernel
Imports Volume_Licence_Administration
Imports Xunit

' Les dialogues des clés d'activation (frmCleActivationLN, frmClesLicenceNommee), ouverts comme le programme les ouvre.
' Toute clé est refusée ici (le procédé de clés de l'éditeur n'est pas disponible) : les essais finissent sur ce refus.
Public Class KeyDialogTests
    Implements IDisposable

    ''' <summary>
    ''' Each key is 37 characters, which Grouper_CA splits into ten groups (1 + 9 x 4); the two keys
    ''' together make the 74 characters of the paste test.
    ''' </summary>
    Private Const CLE_1 As String = "A23B4C5D6E7F8G9H0J1K2M3N4P5Q6R7S8T9V0"
    Private Const CLE_2 As String = "W1X2Y3Z4A5B6C7D8E9F0G1H2J3K4M5N6P7Q8R"

    Private ReadOnly m_Repertoire As String = Path.Combine(Path.GetTempPath(), "key_dialogs_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Built for each test in the constructor, with its licence manager loaded on the empty
    ''' temporary directory; the load result is not checked.
    ''' </summary>
    Private ReadOnly m_Bag As LicenceBag

    Public Sub New()
        Directory.CreateDirectory(m_Repertoire)
        m_Bag = New LicenceBag
        m_Bag.LicenceManager.Charger_Licences_Serveur(m_Repertoire)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Repertoire, True)
    End Sub

#Region " Outils "

    ' Ouvre le dialogue de saisie comme la fenêtre principale (Nouveau) ; p_Pendant s'y joue puis il se ferme
    Private Sub Saisir_Nouvelle_Licence(ByVal p_Pendant As Action(Of frmCleActivationLN))
        ' The new licence is only initialised and never written, which is why the dialog tests can
        ' expect the directory to stay empty.
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Initialiser_Nouvelle_Licence()
        Using l_Form As New frmCleActivationLN(m_Bag, l_Licence, Nothing, "Création d'une nouvelle licence", True)
            l_Form.Formulaire_Configurer()
            ' ShowDialog blocks, so the checks run from the handler while the dialog is shown;
            ' closing the dialog if it is still visible lets ShowDialog return and Using dispose
            ' the form.
            Avec_Reponses(Sub() l_Form.ShowDialog(), Sub(f)
                                                         p_Pendant(l_Form)
                                                         If l_Form.Visible Then l_Form.Close()
                                                     End Sub)
        End Using
    End Sub

    ' Les dix groupes d'une partie de clé, dans l'ordre de saisie
    Private Shared Function Partie(ByVal p_Form As Form, ByVal p_Partie As Integer) As String
        ' The control names are listed in entry order, not in the order of their numbers, and part
        ' 2 uses the Box names instead of the TextBox names.
        Dim l_Noms As String() = If(p_Partie = 1,
            {"KeyPart5TextBox", "KeyTextBox", "KeyPart10TextBox", "KeyPart9TextBox", "KeyPart8TextBox", "KeyPart7TextBox", "KeyPart1TextBox", "KeyPart6TextBox", "KeyPart4TextBox", "KeyPart3TextBox"},
            {"KeyPart4Box", "KeyPart10Box", "KeyPart9Box", "KeyPart8Box", "KeyPart7Box", "KeyPart6Box", "KeyPart1Box", "KeyPart5Box", "KeyPart3Box", "KeyPart2Box"})
        ' Joining with - means an empty part reads as nine dashes, the value the tests use for an
        ' untouched part.
        Return String.Join("-", l_Noms.Select(Function(n) Membre(Of TextBox)(p_Form, n).Text))
    End Function

    ' Frappe dans le contrôle qui a le focus, là où le curseur se trouve
    Private Shared Sub Taper(ByVal p_Form As Form, ByVal p_Texte As String)
        For Each l_Car As Char In p_Texte
            ' Each character is sent as a WM_CHAR message (&H102) with its code, so it goes
            ' through the control's own key handling, including the move to the next group.
            Envoyer(p_Form.ActiveControl, &H102, AscW(l_Car), 0)
        Next
    End Sub

    ' Licence écrite par le Kernel avec une clé permanente saisie (refusée : aucune clé valide n'existe ici),
    ' puis une clé temporaire posée dans le fichier
    Private Function Ecrire_Licence_Avec_Cles() As String
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Initialiser_Nouvelle_Licence()
        l_Licence.Nom_Produit = "Produit" : l_Licence.Nom_Version = "V2" : l_Licence.LIC_IL = 3 : l_Licence.LIC_VL = 1 : l_Licence.LIC_NC = 7
        ' Declarer_CA returns the key object even when the key is refused; its Message_Erreur
        ' holds the refusal text the tests compare with.
        Dim l_CA As ClaCleActivation = m_Bag.LicenceManager.Declarer_CA(l_Licence, CLE_1, 1)
        l_CA.Description = "Clé du siège"
        l_Licence.Ajouter_CA(l_CA)
        ' Writing through the manager first gives the licence its Path_SLN; the temporary key is
        ' then added straight to the XML.
        Assert.True(m_Bag.LicenceManager.Ecrire_Fichier_Licence(l_Licence, False), l_Licence.Message_Erreur)
        Dim l_Doc As XDocument = XDocument.Load(l_Licence.Path_SLN)
        ' The key is stored grouped, for part 1, with a DL_Date that the key dialog later shows as
        ' its last-contact date.
        l_Doc.Root.Element("Cles").Add(<Cle CA=<%= Grouper(CLE_2) %> Partie="1" Temporaire="true" DL_Date="2040-05-31T00:00:00">Clé provisoire</Cle>)
        l_Doc.Save(l_Licence.Path_SLN)
        Return l_Licence.Path_SLN
    End Function

#End Region

    <Fact>
    Public Sub Coller_74_caracteres_coupe_en_deux_parties_la_premiere_refusee()
        ' The clipboard holds two grouped keys on separate lines, which the paste must split
        ' between part 1 and part 2.
        Clipboard.SetDataObject(Grouper(CLE_1) & vbCrLf & Grouper(CLE_2))
        ' The refusal text is produced by the Kernel for the same key and part, so the label is
        ' checked against it rather than against a literal.
        Dim l_Refus As String = m_Bag.LicenceManager.Declarer_CA(m_Bag.LicenceManager.Initialiser_Nouvelle_Licence(), CLE_1, 1).Message_Erreur

        Saisir_Nouvelle_Licence(Sub(f)
                                    Membre(Of Button)(f, "SecondaryButton").PerformClick()
                                    ' La première partie reçoit les 37 premiers caractères en dix groupes (1 + 9 x 4)
                                    Assert.Equal(Grouper(CLE_1), Partie(f, 1))
                                    Assert.Equal(l_Refus, Membre(Of Label)(f, "KeyPart3Label").Text)
                                    ' Partie 1 refusée : la seconde reste vide et la validation fermée
                                    Assert.Equal("---------", Partie(f, 2))
                                    Assert.False(Membre(Of Button)(f, "CancelButton").Enabled)
                                End Sub)
        Assert.Empty(Directory.GetFiles(m_Repertoire))
    End Sub

    <Fact>
    Public Sub Presse_papier_sans_cle_donne_le_message()
        ' The expected message comes from the same text table rather than from a literal.
        Dim l_Attendu As String = m_Bag.Local.GetText(0, "Clef La presse-papier ne contient pas une clef d'activation", "La1013")
        Dim l_Textes As New List(Of String)

        Saisir_Nouvelle_Licence(Sub(f)
                                    ' First a text with digits but no key, then an empty
                                    ' clipboard: each paste shows the message once, and each is
                                    ' answered with OK.
                                    Clipboard.SetDataObject("Bonjour, voici la clé : 12-34")
                                    l_Textes.AddRange(Avec_Reponses(Sub() Membre(Of Button)(f, "SecondaryButton").PerformClick(), Repondre(DialogResult.OK)))
                                    Clipboard.Clear()
                                    l_Textes.AddRange(Avec_Reponses(Sub() Membre(Of Button)(f, "SecondaryButton").PerformClick(), Repondre(DialogResult.OK)))
                                    Assert.Equal("---------", Partie(f, 1))
                                End Sub)
        Assert.Equal({l_Attendu, l_Attendu}, l_Textes)
    End Sub

    <Fact>
    Public Sub Cle_tapee_groupe_par_groupe_refusee_puis_Echap()
        Dim l_Refus As String = m_Bag.LicenceManager.Declarer_CA(m_Bag.LicenceManager.Initialiser_Nouvelle_Licence(), CLE_1, 1).Message_Erreur

        Saisir_Nouvelle_Licence(
            Sub(f)
                ' DoEvents lets the focus change be processed before the characters are sent to
                ' ActiveControl.
                Membre(Of TextBox)(f, "KeyPart5TextBox").Focus()
                Application.DoEvents()
                ' Caractères hors base 32 ignorés, 'o' lu comme '0' ; le curseur passe seul au groupe suivant
                Taper(f, "-a2I3b4c-5d6eL7f8g9h" & "o" & "j1k2m3n4p5q6r7s8t9v0")
                Assert.Equal(Grouper(CLE_1), Partie(f, 1))
                Assert.Equal(l_Refus, Membre(Of Label)(f, "KeyPart3Label").Text)
                Assert.False(Membre(Of Button)(f, "CancelButton").Enabled)
                Assert.Same(Membre(Of TextBox)(f, "KeyPart5TextBox"), f.ActiveControl)   ' refusée : retour au premier groupe
                ' The form's protected OnKeyDown is called by reflection with Escape, which leaves
                ' DialogResult at Cancel.
                GetType(Form).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {New KeyEventArgs(Keys.Escape)})
                Assert.Equal(DialogResult.Cancel, f.DialogResult)
            End Sub)

        Assert.Empty(Directory.GetFiles(m_Repertoire))
    End Sub

    <Fact>
    Public Sub Code_du_poste_copie_dans_le_presse_papier()
        ' Clearing first ensures that the text read afterwards was put there by the button.
        Clipboard.Clear()
        Saisir_Nouvelle_Licence(Sub(f) Membre(Of Button)(f, "PrimaryButton").PerformClick())
        Assert.Equal(m_Bag.LicenceManager.ClePoste.CP, Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub Cles_affichees_avec_leur_statut_ouvertes_puis_suppression_absente_apres_enregistrement()
        ' The file holds the refused permanent key and the temporary key, both for part 1.
        Dim l_Licence As ClaLicenceNommee = m_Bag.LicenceManager.Charger_Fichier_Licence(Ecrire_Licence_Avec_Cles())
        Dim l_Cles As New frmClesLicenceNommee(m_Bag, l_Licence, True)   ' comme frmLicenceNommee.f_Action_Voir_Licence
        l_Cles.Formulaire_Configurer()
        Dim l_Vues As New List(Of String)
        Dim l_Confirmation As String = Nothing

        Avec_Reponses(Sub() l_Cles.ShowDialog(),
                      Sub(f)
                          ' The first workstation group is ClePoste.CP up to its first dash.
                          Assert.Equal(m_Bag.LicenceManager.ClePoste.CP.Split("-"c)(0), Membre(Of Label)(f, "PosteKeyPart1").Text)
                          Assert.Equal({"Produit", "V2", "Clé du siège", "Clé provisoire"},
                                       {"ProductNameLabel", "VersionLabel", "ActivationDescriptionLabel", "TemporaryDescriptionLabel"}.Select(Function(n) Membre(Of Label)(f, n).Text))
                          Assert.StartsWith("Refusée", Membre(Of Label)(f, "ActivationStatusLabel").Text)
                          Assert.EndsWith(New Date(2040, 5, 31).ToShortDateString(), Membre(Of Label)(f, "TemporaryStatusLabel").Text)
                          ' Le titre (produit, nombre de postes) s'écrit : Mono n'écrit rien dans une étiquette plus basse que sa ligne
                          Dim l_Titre As Label = Membre(Of Label)(f, "TitleLabel")
                          ' The label is drawn into a bitmap of its own size, and its middle row
                          ' is compared with the top-left pixel; any differing pixel means text
                          ' was drawn.
                          Using l_Image As New Drawing.Bitmap(l_Titre.Width, l_Titre.Height)
                              l_Titre.DrawToBitmap(l_Image, l_Titre.ClientRectangle)
                              Assert.True(Enumerable.Range(0, l_Image.Width).Any(Function(x) l_Image.GetPixel(x, l_Image.Height \ 2) <> l_Image.GetPixel(0, 0)), l_Titre.Text)
                          End Using
                          ' La clé temporaire s'ouvre puis se referme (Annuler) ; la permanente s'ouvre et se supprime
                          Avec_Reponses(Sub() Membre(Of Button)(f, "TemporaryActivationButton").PerformClick(),
                                        Sub(c)
                                            ' Each opened key dialog records its part 1, so l_Vues
                                            ' shows the order in which the two dialogs were
                                            ' opened.
                                            l_Vues.Add(Partie(c, 1))
                                            Assert.Contains(New Date(2040, 5, 31).ToShortDateString(), Membre(Of Label)(c, "KeyPart3Label").Text)   ' date de dernier contact
                                            Membre(Of Button)(c, "OkButton").PerformClick()
                                        End Sub)
                          Avec_Reponses(Sub() Membre(Of Button)(f, "ActivationButton").PerformClick(),
                                        Sub(c)
                                            l_Vues.Add(Partie(c, 1))
                                            ' NextButton must raise exactly one message, answered
                                            ' with OK; Single throws if there is none or more than
                                            ' one.
                                            l_Confirmation = Avec_Reponses(Sub() Membre(Of Button)(c, "NextButton").PerformClick(), Repondre(DialogResult.OK)).Single()
                                            If c.Visible Then c.Close()
                                        End Sub)
                          ' With the permanent key removed, its button is hidden.
                          Assert.False(Membre(Of Button)(f, "ActivationButton").Visible)
                          f.Close()
                      End Sub)
        ' The form is not in a Using block, so it is disposed once ShowDialog has returned.
        l_Cles.Dispose()

        Assert.Equal({Grouper(CLE_2), Grouper(CLE_1)}, l_Vues)
        Assert.NotNull(l_Confirmation)
        ' The removal exists only in memory until the licence is written again.
        Assert.True(m_Bag.LicenceManager.Ecrire_Fichier_Licence(l_Licence, False), l_Licence.Message_Erreur)
        Dim l_Relue As ClaLicenceNommee = m_Bag.LicenceManager.Charger_Fichier_Licence(l_Licence.Path_SLN)
        Assert.True(l_Relue.Fichier_charge, l_Relue.Message_Erreur)
        ' Chercher_CA with False looks for a permanent key and with True for a temporary one; only
        ' the temporary key survives the reload.
        Assert.Null(l_Relue.Chercher_CA(1, False))
        Assert.Equal("Clé provisoire", l_Relue.Chercher_CA(1, True).Description)
    End Sub

    Private Shared Function Grouper(ByVal p_Cle As String) As String
        Return ClaCleActivation.Grouper_CA(p_Cle)
    End Function

End Class
