Imports CalreVo.Kernel

Partial Public Class claControleurLicenceNommee

    ' Déclaration de la licence 
    Private m_oLN As CalreVo.Kernel.ClaLicenceNommee
    ' Les infos sur le produits (version, licence, ses sites...)
    Private m_dsLicence As dsLicenceAffichage
    ' Sauvegarde dans le Bag, des variables de session
    Private m_oBag As LicenceBag

    ' Pour compter le nombre d'utilisateurs VSA, max.
    Private m_oTmp_NbJetons As Integer
    Private m_oTmp_NbTemp As Integer
    Private m_oTmp_NbPerm As Integer
    Private m_intNumOrdreMax As Integer

    Private m_bEstModeVSW As Boolean
    Private m_bmodifie As Boolean
    Private m_bRemplacee As Boolean

    ''' <summary>
    ''' Création du contrôleur de la licence nommée
    ''' </summary>
    ''' <param name="p_oBag">Variables de session</param>
    ''' <param name="p_Licence">Licence nommée à administrer</param>
    Public Sub New(ByRef p_oBag As LicenceBag, ByRef p_Licence As CalreVo.Kernel.ClaLicenceNommee)
        m_oBag = p_oBag
        ' Récupération de la licence nommée en cours d'administration
        m_oLN = p_Licence
        ' Initialisation des Dataset d'affichage
        m_dsLicence = New dsLicenceAffichage
        ' Initialise l'indicateur de modif de la licence
        m_bEstModeVSW = False
        m_bmodifie = False
        m_bRemplacee = False
    End Sub

#Region " Propriétés génériques "

    Public ReadOnly Property EstPerimee() As Boolean
        Get

            ' renvoie Vrai si la première partie de licence temporaire est périmée
            For Each l_licenceActivation As ClaCleActivation In m_oLN.Dic_CA.Values
                If l_licenceActivation.Temporaire = True _
                AndAlso l_licenceActivation.Partie = 1 Then
                    Return DateTime.Compare(l_licenceActivation.DL_Date, Now) < 0
                End If
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property Nom_Produit() As String
        Get
            Return m_oLN.Nom_Produit
        End Get
    End Property

    Public ReadOnly Property Nom_Version() As String
        Get
            Return m_oLN.Nom_Version
        End Get
    End Property

    Public ReadOnly Property Numero_Configuration() As Integer
        Get
            Return m_oLN.LIC_NC
        End Get
    End Property

    Public ReadOnly Property Nom_Configuration() As String
        Get
            Return m_oLN.Description
        End Get
    End Property

    Public ReadOnly Property Date_Debut_Journal_Connexions() As Date
        Get
            Return m_oLN.Date_Debut_Journal_Connexions()
        End Get
    End Property

    Public Property Memo_Configuration() As String
        Get
            Return m_oLN.Memo()
        End Get
        Set(ByVal Value As String)
            m_oLN.Memo = Value
        End Set
    End Property

    Public ReadOnly Property Statut_Configuration() As String
        Get
            If Not m_oLN.Fichier_charge Then
                Return m_oLN.Message_Erreur
            Else
                Return m_oLN.Texte_Statut()
            End If
        End Get
    End Property

    Public ReadOnly Property DateExpirationLicenceTemporaire() As DateTime
        Get
            Return m_oLN.DL_Date
        End Get
    End Property

    Public ReadOnly Property EstProtege() As Boolean
        Get
            Return m_oLN.Existe_Password()
        End Get
    End Property

    Public ReadOnly Property EstValide() As Boolean
        Get
            Return m_oLN.Fichier_charge()
        End Get
    End Property

    Public Property EstRemplacee() As Boolean
        Get
            Return m_bRemplacee
        End Get
        Set(ByVal value As Boolean)
            m_bRemplacee = value
        End Set
    End Property

    Public Property EstModifie() As Boolean
        Get
            Return m_bmodifie
        End Get
        Set(ByVal value As Boolean)
            m_bmodifie = value
        End Set
    End Property

#End Region

#Region " Paramètres utilisateurs "

    Public Property Selectionner_Toutes_Options() As Boolean
        Get
            Return m_oLN.Init_ToutesOptions
        End Get
        Set(ByVal Value As Boolean)
            m_oLN.Init_ToutesOptions = Value
        End Set
    End Property

    Public Property Site_Par_Defaut() As String
        Get
            Return m_oLN.Init_Site
        End Get
        Set(ByVal Value As String)
            m_oLN.Init_Site = Value
        End Set
    End Property

    Public Property List_Servers() As List(Of claXMLServeurLNServer)
        Get
            Return m_oLN.List_Servers
        End Get
        Set(ByVal value As List(Of claXMLServeurLNServer))
            m_oLN.List_Servers = value
        End Set
    End Property

    Public ReadOnly Property ModeVSW() As Boolean
        Get
            Return m_bEstModeVSW
        End Get
    End Property

    Public ReadOnly Property Message_Retour() As String
        Get
            Return m_oLN.Message_Retour
        End Get
    End Property

    ''' <summary>
    ''' Modifie le nom de la configuration
    ''' </summary>
    ''' <param name="p_Nom">Nouveau nom</param>
    ''' <returns>Vrai si le nom est modifié</returns>
    Public Function Change_Nom_Configuration(ByRef p_Nom As String) As Boolean

        If p_Nom.Trim.Length <= 0 Then Return False

        m_oLN.Description = p_Nom
        m_bmodifie = True

        Return True

    End Function

