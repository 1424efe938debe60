''' <summary>
''' Option d'une licence nommée, pour laquelle des jetons sont attribués aux utilisateurs.
''' </summary>
Public Class claOptionLN

    ''' <summary>
    ''' The constructor alone sets all three fields, and only read-only properties expose them, so
    ''' an option cannot change after creation; to alter its number, label or validity, build a new
    ''' instance.
    ''' </summary>
    Private m_NumOption As Integer
    Private m_Libelle As String
    Private m_Valide As Boolean

    Public Sub New(ByVal p_NumOption As Integer, ByVal p_Libelle As String, ByVal p_Valide As Boolean)
        m_NumOption = p_NumOption
        m_Libelle = p_Libelle
        m_Valide = p_Valide
    End Sub

    Public ReadOnly Property NumOption() As Integer
        Get
            Return m_NumOption
        End Get
    End Property

    Public ReadOnly Property Libelle() As String
        Get
            Return m_Libelle
        End Get
    End Property

    Public ReadOnly Property Valide() As Boolean
        Get
            Return m_Valide
        End Get
    End Property

End Class
