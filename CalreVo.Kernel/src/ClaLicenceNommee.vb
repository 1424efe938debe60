Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml

''' <summary>
''' Licence nommée : un fichier de licence (.sln) avec ses clés d'activation, ses utilisateurs et leurs jetons d'options,
''' ses serveurs, son mot de passe, et le journal des connexions tenu dans un fichier à côté (.cnx).
''' Ouverte, créée et enregistrée par claLicenceManagerServeurLN.
''' </summary>
Public Class ClaLicenceNommee

    ''' <summary>
    ''' Holds one named licence file in memory and reads or writes it as XML. Lire_Fichier fills the
    ''' identity fields, the activation keys, the users with their tokens and the servers, then
    ''' decides whether the file is loaded or has been moved. Ecrire_Fichier serializes the same
    ''' state and records the path and station key it wrote, which the next read compares against.
    ''' Only the part 1 keys in Dic_CA set the user quotas (NU_Perm, NU_Temp), and those quotas
    ''' limit both Ajouter_User and Ajouter_Jeton_User. The connection journal is a separate
    ''' tab-separated file next to the licence, read into dt_Cnx and trimmed on its own.
    ''' </summary>
    Friend Const EXTENSION_LICENCE As String = ".sln"
    Friend Const EXTENSION_JOURNAL As String = ".cnx"
    ''' <summary>
    ''' Each journal line starts with a date in this exact invariant-culture form, for example
    ''' "2023-04-05 14:30:00". A line whose date doesn't match still gets a row, but its
    ''' Date_Connexion is left as DBNull.
    ''' </summary>
    Private Const FORMAT_DATE_JOURNAL As String = "yyyy-MM-dd HH:mm:ss"
    ''' <summary>
    ''' PBKDF2 iteration count used by Hacher_Password. Changing it makes every stored password hash
    ''' fail Controler_Password.
    ''' </summary>
    Private Const ITERATIONS_PASSWORD As Integer = 10000

    Private m_Manager As claLicenceManagerServeurLN

    Private m_Fichier_charge As Boolean
    Private m_Fichier_lu As Boolean
    ''' <summary>
    ''' Set only by Lire_Fichier when the directory written in the file differs from the directory
    ''' it was read from.
    ''' </summary>
    Private m_Fichier_deplace As Boolean
    ''' <summary>
    ''' Empty means no password. Otherwise it holds the Base64 salt, a colon, and the Base64 hash.
    ''' This is the raw value read from and written to the Password element.
    ''' </summary>
    Private m_Password As String = ""
    Private m_dt_Cnx As DataTable

    Friend Sub New(ByVal p_Manager As claLicenceManagerServeurLN)
        ' The manager supplies the station key (ClePoste) used to decode keys, and also the VSW
        ' mode that allows hors-contingent users.
        m_Manager = p_Manager
        Version_Application = p_Manager.Version_Application
        ' Created here so that dt_Cnx and the journal properties are never Nothing, even before a
        ' journal is read.
        dt_Cnx_Initialiser()
    End Sub

#Region " Identité, fichier "

    Public Property Nom_Produit As String = ""
    Public Property Nom_Version As String = ""
    Public Property Description As String = ""
    Public Property Memo As String = ""
    Public Property LIC_IL As Integer
    Public Property LIC_VL As Integer
    Public Property LIC_NC As Integer
    Public Property LIC_NbParties As Integer = 1
    Public Property LIC_CRCE As String = ""
    Public Property Version_Application As String = ""
    Public Property Nouvelle As Boolean
    Public Property Remplacement As Boolean
    Public Property DescriptionModifiee As Boolean
    Public Property LicenceModifiee As Boolean
    Public Property Message_Erreur As String = ""
    Public Property Message_Retour As String = ""
    ''' <summary>Chemin complet du fichier de licence</summary>
    Public Property Path_SLN As String = ""
    ''' <summary>Chemin du fichier enregistré dans le fichier lors de sa dernière écriture</summary>
    Public Property Path_dans_XML As String = ""
    ''' <summary>Clé du poste qui a écrit le fichier la dernière fois</summary>
    Public Property CP_dans_XML As String = ""

    ''' <summary>Vrai si le fichier de licence est lu et utilisable</summary>
    Public ReadOnly Property Fichier_charge() As Boolean
        Get
            Return m_Fichier_charge
        End Get
    End Property

    ''' <summary>Vrai si le fichier a été lu mais se trouve ailleurs que là où il a été écrit</summary>
    Public ReadOnly Property Fichier_deplace() As Boolean
        Get
            Return m_Fichier_deplace
        End Get
    End Property

    ''' <summary>Vrai si le contenu du fichier a pu être lu (même déplacé)</summary>
    Friend ReadOnly Property Fichier_lu() As Boolean
        Get
            Return m_Fichier_lu
        End Get
    End Property

    Public ReadOnly Property ClePoste() As claClePosteRoot
        Get
            Return m_Manager.ClePoste
        End Get
    End Property

    ''' <summary>Date limite de la clé temporaire (partie 1), Date.MinValue sans clé temporaire</summary>
    Public ReadOnly Property DL_Date() As Date
        Get
            ' Only the part 1 temporary key counts, so a part 2 temporary key never sets this
            ' date.
            Dim l_CA As ClaCleActivation = Chercher_CA(1, True)
            Return If(l_CA Is Nothing, Date.MinValue, l_CA.DL_Date)
        End Get
    End Property

    Public ReadOnly Property Texte_Statut() As String
        Get
            ' Status precedence: an accepted permanent key wins, then an accepted temporary key.
            ' Otherwise the text is the key's own status, taken from the permanent key if one
            ' exists and from the temporary key if not. Only part 1 keys are considered.
            Dim l_Permanente As ClaCleActivation = Chercher_CA(1, False)
            Dim l_Temporaire As ClaCleActivation = Chercher_CA(1, True)
            If l_Permanente Is Nothing AndAlso l_Temporaire Is Nothing Then Return "Aucune clé d'activation"
            If l_Permanente IsNot Nothing AndAlso l_Permanente.Acceptee Then Return "Licence permanente"
            If l_Temporaire IsNot Nothing AndAlso l_Temporaire.Acceptee Then Return "Licence temporaire jusqu'au " & l_Temporaire.DL_Date.ToShortDateString()
            ' At least one of the two keys is not Nothing at this point, because the first test
            ' returned when both were missing.
            Return "Aucune clé d'activation acceptée : " & If(l_Permanente, l_Temporaire).Texte_Statut
        End Get
    End Property

    ''' <summary>Vrai s'il reste une clé temporaire périmée</summary>
    Public ReadOnly Property Existe_Accreditations_Perimees() As Boolean
        Get
            ' Every part is checked here, unlike DL_Date and Texte_Statut, which look only at part
            ' 1.
            For Each l_CA As ClaCleActivation In Dic_CA.Values
                If l_CA.Temporaire AndAlso l_CA.Perimee() Then Return True
            Next
            Return False
        End Get
    End Property

    Public Sub Fermer_Fichier_Licence()
        ' Keys, users and password stay in memory. Only the loaded flag and the journal table are
        ' reset, so Modifier_Password refuses until a new read, unless Nouvelle is set.
        m_Fichier_charge = False
        dt_Cnx_Initialiser()
    End Sub

#End Region

#Region " Mot de passe "

    Public Function Existe_Password() As Boolean
        Return m_Password.Length > 0
    End Function

    Public Function Controler_Password(ByVal p_Password As String) As Boolean
        Message_Retour = ""
        ' With no password stored, any input, including an empty one, is accepted.
        If Not Existe_Password() Then Return True
        ' The salt is 16 bytes, so its Base64 form is 24 characters. Base64 has no colon, so a
        ' well-formed value splits into exactly two parts. Any other count is rejected as a wrong
        ' password.
        Dim l_Parties() As String = m_Password.Split(":"c)
        ' The salt stored with the value is hashed again with the input, and the result must equal
        ' the stored hash.
        If l_Parties.Length = 2 AndAlso Hacher_Password(p_Password, Convert.FromBase64String(l_Parties(0))) = l_Parties(1) Then Return True
        Message_Retour = "Mot de passe incorrect."
        Return False
    End Function

    ''' <summary>Remplace le mot de passe (vide : supprime le mot de passe)</summary>
    Public Function Modifier_Password(ByVal p_Password As String) As Boolean
        Message_Retour = ""
        ' A password can be set on a licence being created (Nouvelle) or on one that is loaded. A
        ' file that was read but moved is refused.
        If Not m_Fichier_charge AndAlso Not Nouvelle Then
            Message_Retour = "Le fichier de licence n'est pas chargé, le mot de passe ne peut pas être modifié."
            Return False
        End If
        If String.IsNullOrEmpty(p_Password) Then
            m_Password = ""
        Else
            ' VB array bounds are inclusive, so this declares 16 bytes. A fresh random salt on
            ' each change means the same password gives a different stored value each time.
            Dim l_Sel(15) As Byte
            Using l_Rng As RandomNumberGenerator = RandomNumberGenerator.Create()
                l_Rng.GetBytes(l_Sel)
            End Using
            ' The change is in memory only. It reaches disk when Ecrire_Fichier writes the
            ' Password element.
            m_Password = Convert.ToBase64String(l_Sel) & ":" & Hacher_Password(p_Password, l_Sel)
        End If
        Return True
    End Function

    Private Shared Function Hacher_Password(ByVal p_Password As String, ByVal p_Sel As Byte()) As String
        ' A Nothing password is hashed as the empty string. The result is 32 derived bytes encoded
        ' in Base64.
        Using l_Kdf As New Rfc2898DeriveBytes(If(p_Password, ""), p_Sel, ITERATIONS_PASSWORD)
            Return Convert.ToBase64String(l_Kdf.GetBytes(32))
        End Using
    End Function

