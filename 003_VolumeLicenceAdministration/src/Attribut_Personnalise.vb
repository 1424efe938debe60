''' <summary>
''' Classe dérivant de Attribut utilisée pour définir
''' l'image associée à une valeur d'une énumération.
''' </summary>
Public Class Attribut_Image
    Inherits Attribute

    'Propriétés privés
    Private m_ImageCritere As String

    ''' <summary>
    ''' Constructeur standard. Créé un nouvel attribut avec la valeur fournie.
    ''' </summary>
    ''' <param name="p_ImageCritere">Descriptif de l'attribut</param>
    Public Sub New(ByVal p_ImageCritere As String)
        m_ImageCritere = p_ImageCritere
    End Sub

    'Propriétés de la classes Accesseurs
    Public Property ImageCritere() As String
        Get
            Return m_ImageCritere
        End Get
        Set(ByVal Value As String)
            m_ImageCritere = Value
        End Set
    End Property
End Class

''' <summary>
''' Classe dérivant de Attribut utilisée pour définir
''' un numéro de localisation.
''' </summary>
Public Class Attribut_Localisation
    Inherits Attribute

    Private m_strCode As String

    Public Sub New(ByVal p_strCode As String)
        m_strCode = p_strCode
    End Sub
    Public Property CodeLocalisation() As String
        Get
            Return m_strCode
        End Get
        Set(ByVal Value As String)
            m_strCode = Value
        End Set
    End Property
End Class

''' <summary>
''' Classe dérivant de Attribut utilisée pour définir
''' la localisation source.
''' </summary>
Public Class Attribut_Source_Localisation
    Inherits Attribute

    'Propriétés privés
    Private m_strSourceCode As String

    ''' <summary>
    ''' Constructeur standard. Créé un nouvel attribut avec la valeur fournie.
    ''' </summary>
    ''' <param name="p_strSourceCode">Descriptif de l'attribut</param>
    Public Sub New(ByVal p_strSourceCode As String)
        m_strSourceCode = p_strSourceCode
    End Sub

    'Propriétés de la classe Accesseurs
    Public Property SourceLocalisation() As String
        Get
            Return m_strSourceCode
        End Get
        Set(ByVal value As String)
            m_strSourceCode = value
        End Set
    End Property
End Class

''' <summary>
''' Classe dérivant de Attribute utilisée pour définir
''' une valeur source associée à une valeur d'une énumération.
''' </summary>
Public Class Attribut_Source
    Inherits Attribute

    ' Propriétés privés
    Private m_valeur As String

    ''' <summary>
    ''' Constructeur standard. Créé un nouvel attribut avec la valeur fournie.
    ''' </summary>
    ''' <param name="p_valeur">Descriptif de l'attribut</param>
    Public Sub New(ByVal p_valeur As String)
        m_valeur = p_valeur
    End Sub

    ' Propriétés de la Classe Accesseurs
    Public Property Valeur() As String
        Get
            Return m_valeur
        End Get
        Set(ByVal value As String)
            m_valeur = value
        End Set
    End Property

End Class
