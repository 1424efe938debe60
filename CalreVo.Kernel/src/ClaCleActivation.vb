''' <summary>
''' Clé d'activation (CA) d'une licence nommée : partie 1 ou 2, temporaire ou permanente.
''' Le décodage et le contrôle de la clé sont faits par le procédé de clés de l'éditeur (Stubs.ActivationKeyScheme).
''' </summary>
Public Class ClaCleActivation

    Private m_CA As String
    Private m_Partie As Integer
    Private m_Temporaire As Boolean
    Private m_DL_Date As Date = Date.MinValue
    Private m_Chargee As Boolean
    Private m_Decodage As Stubs.ActivationKeyDecoding

    Public Property Description As String = ""

    ''' <summary>Clé saisie, décodée pour le poste p_CP</summary>
    Friend Sub New(ByVal p_CA As String, ByVal p_Partie As Integer, ByVal p_CP As String)
        m_CA = p_CA
        m_Partie = p_Partie
        m_Decodage = Stubs.ActivationKeyScheme.Decoder(p_CA, p_Partie, p_CP)
        m_Temporaire = m_Decodage.Temporaire
        m_DL_Date = m_Decodage.DL_Date
    End Sub

    ''' <summary>Clé lue dans un fichier de licence (type et date tels qu'enregistrés), décodée pour le poste p_CP</summary>
    Friend Sub New(ByVal p_CA As String, ByVal p_Partie As Integer, ByVal p_CP As String, ByVal p_Temporaire As Boolean, ByVal p_DL_Date As Date, ByVal p_Description As String)
        Me.New(p_CA, p_Partie, p_CP)
        If Not m_Decodage.Valide Then
            m_Temporaire = p_Temporaire
            m_DL_Date = p_DL_Date
        End If
        Description = p_Description
        m_Chargee = True
    End Sub

    ''' <summary>Regroupe une clé en groupes séparés par des tirets : un premier groupe de 1 à 4 caractères puis des groupes de 4</summary>
    Public Shared Function Grouper_CA(ByVal p_CA As String) As String
        Dim l_Cle As String = If(p_CA, "").Replace("-", "").Replace(" ", "").ToUpperInvariant
        Dim l_Groupes As New List(Of String)
        Dim l_Longueur As Integer = l_Cle.Length Mod 4
        If l_Longueur = 0 Then l_Longueur = 4
        Dim l_Position As Integer = 0
        While l_Position < l_Cle.Length
            l_Groupes.Add(l_Cle.Substring(l_Position, Math.Min(l_Longueur, l_Cle.Length - l_Position)))
            l_Position += l_Longueur
            l_Longueur = 4
        End While
        Return String.Join("-", l_Groupes)
    End Function

    Public ReadOnly Property CA() As String
        Get
            Return m_CA
        End Get
    End Property

    Public ReadOnly Property Partie() As Integer
        Get
            Return m_Partie
        End Get
    End Property

    Public ReadOnly Property Temporaire() As Boolean
        Get
            Return m_Temporaire
        End Get
    End Property

    ''' <summary>Date limite (clé temporaire)</summary>
    Public ReadOnly Property DL_Date() As Date
        Get
            Return m_DL_Date
        End Get
    End Property

    ''' <summary>Vrai si la clé a été lue dans le fichier de licence</summary>
    Public ReadOnly Property Chargee() As Boolean
        Get
            Return m_Chargee
        End Get
    End Property

    Public ReadOnly Property Valide() As Boolean
        Get
            Return m_Decodage.Valide
        End Get
    End Property

    Public Function Perimee() As Boolean
        Return m_Temporaire AndAlso m_DL_Date > Date.MinValue AndAlso m_DL_Date < Now
    End Function

    Public ReadOnly Property Acceptee() As Boolean
        Get
            Return Valide AndAlso Not Perimee()
        End Get
    End Property

    Public ReadOnly Property LIC_IL() As Integer
        Get
            Return m_Decodage.IL
        End Get
    End Property

    Public ReadOnly Property LIC_VL() As Integer
        Get
            Return m_Decodage.VL
        End Get
    End Property

    Public ReadOnly Property LIC_NC() As Integer
        Get
            Return m_Decodage.NC
        End Get
    End Property

    Public ReadOnly Property LIC_CRCE() As String
        Get
            Return m_Decodage.CRCE
        End Get
    End Property

    ''' <summary>Chaîne des options (voir claChaineOptions)</summary>
    Public ReadOnly Property OPT() As String
        Get
            Return m_Decodage.OPT
        End Get
    End Property

    ''' <summary>Nombre d'utilisateurs accordé par la clé</summary>
    Friend ReadOnly Property NU() As Integer
        Get
            Return If(Valide, m_Decodage.NU, 0)
        End Get
    End Property

    Public ReadOnly Property Message_Erreur() As String
        Get
            Return m_Decodage.Message_Erreur
        End Get
    End Property

    Public ReadOnly Property Code_Erreur() As String
        Get
            Return m_Decodage.Code_Erreur
        End Get
    End Property

    Public ReadOnly Property Texte_Statut() As String
        Get
            If m_Temporaire AndAlso m_DL_Date > Date.MinValue Then
                Return m_Decodage.Texte_Statut & " - " & m_DL_Date.ToShortDateString()
            End If
            Return m_Decodage.Texte_Statut
        End Get
    End Property

End Class