#End Region

#Region " Paramètres "

    Public Property Init_ToutesOptions As Boolean
    Public Property Init_Site As String = ""
    Public Property List_Servers As New List(Of claXMLServeurLNServer)

#End Region

#Region " Clés d'activation "

    ''' <summary>Clés d'activation, une par partie et par type (permanente / temporaire)</summary>
    Public ReadOnly Property Dic_CA As New Dictionary(Of String, ClaCleActivation)

    Private Shared Function Cle_Dic_CA(ByVal p_Partie As Integer, ByVal p_Temporaire As Boolean) As String
        ' Builds the dictionary key from the part number and a type letter: part 1 permanent gives
        ' "1P", part 2 temporary gives "2T". There is therefore at most one key per part and type.
        Return p_Partie & If(p_Temporaire, "T", "P")
    End Function

    ''' <summary>Clé de la partie et du type donnés, Nothing si aucune</summary>
    Public Function Chercher_CA(ByVal p_Partie As Integer, ByVal p_Temporaire As Boolean) As ClaCleActivation
        Dim l_CA As ClaCleActivation = Nothing
        Dic_CA.TryGetValue(Cle_Dic_CA(p_Partie, p_Temporaire), l_CA)
        Return l_CA
    End Function

    Public Function Existe_CA_Permanente() As Boolean
        Return Chercher_CA(1, False) IsNot Nothing
    End Function

    Public Function Existe_CA_Temporaire() As Boolean
        Return Chercher_CA(1, True) IsNot Nothing
    End Function

    ''' <summary>Ajoute la clé (remplace celle de même partie et de même type)</summary>
    Public Sub Ajouter_CA(ByVal p_CA As ClaCleActivation)
        ' Replaces any existing key of the same part and type without warning.
        Dic_CA(Cle_Dic_CA(p_CA.Partie, p_CA.Temporaire)) = p_CA
        LicenceModifiee = True
    End Sub

    Public Sub Supprimer_CA(ByVal p_CA As ClaCleActivation)
        Dim l_Cle As String = Cle_Dic_CA(p_CA.Partie, p_CA.Temporaire)
        ' The match is by reference: an equal but different ClaCleActivation object is rejected.
        If Not Dic_CA.ContainsKey(l_Cle) OrElse Dic_CA(l_Cle) IsNot p_CA Then
            Throw New ArgumentException("La clé d'activation n'appartient pas à cette licence.")
        End If
        Dic_CA.Remove(l_Cle)
        LicenceModifiee = True
    End Sub

    Public Sub Supprimer_CA_Temporaire()
        ' The matching keys are copied to a list first, because removing entries from Dic_CA while
        ' enumerating its Values would throw.
        For Each l_CA As ClaCleActivation In Dic_CA.Values.Where(Function(c) c.Temporaire).ToList
            Dic_CA.Remove(Cle_Dic_CA(l_CA.Partie, True))
        Next
        ' Set even when no temporary key existed.
        LicenceModifiee = True
    End Sub

    ''' <summary>Clé de partie 1 du type donné qui est valide, Nothing sinon</summary>
    Private Function CA_Valide(ByVal p_Temporaire As Boolean) As ClaCleActivation
        Dim l_CA As ClaCleActivation = Chercher_CA(1, p_Temporaire)
        ' Valide comes from decoding alone and ignores expiry. NU_Temp and NU_Temp_Perimee then
        ' split a valid temporary key by Perimee.
        Return If(l_CA IsNot Nothing AndAlso l_CA.Valide, l_CA, Nothing)
    End Function

