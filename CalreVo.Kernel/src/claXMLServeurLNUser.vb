''' <summary>
''' Utilisateur (poste) d'une licence nommée, avec ses jetons d'options.
''' </summary>
Public Class claXMLServeurLNUser

    Private m_Id_User As Integer = -1

    ''' <summary>Identifiant de l'utilisateur dans la licence (attribué par ClaLicenceNommee.Ajouter_User)</summary>
    Public Property Id_User() As Integer
        Get
            Return m_Id_User
        End Get
        Friend Set(ByVal value As Integer)
            m_Id_User = value
        End Set
    End Property

    Public Property Nom As String = ""
    Public Property Prenom As String = ""
    Public Property WindowsName As String = ""
    Public Property MachineName As String = ""
    Public Property Site As String = ""
    ''' <summary>Date de dernière utilisation</summary>
    Public Property DDU As Date = Date.MinValue
    Public Property Cpt_Utilisation As Integer
    Public Property Hors_Contingent As Boolean
    Public Property Temporaire As Boolean
    Public Property Liste_Jetons As New List(Of claXMLServeurLNJeton)
    Public Property Date_Suppression As Date = Date.MinValue
    Public Property User_Suppression As String = ""

    ''' <summary>Copie de l'utilisateur et de ses jetons</summary>
    Friend Function Copier() As claXMLServeurLNUser
        Dim l_Copie As claXMLServeurLNUser = CType(Me.MemberwiseClone(), claXMLServeurLNUser)
        l_Copie.Liste_Jetons = New List(Of claXMLServeurLNJeton)
        For Each l_Jeton As claXMLServeurLNJeton In Liste_Jetons
            l_Copie.Liste_Jetons.Add(New claXMLServeurLNJeton With {.Num_Option = l_Jeton.Num_Option, .Temporaire = l_Jeton.Temporaire})
        Next
        Return l_Copie
    End Function

End Class