#End Region

#Region " Mode VSW "

    ''' <summary>
    ''' Traite l'accès au mode VSW
    ''' </summary>
    ''' <param name="p_Code">Code de déverrouillage saisi</param>
    ''' <returns>Vrai si le mode VSW est actif</returns>
    Public Function ActiveModeVSW(ByRef p_Code As System.Security.SecureString) As Boolean

        ' Tout d'abord, récupérer la clé de déverrouillage saisie
        Dim strSaisie As String = SecureStringToString(p_Code)
        ' puis calculer la clé attendue à partir de la date du jour et du numéro de configuration de la licence
        Dim strAttendu As String = ((Now.Year + Now.Month + Now.Day + Me.Numero_Configuration * 1000) * 77).ToString

        If strSaisie.CompareTo(strAttendu) = 0 Then
            ' indique que le code entré est celui attendu
            Me.m_bEstModeVSW = True
            ' applique à la licence que l'on est en mode VSW
            Me.m_oBag.LicenceManager.Mode_VSW = True
        Else
            Me.m_bEstModeVSW = False
            ' applique à la licence que l'on n'est plus en mode VSW
            Me.m_oBag.LicenceManager.Mode_VSW = False
        End If

        Return Me.m_bEstModeVSW
    End Function

    Public Function DesActiveModeVSW() As Boolean
        Me.m_bEstModeVSW = False
        Return True
    End Function

    Private Function SecureStringToString(ByVal value As System.Security.SecureString) As String
        Dim valuePtr As IntPtr = IntPtr.Zero
        Try
            valuePtr = Runtime.InteropServices.Marshal.SecureStringToGlobalAllocUnicode(value)
            Return Runtime.InteropServices.Marshal.PtrToStringUni(valuePtr)
        Finally
            Runtime.InteropServices.Marshal.ZeroFreeGlobalAllocUnicode(valuePtr)
        End Try
    End Function

#End Region

#Region " Gestion des licences "

    Public Function Recharger() As dsLicenceAffichage

        m_dsLicence = New dsLicenceAffichage
        Return getDataSetLicence()

    End Function

    ''' <summary>
    ''' Retourne le Dataset
    ''' </summary>
    Public Function getDataSetLicence() As dsLicenceAffichage

        Dim oRow As dsLicenceAffichage.Liste_AffichageRow
        Dim l_strColumn As String

        Dim nbLicencesPermanentes, nbLicencesTemporaires, NbLignesHorsCotingent As Integer
        nbLicencesPermanentes = getNombreLignesPermanentes()
        nbLicencesTemporaires = getNombreLignesTemporaires()
        NbLignesHorsCotingent = getNombreLignesHorsContingent()

        Dim ExisteTemporaire, ExistePermanente As Boolean
        ExisteTemporaire = ExisteLicenceTemporaire()
        ExistePermanente = ExisteLicencePermanente()

        Dim J, i, k, indexmax As Integer
        J = 0
        i = 0
        k = 0
        indexmax = 0

        For Each l_OptionLN As claOptionLN In getOptionsPermanente()
            Dim oCol As DataColumn
            ' Création dans le DS des options
            oCol = m_dsLicence.Liste_Affichage.Columns.Add(l_OptionLN.NumOption() & COLONNE_OPTION_INDIVIDUELLE, GetType(Boolean), "")
            oCol.Caption = l_OptionLN.Libelle()
            oCol.AllowDBNull = False
            oCol.DefaultValue = False
        Next

        For Each l_OptionLN As claOptionLN In getOptionsTemporaire()
            Dim oCol2 As DataColumn
            ' Création dans le DS des options
            oCol2 = m_dsLicence.Liste_Affichage.Columns.Add(l_OptionLN.NumOption() & COLONNE_TEMPORAIRE_INDIVIDUELLE, GetType(Boolean), "")
            oCol2.Caption = l_OptionLN.Libelle()
            oCol2.AllowDBNull = False
            oCol2.DefaultValue = False
        Next

        J = 1
        k = 1
        i = 1
        While k <= getNombreLicencesTemporairePrises()

            oRow = m_dsLicence.Liste_Affichage.NewListe_AffichageRow()

            oRow.Num_Ordre = J
            oRow.Temporaire = True
            oRow.Type_Lic = CTE_TYPE_TEMPORAIRE

            m_dsLicence.Liste_Affichage.Rows.Add(oRow)

            J = J + 1
            k = k + 1

        End While

        While i <= getNombreLicencesPermanentePrises()
            Dim oRow2 As dsLicenceAffichage.Liste_AffichageRow
            oRow2 = m_dsLicence.Liste_Affichage.NewListe_AffichageRow()

            oRow2.Num_Ordre = J
            oRow2.Temporaire = False
            oRow2.Type_Lic = CTE_TYPE_PERMANENTE

            m_dsLicence.Liste_Affichage.Rows.Add(oRow2)

            J = J + 1
            i = i + 1
        End While

        Dim oRow3 As dsLicenceAffichage.Liste_AffichageRow
        For indexmax = 1 To NbLignesHorsCotingent
            oRow3 = m_dsLicence.Liste_Affichage.NewListe_AffichageRow()

            oRow3.Num_Ordre = J
            oRow3.Temporaire = False
            oRow3.Hors_Contingent = True
            oRow3.Type_Lic = CTE_TYPE_VSW_HC

            m_dsLicence.Liste_Affichage.Rows.Add(oRow3)
            J = J + 1
        Next

        m_intNumOrdreMax = 1

        ' S'il existe des lignes possibles de traitement
        If J > 1 Then

            ' Boucle sur l'ensemble des utilisateurs (prend en compte tous les users même ceux qui sont hors du contingent)
            For Each l_User As claXMLServeurLNUser In m_oLN.Dic_Users.Values

                Dim index As Integer
                Dim row As dsLicenceAffichage.Liste_AffichageRow

                index = m_intNumOrdreMax

                m_intNumOrdreMax += 1

                row = m_dsLicence.Liste_Affichage.FindByNum_Ordre(index)

                row.Id_User = l_User.Id_User
                row.User_Name = l_User.Nom & " " & l_User.Prenom
                row.Windows_Name = l_User.WindowsName
                If l_User.DDU > DateTimeTools.Date_MinValueXML Then
                    row.Date_Derniere_Utilisation = l_User.DDU
                End If
                row.Cpt_Utilisation = l_User.Cpt_Utilisation
                row.Site = l_User.Site
                ' Util NOUVEAU (ie hors du contingent permanent)
                row.Nouveau = False

                ' Vérifie si l'utilisateur possède une machine associée
                If String.IsNullOrEmpty(l_User.MachineName) Then
                    row.Machine_Name = ""
                Else
                    row.Machine_Name = l_User.MachineName
                End If

                ' Vérifie si VSW associé
                row.Hors_Contingent = l_User.Hors_Contingent
                row.Temporaire = l_User.Temporaire
                If l_User.Hors_Contingent Then
                    row.Type_Lic = CTE_TYPE_VSW_HC
                ElseIf l_User.Temporaire Then
                    row.Type_Lic = CTE_TYPE_TEMPORAIRE
                Else
                    row.Type_Lic = CTE_TYPE_PERMANENTE
                End If

                If row.Hors_Contingent Then
                    ' 2018.02.15 - VRM-33 OPTIMISATION CHARGEMENT LICENCES NOMMEES
                    ' pour toutes les options de la licence,
                    For Each col As System.Data.DataColumn In m_dsLicence.Liste_Affichage.Columns
                        If col.ColumnName.EndsWith(COLONNE_OPTION_INDIVIDUELLE) Then
                            row.Item(col.ColumnName) = True
                        End If
                    Next
                    For Each col As System.Data.DataColumn In m_dsLicence.Liste_Affichage.Columns
                        If col.ColumnName.EndsWith(COLONNE_TEMPORAIRE_INDIVIDUELLE) Then
                            l_strColumn = col.ColumnName.Replace(COLONNE_TEMPORAIRE_INDIVIDUELLE, COLONNE_OPTION_INDIVIDUELLE)
                            If Not m_dsLicence.Liste_Affichage.Columns.Contains(l_strColumn) Then
                                row.Item(col.ColumnName) = True
                            End If
                        End If
                    Next
                Else

                    ' Recup des licences pour ce user
                    ' 2018.02.15(v1.13.5) - prise des options pour chacun des jetons de cet utilisateur.
                    For Each oJeton As claXMLServeurLNJeton In l_User.Liste_Jetons

                        l_strColumn = GetColumnNameJeton(oJeton.Num_Option, oJeton.Temporaire)
                        If m_dsLicence.Liste_Affichage.Columns.Contains(l_strColumn) Then
                            row.Item(l_strColumn) = True
                        End If
                    Next

                End If

            Next

        End If

        Return m_dsLicence

    End Function

    ''' <summary>
    ''' Vérif s'il existe une licence temporaire
    ''' </summary>
    Public Function ExisteLicenceTemporaire() As Boolean

        If m_oLN.Fichier_charge Then

            For Each l_licenceActivation As ClaCleActivation In m_oLN.Dic_CA.Values
                If l_licenceActivation.Partie = 1 AndAlso l_licenceActivation.Temporaire() Then
                    Return If(l_licenceActivation.Valide(), True, l_licenceActivation.Perimee())
                End If
            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Vérif s'il existe une licence permanente
    ''' </summary>
    Public Function ExisteLicencePermanente() As Boolean

        If m_oLN.Fichier_charge Then

            For Each l_licenceActivation As ClaCleActivation In m_oLN.Dic_CA.Values
                If (l_licenceActivation.Partie = 1 AndAlso Not l_licenceActivation.Temporaire) And l_licenceActivation.Valide() Then Return True
            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Vérifie si le nombre de jeton peut être débité ou non
    ''' </summary>
    ''' <param name="p_Temporaire">Argument de type temporaire</param>
    ''' <param name="p_NumOption">Argment numéro d'option</param>
    Public Function EstJetonDisponible(ByVal p_Temporaire As Boolean, ByVal p_NumOption As Integer) As Boolean

        Dim l_NbJetons As Integer = getNBJetonsOption(p_Temporaire, p_NumOption)
        Return m_oLN.Get_Nb_Jetons_Pris(p_NumOption, p_Temporaire) < l_NbJetons

    End Function

    ''' <summary>
    ''' Retourne le nombre de jetons pris pour cette option (temp ou perm)
    ''' </summary>
    Public Function getNbJetonsPrisOption(ByVal p_Temporaire As Boolean, ByVal p_NumOption As Integer) As Integer

        ' Récup le nom de la colonne
        Dim l_strColumn As String
        l_strColumn = GetColumnNameJeton(p_NumOption, p_Temporaire)

        Return CType(m_dsLicence.Liste_Affichage.Select("" & l_strColumn & " = true", "", DataViewRowState.CurrentRows), dsLicenceAffichage.Liste_AffichageRow()).Length

    End Function

    ''' <summary>
    ''' Prendre un jeton
    ''' </summary>
    Public Function PrendJeton(ByVal p_IdUser As Integer, ByVal p_NumOption As Integer, ByVal p_Temporaire As Boolean) As Boolean

        ' prend le jeton dans la licence si un jeton est disponible
        If EstJetonDisponible(p_Temporaire, p_NumOption) Then
            m_oLN.Ajouter_Jeton_User(p_IdUser, p_NumOption, p_Temporaire)
            m_bmodifie = True
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Libérer un Jeton
    ''' </summary>
    ''' <param name="p_IdUser">identifiant user</param>
    ''' <param name="p_NumOption">Numéro d'option</param>
    ''' <returns>Vrai si réussite</returns>
    Public Function LibereJeton(ByVal p_IdUser As Integer, ByVal p_NumOption As Integer) As Boolean

        m_oLN.Retirer_Jeton_User(p_IdUser, p_NumOption)
        m_bmodifie = True

        Return True

    End Function

    ''' <summary>
    ''' Contrôler le mot de passe
    ''' </summary>
    Public Function Controle_Securite(ByVal p_Password As String) As Boolean
        Return Me.m_oLN.Controler_Password(p_Password)
    End Function

    ''' <summary>
    ''' Modifier le mot de passe
    ''' </summary>
    Public Function Modifie_Securite(ByVal p_newPassword As String) As Boolean

        If Me.m_oLN.Modifier_Password(p_newPassword) Then
            m_bmodifie = True
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Permet d'ajouter une licence dans le DS
    ''' </summary>
    ''' <param name="p_Lic">licence</param>
    ''' <returns>Vrai en cas de réussite, False sinon</returns>
    Public Function Ajoute_Licence(ByRef p_Lic As claXMLServeurLNUser) As Boolean

        Dim index As Integer = -1

        If p_Lic.Hors_Contingent Then

            index = getNumOrdreMaxPourNouvelleLicenceHorsContingent()

        Else

            If p_Lic.Temporaire Then
                index = getNumOrdreMaxPourNouvelleLicenceTemporaire()
            Else
                index = getNumOrdreMaxPourNouvelleLicencePermanente()
            End If

        End If

        If m_oLN.Ajouter_User(p_Lic) Then
            Remplis_Licence(index, p_Lic)
            m_bmodifie = True
        Else
            Return False
        End If

        Return True

    End Function

    Private Sub Actualise_Licence(ByRef p_Lic2 As claXMLServeurLNUser)

        Dim l_rowX As dsLicenceAffichage.Liste_AffichageRow = GetlicenceFromUser(p_Lic2.Id_User)
        If l_rowX IsNot Nothing Then
            Remplis_Licence(l_rowX.Num_Ordre, p_Lic2)
        End If

    End Sub

    Private Sub Remplis_Licence(ByVal p_intOrdre As Integer, ByRef p_Lic As claXMLServeurLNUser)
        Dim strNomOption As String
        Dim l_row As dsLicenceAffichage.Liste_AffichageRow
        l_row = m_dsLicence.Liste_Affichage.FindByNum_Ordre(p_intOrdre)
        If l_row IsNot Nothing Then
            l_row.Windows_Name = p_Lic.WindowsName
            l_row.Site = p_Lic.Site
            l_row.User_Name = p_Lic.Nom & " " & p_Lic.Prenom
            If String.IsNullOrEmpty(p_Lic.MachineName) Then
                l_row.Machine_Name = ""
            Else
                l_row.Machine_Name = p_Lic.MachineName
            End If
            l_row.Id_User = p_Lic.Id_User
            l_row.Supprimer = False
            l_row.Temporaire = p_Lic.Temporaire
            l_row.Hors_Contingent = p_Lic.Hors_Contingent

            For Each col As System.Data.DataColumn In m_dsLicence.Liste_Affichage.Columns
                ' seulement les colonnes des options
                If Not (col.ColumnName.EndsWith(COLONNE_OPTION_INDIVIDUELLE) _
                OrElse col.ColumnName.EndsWith(COLONNE_TEMPORAIRE_INDIVIDUELLE)) Then Continue For
                l_row.Item(col.ColumnName) = False
            Next

            If Not l_row.Hors_Contingent Then

                For Each oJeton As claXMLServeurLNJeton In p_Lic.Liste_Jetons

                    strNomOption = GetColumnNameJeton(oJeton.Num_Option, oJeton.Temporaire)

                    If m_dsLicence.Liste_Affichage.Columns.Contains(strNomOption) Then
                        l_row.Item(strNomOption) = True
                    End If

                Next

                l_row.Type_Lic = CStr(IIf(p_Lic.Temporaire, CTE_TYPE_TEMPORAIRE, CTE_TYPE_PERMANENTE))

            Else
                For Each col As System.Data.DataColumn In m_dsLicence.Liste_Affichage.Columns
                    If col.ColumnName.EndsWith(COLONNE_OPTION_INDIVIDUELLE) Then
                        l_row.Item(col.ColumnName) = True
                    End If
                Next

                For Each col As System.Data.DataColumn In m_dsLicence.Liste_Affichage.Columns
                    If col.ColumnName.EndsWith(COLONNE_TEMPORAIRE_INDIVIDUELLE) Then
                        strNomOption = col.ColumnName.Replace(COLONNE_TEMPORAIRE_INDIVIDUELLE, COLONNE_OPTION_INDIVIDUELLE)
                        If Not m_dsLicence.Liste_Affichage.Columns.Contains(strNomOption) Then
                            l_row.Item(col.ColumnName) = True
                        End If
                    End If
                Next

                l_row.Type_Lic = CTE_TYPE_VSW_HC

            End If

        End If

    End Sub

    ''' <summary>
    ''' Retourne la ligne associée à un utilisateur
    ''' </summary>
    ''' <param name="p_IdUser">identifiant user</param>
    ''' <returns>La ligne trouvée, Nothing sinon</returns>
    Private Function GetlicenceFromUser(ByVal p_IdUser As Integer) As dsLicenceAffichage.Liste_AffichageRow

        Dim l_rowTrouvee As dsLicenceAffichage.Liste_AffichageRow = Nothing

        For Each l_row As dsLicenceAffichage.Liste_AffichageRow In m_dsLicence.Liste_Affichage.Rows
            If l_row.Id_User = p_IdUser Then
                l_rowTrouvee = l_row
                Exit For
            End If
        Next

        Return l_rowTrouvee

    End Function

    ''' <summary>
    ''' Supprime la licence du rang donné
    ''' </summary>
    ''' <param name="p_intOrdre">rang de la licence à supprimer</param>
    ''' <returns>Vrai</returns>
    Public Function Supprimer_Licence(ByVal p_intOrdre As Integer) As Boolean

        Dim l_row As dsLicenceAffichage.Liste_AffichageRow
        Dim l_User As claXMLServeurLNUser = Nothing

        l_row = m_dsLicence.Liste_Affichage.FindByNum_Ordre(p_intOrdre)
        l_User = get_Licence(p_intOrdre)

        If l_User IsNot Nothing Then
            ' Marque l'utilisateur comme supprimé
            l_User.Date_Suppression = Now
            l_User.User_Suppression = Environment.UserName
            l_row.Delete()
            m_oLN.Supprimer_User(l_User.Id_User)
        Else
            Efface_Licence(p_intOrdre)
        End If

        m_bmodifie = True

        Return True

    End Function

    ''' <summary>
    ''' Copie la liste des jetons
    ''' </summary>
    ''' <param name="p_Liste_Jetons">Liste des jetons à copier</param>
    Private Function Copie_Liste_Jetons(ByRef p_Liste_Jetons As List(Of claXMLServeurLNJeton)) As List(Of claXMLServeurLNJeton)

        Dim l_liste_MaJ As New List(Of claXMLServeurLNJeton)

        For Each l_jeton As claXMLServeurLNJeton In p_Liste_Jetons

            ' M.A.J de la liste
            Dim liste_jeton_majs As New claXMLServeurLNJeton
            liste_jeton_majs.Num_Option = l_jeton.Num_Option
            liste_jeton_majs.Temporaire = l_jeton.Temporaire

            l_liste_MaJ.Add(liste_jeton_majs)
        Next

        Return l_liste_MaJ
    End Function

    ''' <summary>
    ''' Vérif l'existence d'une option dans la licence
    ''' </summary>
    ''' <param name="p_NumOption">Numéro d'option</param>
    ''' <param name="p_Temporaire">Argument temporaire</param>
    ''' <returns>Vrai si l'option existe, false sinon</returns>
    Private Function ExisteOption(ByVal p_NumOption As Integer, ByVal p_Temporaire As Boolean) As Boolean

        Dim l_listeOptions As List(Of claOptionLN) = Nothing

        If p_Temporaire Then
            l_listeOptions = getOptionsTemporaire()
        Else
            l_listeOptions = getOptionsPermanente()
        End If

        For Each l_Option As claOptionLN In l_listeOptions
            If l_Option.NumOption = p_NumOption Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' retourne le numéro d'ordre suivant (à appeler pour chaque nouvelle licence permanente à créer)
    ''' </summary>
    ''' <returns>Le numéro d'ordre de la nouvelle ligne</returns>
    Private Function getNumOrdreMaxPourNouvelleLicencePermanente() As Integer

        Dim row As dsLicenceAffichage.Liste_AffichageRow = m_dsLicence.Liste_Affichage.NewListe_AffichageRow()

        row.Num_Ordre = m_intNumOrdreMax
        row.Nouveau = True
        row.Temporaire = False
        row.Machine_Name = String.Empty
        row.Windows_Name = String.Empty
        row.Supprimer = False
        row.Type_Lic = CTE_TYPE_PERMANENTE

        m_dsLicence.Liste_Affichage.AddListe_AffichageRow(row)

        m_intNumOrdreMax += 1

        Return row.Num_Ordre

    End Function

    ''' <summary>
    ''' retourne le numéro d'ordre suivant (à appeler pour chaque nouvelle licence hors contingent à créer)
    ''' </summary>
    ''' <returns>Le numéro d'ordre de la nouvelle ligne</returns>
    Private Function getNumOrdreMaxPourNouvelleLicenceHorsContingent() As Integer

        Dim row As dsLicenceAffichage.Liste_AffichageRow = m_dsLicence.Liste_Affichage.NewListe_AffichageRow()

        row.Num_Ordre = m_intNumOrdreMax
        row.Nouveau = True
        row.Temporaire = False
        row.Hors_Contingent = True
        row.Machine_Name = String.Empty
        row.Windows_Name = String.Empty
        row.Supprimer = False
        row.Type_Lic = CTE_TYPE_VSW_HC

        m_dsLicence.Liste_Affichage.AddListe_AffichageRow(row)

        m_intNumOrdreMax += 1

        Return row.Num_Ordre

    End Function

    ''' <summary>
    ''' retourne la licence explicite 
    ''' </summary>
    ''' <param name="p_intOrdre">rang de la licence</param>
    ''' <returns>une licence trouvée ou vide le cas échéant</returns>
    Public Function get_Licence(ByVal p_intOrdre As Integer) As claXMLServeurLNUser
        Dim l_row As dsLicenceAffichage.Liste_AffichageRow
        Dim l_User As claXMLServeurLNUser = Nothing
        l_row = m_dsLicence.Liste_Affichage.FindByNum_Ordre(p_intOrdre)
        If l_row IsNot Nothing Then
            If l_row.Id_User > -1 Then
                l_User = m_oLN.Dic_Users(l_row.Id_User)
            Else
                ' ne rien renseigner
                l_User = New CalreVo.Kernel.claXMLServeurLNUser
                l_User.Nom = String.Empty
            End If
        End If
        Return l_User
    End Function

    ''' <summary>
    ''' Efface la ligne de licence du rang donné
    ''' </summary>
    ''' <param name="p_intOrdre">rang de la licence à effacer</param>
    ''' <returns>Vrai si la licence est effacée</returns>
    Public Function Efface_Licence(ByVal p_intOrdre As Integer) As Boolean

        ' Effacer les données de la ligne
        Dim l_row As dsLicenceAffichage.Liste_AffichageRow
        l_row = m_dsLicence.Liste_Affichage.FindByNum_Ordre(p_intOrdre)

        ' Recherche la licence associée
        Dim l_licNomOfficielle As claXMLServeurLNUser = Nothing

        If l_row Is Nothing Then Return False

        If l_row.Nouveau Then
            ' Nouvelle ligne : remise à vide
            l_row.Machine_Name = String.Empty
            l_row.Id_User = -1
            l_row.Hors_Contingent = False
            l_row.Supprimer = False
            l_row.User_Name = String.Empty
            l_row.Windows_Name = String.Empty
        ElseIf l_row.Id_User <> -1 Then

            ' cette condition a été rajoutée le 12 février 2007 (pour erreurs dans le journal)

            l_licNomOfficielle = get_Licence(p_intOrdre)
            If Not l_licNomOfficielle Is Nothing Then
                l_row.User_Name = l_licNomOfficielle.Nom
                l_row.Windows_Name = l_licNomOfficielle.WindowsName
                If String.IsNullOrEmpty(l_licNomOfficielle.MachineName) Then
                    l_row.Machine_Name = ""
                Else
                    l_row.Machine_Name = l_licNomOfficielle.MachineName
                End If
                l_row.Hors_Contingent = l_licNomOfficielle.Hors_Contingent
                l_row.Temporaire = l_licNomOfficielle.Temporaire
                l_row.Supprimer = l_licNomOfficielle.Date_Suppression > DateTime.MinValue

            End If
        End If
        m_bmodifie = True

        Return True
    End Function

    Public Function Licence_Existe(ByVal p_NumOrdre As Integer, ByVal p_MachineName As String, ByVal p_UserName As String) As Integer

        Dim nbLettre As Integer = p_UserName.ToString.Trim.Length

        If nbLettre > 0 Then

            ' nom de machine vide si non renseigné
            If String.IsNullOrWhiteSpace(p_MachineName) Then p_MachineName = ""

            ' Recherche de la ligne associée à ce nom de machine, ce nom d'utilisateur
            Dim l_row As dsLicenceAffichage.Liste_AffichageRow()

            l_row = CType(m_dsLicence.Liste_Affichage.Select(m_dsLicence.Liste_Affichage.Machine_NameColumn.ColumnName &
                                            " = " & CalreVo.Kernel.SqlTools.PrepareString(p_MachineName.Trim, True) &
                                            " AND " & m_dsLicence.Liste_Affichage.Windows_NameColumn.ColumnName &
                                                    " = " & CalreVo.Kernel.SqlTools.PrepareString(p_UserName.Trim, True) &
                                                    " AND " & m_dsLicence.Liste_Affichage.Num_OrdreColumn.ColumnName &
                                                    " <> " & CalreVo.Kernel.SqlTools.PrepareString(CStr(p_NumOrdre), True)), dsLicenceAffichage.Liste_AffichageRow())

            If l_row.Length > 0 Then

                If l_row(0).Supprimer Then
                    Return 2
                End If
                Return 1
            End If

        End If

        Return 0

    End Function

