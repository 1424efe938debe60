Imports CalreVo.Kernel

Partial Public Class claControleurLicenceNommee

    ' Suffixes des colonnes d'options (jetons) du Dataset d'affichage : "<NumOption>_<suffixe>"
    Public Const COLONNE_OPTION_INDIVIDUELLE As String = "_" & CL_ITEM_JET
    Public Const COLONNE_TEMPORAIRE_INDIVIDUELLE As String = "_" & CL_ITEM_TEMP

    ' Types de ligne (colonne Type_Lic du Dataset d'affichage)
    Public Const CTE_TYPE_PERMANENTE As String = "P"
    Public Const CTE_TYPE_TEMPORAIRE As String = "T"
    Public Const CTE_TYPE_VSW_HC As String = "H"

    ''' <summary>
    ''' retourne le numéro d'ordre suivant (à appeler pour chaque nouvelle licence temporaire à créer)
    ''' </summary>
    ''' <returns>Le numéro d'ordre de la nouvelle ligne</returns>
    Private Function getNumOrdreMaxPourNouvelleLicenceTemporaire() As Integer

        Dim row As dsLicenceAffichage.Liste_AffichageRow = m_dsLicence.Liste_Affichage.NewListe_AffichageRow()

        row.Num_Ordre = m_intNumOrdreMax
        row.Nouveau = True
        row.Temporaire = True
        row.Machine_Name = String.Empty
        row.Windows_Name = String.Empty
        row.Supprimer = False
        row.Type_Lic = CTE_TYPE_TEMPORAIRE

        m_dsLicence.Liste_Affichage.AddListe_AffichageRow(row)

        m_intNumOrdreMax += 1

        Return row.Num_Ordre

    End Function

    ''' <summary>
    ''' Retourne l'utilisateur de la licence
    ''' </summary>
    ''' <param name="p_IdUser">identifiant user</param>
    ''' <returns>L'utilisateur, Nothing s'il n'existe pas</returns>
    Public Function Licence(ByVal p_IdUser As Integer) As claXMLServeurLNUser

        If m_oLN.Dic_Users.ContainsKey(p_IdUser) Then Return m_oLN.Dic_Users(p_IdUser)

        Return Nothing

    End Function

    ''' <summary>
    ''' Met à jour la ligne d'affichage d'un utilisateur modifié
    ''' </summary>
    ''' <param name="p_Lic">utilisateur modifié</param>
    ''' <returns>Vrai</returns>
    Public Function Modifie_Licence(ByRef p_Lic As claXMLServeurLNUser) As Boolean

        Actualise_Licence(p_Lic)
        m_bmodifie = True

        Return True

    End Function

    ''' <summary>
    ''' Active (p_Active = Vrai) ou désactive (p_Active = Faux) la licence du rang donné
    ''' </summary>
    ''' <param name="p_intOrdre">rang de la licence</param>
    ''' <param name="p_Active">Vrai pour activer, Faux pour désactiver</param>
    ''' <returns>Vrai si l'état de la licence est modifié</returns>
    Public Function Basculer_Licence(ByVal p_intOrdre As Integer, ByVal p_Active As Boolean) As Boolean

        Dim l_row As dsLicenceAffichage.Liste_AffichageRow = m_dsLicence.Liste_Affichage.FindByNum_Ordre(p_intOrdre)
        If l_row Is Nothing OrElse l_row.Id_User = -1 Then Return False

        Dim l_User As claXMLServeurLNUser = get_Licence(p_intOrdre)

        If p_Active Then
            l_User.Date_Suppression = DateTime.MinValue
            l_User.User_Suppression = String.Empty
        Else
            l_User.Date_Suppression = Now
            l_User.User_Suppression = Environment.UserName
        End If
        l_row.Supprimer = Not p_Active

        m_bmodifie = True

        Return True

    End Function

End Class
