Imports System.IO

''' <summary>
''' Gestion des licences pour un serveur central : les fichiers de licences nommées (.sln) d'un répertoire partagé.
''' </summary>
Public Class claLicenceManagerServeurLN
    Inherits ClaLicenceManagerRoot

    ''' <summary>
    ''' Each Charger_Licences_Serveur call clears and refills this one dataset, and dsLicences
    ''' returns the same instance, so anything bound to it sees every reload.
    ''' </summary>
    Private m_dsLicences As New dsLicencesNommees
    ''' <summary>
    ''' Built once with the object from the machine name; Declarer_CA passes its CP to every
    ''' activation key it checks.
    ''' </summary>
    Private m_ClePoste As New claClePosteRoot
    ''' <summary>
    ''' Set by Charger_Licences_Serveur even when the directory is missing; the write probe and
    ''' Ecrire_Fichier_Licence build their paths here, so they depend on a prior load.
    ''' </summary>
    Private m_Path_Repertoire_Serveur As String = ""
    Private m_Message_Erreur As String = ""

    Public Property Version_Application As String = ""
    ''' <summary>Mode VSW (code de déverrouillage saisi) : autorise les utilisateurs hors contingent</summary>
    Public Property Mode_VSW As Boolean

    Public ReadOnly Property Message_Erreur() As String
        Get
            Return m_Message_Erreur
        End Get
    End Property

    Public ReadOnly Property dsLicences() As dsLicencesNommees
        Get
            Return m_dsLicences
        End Get
    End Property

    Public ReadOnly Property ClePoste() As claClePosteRoot
        Get
            Return m_ClePoste
        End Get
    End Property

    Public ReadOnly Property Path_Repertoire_Serveur() As String
        Get
            Return m_Path_Repertoire_Serveur
        End Get
    End Property

    ''' <summary>
    ''' Charge dans dsLicences toutes les licences du répertoire (une ligne de lic_licence par fichier lisible, et leurs produits).
    ''' </summary>
    Public Function Charger_Licences_Serveur(ByVal p_Repertoire As String) As Boolean
        ' Reset before any check, so a failed load leaves an empty dataset and only this call's
        ' message.
        m_Message_Erreur = ""
        m_dsLicences.Clear()
        m_Path_Repertoire_Serveur = If(p_Repertoire, "")

        ' The Trim test rejects a path made only of spaces, which Directory.Exists would not catch
        ' by itself.
        If m_Path_Repertoire_Serveur.Trim.Length = 0 OrElse Not Directory.Exists(m_Path_Repertoire_Serveur) Then
            m_Message_Erreur = "Répertoire des licences introuvable : " & m_Path_Repertoire_Serveur
            Return False
        End If

        Try
            Dim l_Fichiers() As String = Directory.GetFiles(m_Path_Repertoire_Serveur, "*" & ClaLicenceNommee.EXTENSION_LICENCE)
            ' An ordinal, case-blind sort gives a repeatable file order, so products get the same
            ' Id_Produit on every load.
            Array.Sort(l_Fichiers, StringComparer.OrdinalIgnoreCase)
            For Each l_Fichier As String In l_Fichiers
                Dim l_Licence As New ClaLicenceNommee(Me)
                l_Licence.Lire_Fichier(l_Fichier)
                ' An unreadable file does not stop the loop: its message is added on its own line
                ' and the function still returns True, so callers must also check Message_Erreur.
                If l_Licence.Fichier_lu Then
                    Ajouter_Ligne_Licence(l_Licence)
                Else
                    m_Message_Erreur &= l_Licence.Message_Erreur & Environment.NewLine
                End If
            Next
            m_dsLicences.AcceptChanges()
        Catch ex As Exception
            ' An exception replaces the collected messages; rows added before it stay in the
            ' dataset, not yet accepted.
            m_Message_Erreur = "Chargement des licences impossible (" & m_Path_Repertoire_Serveur & ") : " & ex.Message
            Return False
        End Try

        Return True
    End Function

    Private Sub Ajouter_Ligne_Licence(ByVal p_Licence As ClaLicenceNommee)
        Dim l_Cle_Produit As String = Construire_Cle_Produit(p_Licence.LIC_IL, p_Licence.LIC_VL)
        ' Products are shared by key: licences for (IL 5, VL 2), (IL 5, VL 2) and (IL 7, VL 1)
        ' give two product rows.
        Dim l_Produit As dsLicencesNommees.Lic_ProduitRow = m_dsLicences.Lic_Produit.FindByCle_Produit(l_Cle_Produit)
        If l_Produit Is Nothing Then
            l_Produit = m_dsLicences.Lic_Produit.NewLic_ProduitRow()
            l_Produit("Cle_Produit") = l_Cle_Produit
            ' Ids follow insertion order, so the first product gets 1 and the second 2.
            l_Produit("Id_Produit") = m_dsLicences.Lic_Produit.Rows.Count + 1
            l_Produit.Nom_Produit = p_Licence.Nom_Produit
            m_dsLicences.Lic_Produit.Rows.Add(l_Produit)
        End If

        Dim l_Table As dsLicencesNommees.lic_licenceDataTable = m_dsLicences.lic_licence
        Dim l_Row As dsLicencesNommees.lic_licenceRow = l_Table.Newlic_licenceRow()
        l_Row.Path = p_Licence.Path_SLN
        l_Row(l_Table.Cle_ProduitColumn) = l_Cle_Produit
        l_Row("Id_Produit") = l_Produit("Id_Produit")
        l_Row("lic_numero") = p_Licence.LIC_NC
        l_Row(l_Table.ILColumn) = p_Licence.LIC_IL
        l_Row(l_Table.VLColumn) = p_Licence.LIC_VL
        l_Row(l_Table.NCColumn) = p_Licence.LIC_NC
        l_Row(l_Table.CRCEColumn) = p_Licence.LIC_CRCE
        ' Only the first line of the description is kept; CRLF is tried before CR, so "Site
        ' A\r\nSite B" gives "Site A".
        l_Row(l_Table.Description_1ere_ligneColumn) = p_Licence.Description.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.None)(0)
        ' Stored as "taken/allowed" text, for example 3 users taken of 10 permanent places gives
        ' "3/10".
        l_Row(l_Table.str_Users_PermColumn) = p_Licence.Get_Nb_Users_Pris(False, False) & "/" & p_Licence.NU_Perm
        l_Row(l_Table.str_Users_TempColumn) = p_Licence.Get_Nb_Users_Pris(False, True) & "/" & p_Licence.NU_Temp
        ' Date.MinValue means no date, so the cell stays DBNull instead of holding that value.
        If p_Licence.DL_Date > Date.MinValue Then l_Row(l_Table.DL_DateColumn) = p_Licence.DL_Date
        l_Table.Rows.Add(l_Row)
    End Sub

    ''' <summary>Vrai si un fichier peut être écrit dans le répertoire des licences</summary>
    Public ReadOnly Property Ecriture_Fichier_Licence_Possible() As Boolean
        Get
            Try
                ' A GUID in "N" form gives a name that cannot clash with an existing file, so the
                ' probe never overwrites one.
                Dim l_Essai As String = Path.Combine(m_Path_Repertoire_Serveur, "~" & Guid.NewGuid.ToString("N") & ".tmp")
                File.WriteAllText(l_Essai, "")
                File.Delete(l_Essai)
                Return True
            Catch
                Return False
            End Try
        End Get
    End Property

    ''' <summary>Signale à l'utilisateur un répertoire des licences où il ne peut pas écrire</summary>
    Public Sub Verifier_Droits_Ecriture_Repertoire()
        ' The property runs a real write probe on each read.
        If Not Ecriture_Fichier_Licence_Possible Then
            m_Message_Erreur = "Vous n'avez pas les droits d'écriture dans le répertoire des licences : " & m_Path_Repertoire_Serveur
            MessageBox.Show(m_Message_Erreur, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>Nouvelle licence, vide, à enregistrer dans le répertoire des licences</summary>
    Public Function Initialiser_Nouvelle_Licence() As ClaLicenceNommee
        ' Nouvelle makes Ecrire_Fichier_Licence refuse to overwrite a file of the same name.
        Return New ClaLicenceNommee(Me) With {.Nouvelle = True}
    End Function

    ''' <summary>Ouvre un fichier de licence et son journal des connexions</summary>
    Public Function Charger_Fichier_Licence(ByVal p_Path As String) As ClaLicenceNommee
        Dim l_Licence As New ClaLicenceNommee(Me)
        ' A missing file still returns an object carrying the path and message, never Nothing.
        If Not File.Exists(p_Path) Then
            l_Licence.Path_SLN = p_Path
            l_Licence.Message_Erreur = "Fichier de licence introuvable : " & p_Path
            Return l_Licence
        End If
        l_Licence.Lire_Fichier(p_Path)
        If l_Licence.Fichier_lu Then
            ' Reading the journal may overwrite Message_Erreur; the main file's message is put
            ' back only when it is not empty.
            Dim l_Message As String = l_Licence.Message_Erreur
            l_Licence.Lire_Fichier_Journal_Connexions()
            If l_Message.Length > 0 Then l_Licence.Message_Erreur = l_Message
        End If
        Return l_Licence
    End Function

    ''' <summary>
    ''' Enregistre la licence ; refusé (texte dans p_Licence.Message_Erreur) tant qu'il reste des accréditations périmées,
    ''' sauf si p_Forcer.
    ''' </summary>
    Public Function Ecrire_Fichier_Licence(ByVal p_Licence As ClaLicenceNommee, ByVal p_Forcer As Boolean) As Boolean
        ' Cleared first so that a successful write leaves no message.
        p_Licence.Message_Erreur = ""

        If p_Licence.Existe_Accreditations_Perimees AndAlso Not p_Forcer Then
            p_Licence.Message_Erreur = "La licence contient des accréditations temporaires périmées."
            Return False
        End If

        Dim l_Path As String = p_Licence.Path_SLN
        ' A name is made only when the licence has no path: LIC_IL 12 and LIC_NC 3 give "LN_12_3"
        ' plus the licence extension.
        If String.IsNullOrEmpty(l_Path) Then
            l_Path = Path.Combine(m_Path_Repertoire_Serveur, String.Format("LN_{0}_{1}{2}", p_Licence.LIC_IL, p_Licence.LIC_NC, ClaLicenceNommee.EXTENSION_LICENCE))
            ' Only a new licence not marked Remplacement is refused when the file already exists;
            ' a licence with a path is written over.
            If p_Licence.Nouvelle AndAlso Not p_Licence.Remplacement AndAlso File.Exists(l_Path) Then
                p_Licence.Message_Erreur = "Une licence existe déjà pour ce produit et ce numéro de configuration : " & l_Path
                Return False
            End If
        End If

        Try
            p_Licence.Ecrire_Fichier(l_Path)
        Catch ex As Exception
            p_Licence.Message_Erreur = "Ecriture du fichier de licence impossible (" & l_Path & ") : " & ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>Déclare une clé d'activation (partie 1 ou 2) saisie pour la licence</summary>
    Public Function Declarer_CA(ByVal p_Licence As ClaLicenceNommee, ByVal p_CA As String, ByVal p_Partie As Integer) As ClaCleActivation
        ' The key is grouped before parsing and checked against this workstation's key.
        Dim l_CA As New ClaCleActivation(ClaCleActivation.Grouper_CA(p_CA), p_Partie, m_ClePoste.CP)
        ' Only a valid part 1 copies the product, version, number and CRCE into the licence; the
        ' key is returned either way, so callers test Valide.
        If l_CA.Valide AndAlso p_Partie = 1 Then
            p_Licence.LIC_IL = l_CA.LIC_IL
            p_Licence.LIC_VL = l_CA.LIC_VL
            p_Licence.LIC_NC = l_CA.LIC_NC
            p_Licence.LIC_CRCE = l_CA.LIC_CRCE
        End If
        Return l_CA
    End Function

End Class