#End Region

#Region " Gestion des calculs "

    Public Function Calcul_Cle_Demande_reactivation(ByVal p_NumOrdre As Integer) As String

        ' Calcul de la clé de déverrouillage de la licence
        Dim strCle As String = String.Empty
        get_Licence(p_NumOrdre)

        ' Renvoyer la clé.
        Return strCle

    End Function

#End Region

#Region " Les propriétés pour la vue "

    ''' <summary>
    ''' Vérifier s'il est possible d'ajouter une licence temporaire
    ''' </summary>
    ''' <returns>Vrai Si possible</returns>
    Public Function PeutAjouterTemporaire() As Boolean

        ' Tester si une ligne est disponible pour une licence temporaire (et, qu'il y a au moins une licence temporaire dans le fichier)
        If (Me.ExisteLicenceTemporaire() AndAlso getNombreLicencesTemporairePrises() < getNombreLignesTemporaires()) Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Vérif s'il est possible d'ajouter une licence permanente
    ''' </summary>
    ''' <returns>vrai si une ligne est disponible pour une licence permanente</returns>
    Public Function PeutAjouterPermanent() As Boolean

        ' Tester si une ligne est disponible pour une licence permanente
        If Me.ExisteLicencePermanente AndAlso getNombreLicencesPermanentePrises() < getNombreLignesPermanentes() Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Vérifier si des licences hors contingent peuvent être ajoutées.
    ''' </summary>
    ''' <returns>Vrai en mode VSW</returns>
    Public Function PeutAjouterHorsContingent() As Boolean
        Return Me.ModeVSW
    End Function

    ''' <summary>
    ''' Retourne la liste des servers pour cette licence
    ''' </summary>
    ''' <returns>Liste des serveurs</returns>
    Public Function Get_List_Servers_ToString() As String

        Dim l_strListServers As String = String.Empty

        For Each l_server As claXMLServeurLNServer In m_oLN.List_Servers

            ' Concaténer les servers
            StringTools.Concat(l_strListServers, ", ", l_server.MachineName())

        Next

        Return l_strListServers

    End Function

    ''' <summary>
    ''' Retourne le nombre de licences permanentes prises
    ''' </summary>
    Public Function getNombreLicencesPermanentePrises() As Integer
        Return m_oLN.Get_Nb_Users_Pris(False, False)
    End Function

    ''' <summary>
    ''' Retourne le nombre de licences temporaires prises
    ''' </summary>
    Public Function getNombreLicencesTemporairePrises() As Integer
        Return m_oLN.Get_Nb_Users_Pris(False, True)
    End Function

    ''' <summary>
    ''' Retourne le nombre de lignes prises hors du contingent
    ''' </summary>
    Public Function getNombreLignesHorsContingent() As Integer
        Return m_oLN.Get_Nb_Users_Pris(True, False)
    End Function

    ''' <summary>
    ''' Retourne le nombre de licences permanentes possibles
    ''' </summary>
    Public Function getNombreLignesPermanentes() As Integer
        Return m_oLN.NU_Perm
    End Function

    ''' <summary>
    ''' Retourne le nombre de licences temporaires périmées s'il y en a, sinon le nombre de licences temporaires
    ''' </summary>
    Public Function getNombreLignesTemporairesMemePerimee() As Integer
        Return If(m_oLN.NU_Temp_Perimee > 0, m_oLN.NU_Temp_Perimee, m_oLN.NU_Temp)
    End Function

    Public Function getNombreLignesTemporaires() As Integer
        Return m_oLN.NU_Temp
    End Function

    ''' <summary>
    ''' Retourne la liste des options permanentes
    ''' </summary>
    ''' <returns>List de claOptionLN</returns>
    Public Function getOptionsPermanente() As List(Of CalreVo.Kernel.claOptionLN)
        Return m_oLN.Get_Liste_Options(False)
    End Function

    ''' <summary>
    ''' Retourne la liste des options temporaires
    ''' </summary>
    ''' <returns>List de claOptionLN</returns>
    Public Function getOptionsTemporaire() As List(Of CalreVo.Kernel.claOptionLN)
        Return m_oLN.Get_Liste_Options(True)
    End Function

    ''' <summary>
    ''' Retourne le nombre de jetons disponibles
    ''' </summary>
    ''' <param name="p_Temporaire">argument temporaire</param>
    ''' <param name="p_numOption">argument de numéro d'option</param>
    ''' <returns>Résultat entier</returns>
    Public Function getNBJetonsOption(ByVal p_Temporaire As Boolean, ByVal p_numOption As Integer) As Integer
        Return m_oLN.Get_Nb_Jetons_Disponibles(p_numOption, p_Temporaire)
    End Function

    ''' <summary>
    ''' retourne la clé unique d'un jeton utilisateur pour un numéro d'option
    ''' </summary>
    ''' <param name="p_Num_Option">numéro de l'option</param>
    ''' <param name="p_Temporaire">temporaire ou non ?</param>
    ''' <returns>La clé</returns>
    Public Function GetColumnNameJeton(ByVal p_Num_Option As Integer, ByVal p_Temporaire As Boolean) As String

        Dim l_strColonne As String

        ' Quel est le nom de colonne pour savoir si la machine a un droit sur cette option ?
        If p_Temporaire Then
            l_strColonne = p_Num_Option & COLONNE_TEMPORAIRE_INDIVIDUELLE
        Else
            l_strColonne = p_Num_Option & COLONNE_OPTION_INDIVIDUELLE
        End If

        Return l_strColonne

    End Function

#End Region

End Class