#End Region

#Region " Quotas, options, jetons "

    ''' <summary>Nombre d'utilisateurs permanents accordé par les clés</summary>
    Public ReadOnly Property NU_Perm() As Integer
        Get
            Dim l_CA As ClaCleActivation = CA_Valide(False)
            ' ClaCleActivation.NU is already 0 for an invalid key. CA_Valide additionally returns
            ' Nothing for it, which is turned into 0 here.
            Return If(l_CA Is Nothing, 0, l_CA.NU)
        End Get
    End Property

    ''' <summary>Nombre d'utilisateurs temporaires accordé par une clé temporaire non périmée</summary>
    Public ReadOnly Property NU_Temp() As Integer
        Get
            Dim l_CA As ClaCleActivation = CA_Valide(True)
            ' For a valid part 1 temporary key, its NU is reported by exactly one of NU_Temp and
            ' NU_Temp_Perimee, depending on whether it has expired.
            Return If(l_CA Is Nothing OrElse l_CA.Perimee(), 0, l_CA.NU)
        End Get
    End Property

    ''' <summary>Nombre d'utilisateurs temporaires accordé par une clé temporaire périmée</summary>
    Public ReadOnly Property NU_Temp_Perimee() As Integer
        Get
            Dim l_CA As ClaCleActivation = CA_Valide(True)
            Return If(l_CA IsNot Nothing AndAlso l_CA.Perimee(), l_CA.NU, 0)
        End Get
    End Property

    Public Function Get_Nb_Users_Pris(ByVal p_Hors_Contingent As Boolean, ByVal p_Temporaire As Boolean) As Integer
        ' Hors-contingent users are counted together whatever their type. Otherwise only in-quota
        ' users of the requested type are counted.
        If p_Hors_Contingent Then Return Dic_Users.Values.Where(Function(u) u.Hors_Contingent).Count()
        Return Dic_Users.Values.Where(Function(u) Not u.Hors_Contingent AndAlso u.Temporaire = p_Temporaire).Count()
    End Function

    ''' <summary>Options accordées par la clé valide du type donné (une option par position de sa chaîne d'options)</summary>
    Public Function Get_Liste_Options(ByVal p_Temporaire As Boolean) As List(Of claOptionLN)
        Dim l_Liste As New List(Of claOptionLN)
        Dim l_CA As ClaCleActivation = CA_Valide(p_Temporaire)
        ' With no valid key of this type, the list is empty, so Get_Nb_Jetons_Disponibles returns
        ' 0 for every option.
        If l_CA Is Nothing Then Return l_Liste
        Dim l_Options As New claChaineOptions(l_CA.OPT)
        ' One option per character of the key's option string, numbered from 1. For example, an
        ' OPT of length 3 gives "Option 1", "Option 2" and "Option 3", each flagged by
        ' claChaineOptions for its position.
        For l_Num As Integer = 1 To l_CA.OPT.Length
            l_Liste.Add(New claOptionLN(l_Num, "Option " & l_Num, l_Options.GetOptionBool(l_Num, 1)))
        Next
        Return l_Liste
    End Function

    Public Function Get_Nb_Jetons_Disponibles(ByVal p_NumOption As Integer, ByVal p_Temporaire As Boolean) As Integer
        For Each l_Option As claOptionLN In Get_Liste_Options(p_Temporaire)
            ' A granted option offers as many tokens as the user quota of the same type. For
            ' example, with a valid permanent key granting option 2 and NU_Perm = 5, option 2 has
            ' 5 permanent tokens. An option that is not granted has 0.
            If l_Option.NumOption = p_NumOption AndAlso l_Option.Valide Then Return If(p_Temporaire, NU_Temp, NU_Perm)
        Next
        Return 0
    End Function

    Public Function Get_Nb_Jetons_Pris(ByVal p_NumOption As Integer, ByVal p_Temporaire As Boolean) As Integer
        ' Hors-contingent users are left out, so their tokens never use up the option's quota.
        Return Dic_Users.Values.Where(Function(u) Not u.Hors_Contingent) _
                               .Sum(Function(u) u.Liste_Jetons.Where(Function(j) j.Num_Option = p_NumOption AndAlso j.Temporaire = p_Temporaire).Count())
    End Function

    ''' <summary>Donne un jeton de l'option à l'utilisateur si un jeton est disponible</summary>
    Public Sub Ajouter_Jeton_User(ByVal p_IdUser As Integer, ByVal p_NumOption As Integer, ByVal p_Temporaire As Boolean)
        Dim l_User As claXMLServeurLNUser = Nothing
        If Not Dic_Users.TryGetValue(p_IdUser, l_User) Then Return
        ' Each call is silent on refusal: an unknown user, a user already holding this option's
        ' token of this type, or a full quota leaves the list unchanged.
        If l_User.Liste_Jetons.Any(Function(j) j.Num_Option = p_NumOption AndAlso j.Temporaire = p_Temporaire) Then Return
        ' The quota check counts only in-quota users. A hors-contingent user can still receive a
        ' token here if the quota is not full, and that token is then not counted.
        If Get_Nb_Jetons_Pris(p_NumOption, p_Temporaire) >= Get_Nb_Jetons_Disponibles(p_NumOption, p_Temporaire) Then Return
        l_User.Liste_Jetons.Add(New claXMLServeurLNJeton With {.Num_Option = p_NumOption, .Temporaire = p_Temporaire})
    End Sub

    Public Sub Retirer_Jeton_User(ByVal p_IdUser As Integer, ByVal p_NumOption As Integer)
        Dim l_User As claXMLServeurLNUser = Nothing
        ' Removes the user's tokens for this option of both types. An unknown Id does nothing.
        If Dic_Users.TryGetValue(p_IdUser, l_User) Then l_User.Liste_Jetons.RemoveAll(Function(j) j.Num_Option = p_NumOption)
    End Sub

#End Region

#Region " Utilisateurs "

    Public Property Dic_Users As New SortedDictionary(Of Integer, claXMLServeurLNUser)

    Public Function Get_Copie_Liste_Users() As SortedDictionary(Of Integer, claXMLServeurLNUser)
        Dim l_Copie As New SortedDictionary(Of Integer, claXMLServeurLNUser)
        For Each l_User As claXMLServeurLNUser In Dic_Users.Values
            ' Keyed by each user's Id_User, so Dic_Users keys must match Id_User. A duplicate Id
            ' would make Add throw.
            l_Copie.Add(l_User.Id_User, l_User.Copier())
        Next
        Return l_Copie
    End Function

    ''' <summary>
    ''' Ajoute l'utilisateur s'il reste une place dans le contingent de son type (hors contingent : en mode VSW seulement)
    ''' et lui attribue son identifiant.
    ''' </summary>
    Public Function Ajouter_User(ByVal p_User As claXMLServeurLNUser) As Boolean
        ' Hors-contingent users skip the quota check entirely but are allowed only in VSW mode.
        If p_User.Hors_Contingent Then
            If Not m_Manager.Mode_VSW Then Return False
        ElseIf Get_Nb_Users_Pris(False, p_User.Temporaire) >= If(p_User.Temporaire, NU_Temp, NU_Perm) Then
            Return False
        End If
        ' The new Id is one more than the highest Id in use. With Ids {1, 2, 5} the new user gets
        ' 6, so gaps left by deleted users are not filled.
        p_User.Id_User = If(Dic_Users.Count = 0, 1, Dic_Users.Keys.Max + 1)
        Dic_Users.Add(p_User.Id_User, p_User)
        Return True
    End Function

    Public Sub Supprimer_User(ByVal p_IdUser As Integer)
        Dic_Users.Remove(p_IdUser)
    End Sub

    Public Sub Supprimer_Users_Temporaires()
        ' The Ids are collected into a list before removal so the dictionary is not changed while
        ' it is enumerated. Hors-contingent temporary users are removed as well.
        For Each l_Id As Integer In Dic_Users.Values.Where(Function(u) u.Temporaire).Select(Function(u) u.Id_User).ToList
            Dic_Users.Remove(l_Id)
        Next
    End Sub

#End Region

#Region " Journal des connexions "

    ''' <summary>Connexions lues dans le journal, une ligne par connexion</summary>
    Public ReadOnly Property dt_Cnx() As DataTable
        Get
            Return m_dt_Cnx
        End Get
    End Property

    Public ReadOnly Property Nb_Lignes_Journal_Connexions() As Integer
        Get
            Return m_dt_Cnx.Rows.Count
        End Get
    End Property

    ''' <summary>Date de la plus ancienne connexion du journal, Date.MinValue si le journal est vide</summary>
    Public ReadOnly Property Date_Debut_Journal_Connexions() As Date
        Get
            Dim l_Debut As Date = Date.MinValue
            For Each l_Row As DataRow In m_dt_Cnx.Rows
                ' Rows whose date failed to parse hold DBNull and are skipped. The first dated row
                ' seeds the minimum, and later ones replace it only if earlier.
                If Not IsDBNull(l_Row("Date_Connexion")) AndAlso (l_Debut = Date.MinValue OrElse CDate(l_Row("Date_Connexion")) < l_Debut) Then
                    l_Debut = CDate(l_Row("Date_Connexion"))
                End If
            Next
            Return l_Debut
        End Get
    End Property

    Private ReadOnly Property Path_Journal() As String
        Get
            ' The journal sits beside the licence file with the extension swapped, for example
            ' C:\Lic\site.sln gives C:\Lic\site.cnx.
            Return Path.ChangeExtension(Path_SLN, EXTENSION_JOURNAL)
        End Get
    End Property

    Private Sub dt_Cnx_Initialiser()
        m_dt_Cnx = New DataTable("BagParamBD")
        ' The column order matters: Lire_Fichier_Journal_Connexions fills columns by position,
        ' putting text field n in column n + 1.
        m_dt_Cnx.Columns.Add("ID", GetType(Integer))
        m_dt_Cnx.Columns.Add("Date_Connexion", GetType(Date))
        For Each l_Colonne As String In {"Utilisateur_Connecte", "Machine_Utilisateur", "Chemin_Complet_Fichier_Licence", "Utilisateur_Reseau", "Adresse_Mac", "Machine"}
            m_dt_Cnx.Columns.Add(l_Colonne, GetType(String))
        Next
    End Sub

    ''' <summary>Lit le journal (une connexion par ligne, champs séparés par des tabulations) dans dt_Cnx</summary>
    Public Sub Lire_Fichier_Journal_Connexions()
        dt_Cnx_Initialiser()
        ' Without a licence path or a journal file, the table is simply left empty and no error is
        ' set.
        If String.IsNullOrEmpty(Path_SLN) OrElse Not File.Exists(Path_Journal) Then Return
        Try
            Dim l_ID As Integer = 0
            For Each l_Ligne As String In File.ReadAllLines(Path_Journal)
                ' Blank lines are skipped and don't take an ID, so IDs number the non-blank lines
                ' from 1.
                If l_Ligne.Trim.Length = 0 Then Continue For
                Dim l_Champs() As String = l_Ligne.Split(ControlChars.Tab)
                Dim l_Row As DataRow = m_dt_Cnx.NewRow()
                l_ID += 1
                l_Row("ID") = l_ID
                Dim l_Date As Date
                If Date.TryParseExact(l_Champs(0), FORMAT_DATE_JOURNAL, CultureInfo.InvariantCulture, DateTimeStyles.None, l_Date) Then l_Row("Date_Connexion") = l_Date
                ' Text fields 1 to 6 go to the six string columns in order. Extra fields are
                ' ignored, and missing ones stay DBNull. For example, a line with 4 fields fills
                ' Utilisateur_Connecte to Chemin_Complet_Fichier_Licence only.
                For l_Champ As Integer = 1 To Math.Min(l_Champs.Length - 1, 6)
                    l_Row(l_Champ + 1) = l_Champs(l_Champ)
                Next
                m_dt_Cnx.Rows.Add(l_Row)
            Next
        Catch ex As Exception
            ' Rows added before the failure stay in dt_Cnx. Message_Erreur is not cleared by a
            ' successful read.
            Message_Erreur = "Lecture du journal des connexions impossible (" & Path_Journal & ") : " & ex.Message
        End Try
    End Sub

    ''' <summary>Ne garde dans le fichier journal que les p_Nb_Lignes_Maxi connexions les plus récentes</summary>
    Public Function Epurer_Fichier_Journal_Connexions(ByVal p_Nb_Lignes_Maxi As Integer) As Boolean
        Message_Erreur = ""
        Try
            If Not File.Exists(Path_Journal) Then Return True
            Dim l_Lignes As List(Of String) = File.ReadAllLines(Path_Journal).Where(Function(l) l.Trim.Length > 0).ToList
            If l_Lignes.Count > p_Nb_Lignes_Maxi Then
                ' Lines are kept in file order, so the last ones are taken as the newest. With 120
                ' non-blank lines and a maximum of 100, the first 20 are dropped. Blank lines
                ' disappear only when the file is rewritten, and dt_Cnx is not reloaded.
                File.WriteAllLines(Path_Journal, l_Lignes.Skip(l_Lignes.Count - p_Nb_Lignes_Maxi))
            End If
            Return True
        Catch ex As Exception
            Message_Erreur = "Epuration du journal des connexions impossible (" & Path_Journal & ") : " & ex.Message
            Return False
        End Try
    End Function

#End Region

#Region " Lecture / écriture du fichier "

    ''' <summary>Lit le fichier de licence p_Path ; Fichier_charge, Fichier_deplace et Message_Erreur en donnent l'issue</summary>
    Friend Sub Lire_Fichier(ByVal p_Path As String)
        Path_SLN = p_Path
        ' All outcome flags are reset first, so a failed read never leaves a previous file marked
        ' as loaded.
        m_Fichier_charge = False
        m_Fichier_lu = False
        m_Fichier_deplace = False
        Message_Erreur = ""
        ' The station key is used to decode every activation key read below.
        Dim l_CP As String = ClePoste.CP
        Try
            Dim l_Doc As XDocument = XDocument.Load(p_Path)
            Dim l_Racine As XElement = l_Doc.Root
            Version_Application = Attribut(l_Racine, "Version_Application")
            Nom_Produit = Attribut(l_Racine, "Nom_Produit")
            Nom_Version = Attribut(l_Racine, "Nom_Version")
            ' Val returns 0 for a missing or non-numeric attribute, so absent numbers read as 0
            ' instead of failing.
            LIC_IL = CInt(Val(Attribut(l_Racine, "IL")))
            LIC_VL = CInt(Val(Attribut(l_Racine, "VL")))
            LIC_NC = CInt(Val(Attribut(l_Racine, "NC")))
            LIC_NbParties = CInt(Val(Attribut(l_Racine, "NbParties")))
            LIC_CRCE = Attribut(l_Racine, "CRCE")
            Path_dans_XML = Attribut(l_Racine, "Path")
            CP_dans_XML = Attribut(l_Racine, "CP")
            Description = Texte(l_Racine, "Description")
            Memo = Texte(l_Racine, "Memo")
            m_Password = Texte(l_Racine, "Password")
            Dim l_Parametres As XElement = l_Racine.Element("Parametres")
            If l_Parametres IsNot Nothing Then
                Init_ToutesOptions = Booleen(Attribut(l_Parametres, "ToutesOptions"))
                Init_Site = Attribut(l_Parametres, "Site")
            End If

            ' The keys and users are replaced rather than merged. Values assigned before an
            ' exception keep their new content even though the read then fails.
            Dic_CA.Clear()
            For Each l_Cle As XElement In l_Racine.Elements("Cles").Elements("Cle")
                ' The stored Temporaire and DL_Date are passed along, but ClaCleActivation keeps
                ' them only when the key fails to decode. A valid key's own decoded type and date
                ' win.
                Dim l_CA As New ClaCleActivation(Attribut(l_Cle, "CA"), CInt(Val(Attribut(l_Cle, "Partie"))), l_CP,
                                                 Booleen(Attribut(l_Cle, "Temporaire")), Dat(Attribut(l_Cle, "DL_Date")), l_Cle.Value)
                ' Two keys of the same part and type in the file collapse to the last one.
                Dic_CA(Cle_Dic_CA(l_CA.Partie, l_CA.Temporaire)) = l_CA
            Next

            Dic_Users = New SortedDictionary(Of Integer, claXMLServeurLNUser)
            For Each l_Element As XElement In l_Racine.Elements("Users").Elements("User")
                Dim l_User As New claXMLServeurLNUser With {
                    .Id_User = CInt(Attribut(l_Element, "Id")),
                    .Nom = Attribut(l_Element, "Nom"),
                    .Prenom = Attribut(l_Element, "Prenom"),
                    .WindowsName = Attribut(l_Element, "WindowsName"),
                    .MachineName = Attribut(l_Element, "MachineName"),
                    .Site = Attribut(l_Element, "Site"),
                    .DDU = Dat(Attribut(l_Element, "DDU")),
                    .Cpt_Utilisation = CInt(Val(Attribut(l_Element, "Cpt_Utilisation"))),
                    .Hors_Contingent = Booleen(Attribut(l_Element, "Hors_Contingent")),
                    .Temporaire = Booleen(Attribut(l_Element, "Temporaire")),
                    .Date_Suppression = Dat(Attribut(l_Element, "Date_Suppression")),
                    .User_Suppression = Attribut(l_Element, "User_Suppression")}
                For Each l_Jeton As XElement In l_Element.Elements("Jeton")
                    l_User.Liste_Jetons.Add(New claXMLServeurLNJeton With {.Num_Option = CInt(Attribut(l_Jeton, "Num_Option")),
                                                                          .Temporaire = Booleen(Attribut(l_Jeton, "Temporaire"))})
                Next
                Dic_Users.Add(l_User.Id_User, l_User)
            Next

            List_Servers = New List(Of claXMLServeurLNServer)
            For Each l_Server As XElement In l_Racine.Elements("Servers").Elements("Server")
                List_Servers.Add(New claXMLServeurLNServer With {.Name = Attribut(l_Server, "Name")})
            Next

            m_Fichier_lu = True
        Catch ex As Exception
            Message_Erreur = "Lecture du fichier de licence impossible (" & p_Path & ") : " & ex.Message
            Return
        End Try

        ' A file that records no path is taken to have been written where it now is.
        If Path_dans_XML.Length = 0 Then Path_dans_XML = p_Path
        ' Only the directories are compared, so a file renamed in place still loads. A copy in
        ' another directory is read (Fichier_lu) but not loaded.
        If Not Meme_Repertoire(Path_dans_XML, p_Path) Then
            m_Fichier_deplace = True
            Message_Erreur = "Le fichier de licence a été déplacé : il a été écrit sous " & Path_dans_XML & "."
            Return
        End If

        ' Nouvelle is cleared only when the file is actually loaded.
        Nouvelle = False
        m_Fichier_charge = True
    End Sub

    ''' <summary>Ecrit le fichier de licence p_Path (lève une exception en cas d'échec)</summary>
    Friend Sub Ecrire_Fichier(ByVal p_Path As String)
        Dim l_Racine As New XElement("LicenceNommee",
            New XAttribute("Version_Application", Version_Application),
            New XAttribute("Nom_Produit", Nom_Produit),
            New XAttribute("Nom_Version", Nom_Version),
            New XAttribute("IL", LIC_IL),
            New XAttribute("VL", LIC_VL),
            New XAttribute("NC", LIC_NC),
            New XAttribute("NbParties", LIC_NbParties),
            New XAttribute("CRCE", LIC_CRCE),
            New XAttribute("Path", p_Path),
            New XAttribute("CP", ClePoste.CP),
            New XElement("Description", Description),
            New XElement("Memo", Memo),
            New XElement("Password", m_Password),
            New XElement("Parametres", New XAttribute("ToutesOptions", Init_ToutesOptions), New XAttribute("Site", Init_Site)),
            New XElement("Cles", Dic_CA.Values.Select(Function(c) New XElement("Cle",
                New XAttribute("CA", c.CA),
                New XAttribute("Partie", c.Partie),
                New XAttribute("Temporaire", c.Temporaire),
                New XAttribute("DL_Date", Dat(c.DL_Date)),
                c.Description))),
            New XElement("Users", Dic_Users.Values.Select(Function(u) New XElement("User",
                New XAttribute("Id", u.Id_User),
                New XAttribute("Nom", u.Nom),
                New XAttribute("Prenom", u.Prenom),
                New XAttribute("WindowsName", u.WindowsName),
                New XAttribute("MachineName", If(u.MachineName, "")),
                New XAttribute("Site", u.Site),
                New XAttribute("DDU", Dat(u.DDU)),
                New XAttribute("Cpt_Utilisation", u.Cpt_Utilisation),
                New XAttribute("Hors_Contingent", u.Hors_Contingent),
                New XAttribute("Temporaire", u.Temporaire),
                New XAttribute("Date_Suppression", Dat(u.Date_Suppression)),
                New XAttribute("User_Suppression", u.User_Suppression),
                u.Liste_Jetons.Select(Function(j) New XElement("Jeton",
                    New XAttribute("Num_Option", j.Num_Option),
                    New XAttribute("Temporaire", j.Temporaire)))))),
            New XElement("Servers", List_Servers.Select(Function(s) New XElement("Server", New XAttribute("Name", s.Name)))))
        ' Save throws on failure before any state below changes, so the flags still describe the
        ' last successful read or write.
        l_Racine.Save(p_Path)

        Path_SLN = p_Path
        Path_dans_XML = p_Path
        CP_dans_XML = ClePoste.CP
        Nouvelle = False
        Remplacement = False
        ' After a successful write, the file is both read and loaded, and not moved, because its
        ' recorded path is now its own.
        m_Fichier_lu = True
        m_Fichier_charge = True
        m_Fichier_deplace = False
    End Sub

    Private Shared Function Meme_Repertoire(ByVal p_Path1 As String, ByVal p_Path2 As String) As Boolean
        Try
            ' Directories are normalized to full paths without a trailing separator and compared
            ' case-insensitively, so C:\Lic\a.sln and c:\lic\b.sln match.
            Dim l_Rep1 As String = Path.GetFullPath(Path.GetDirectoryName(p_Path1)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Dim l_Rep2 As String = Path.GetFullPath(Path.GetDirectoryName(p_Path2)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            Return String.Equals(l_Rep1, l_Rep2, StringComparison.OrdinalIgnoreCase)
        Catch
            ' Any path that can't be parsed counts as a different directory, so the file is
            ' reported as moved.
            Return False
        End Try
    End Function

    Private Shared Function Attribut(ByVal p_Element As XElement, ByVal p_Nom As String) As String
        Dim l_Attribut As XAttribute = p_Element.Attribute(p_Nom)
        ' A missing attribute reads as an empty string, which Val, Booleen and Dat each turn into
        ' their default.
        Return If(l_Attribut Is Nothing, "", l_Attribut.Value)
    End Function

    Private Shared Function Texte(ByVal p_Element As XElement, ByVal p_Nom As String) As String
        Dim l_Element As XElement = p_Element.Element(p_Nom)
        Return If(l_Element Is Nothing, "", l_Element.Value)
    End Function

    Private Shared Function Booleen(ByVal p_Texte As String) As Boolean
        ' Lowercasing lets "True", as well as "true", "1" and "0", be accepted. Any other
        ' non-empty text makes XmlConvert throw, which fails Lire_Fichier.
        Return p_Texte.Length > 0 AndAlso XmlConvert.ToBoolean(p_Texte.ToLowerInvariant)
    End Function

    Private Shared Function Dat(ByVal p_Texte As String) As Date
        If p_Texte.Length = 0 Then Return Date.MinValue
        ' RoundtripKind keeps the DateTimeKind that Ecrire_Fichier wrote, so dates read back with
        ' the same kind.
        Return XmlConvert.ToDateTime(p_Texte, XmlDateTimeSerializationMode.RoundtripKind)
    End Function

    Private Shared Function Dat(ByVal p_Date As Date) As String
        If p_Date = Date.MinValue Then Return ""
        Return XmlConvert.ToString(p_Date, XmlDateTimeSerializationMode.RoundtripKind)
    End Function

#End Region

End Class
