''' <summary>
''' Clé du poste (CP) : identifiant du poste de travail pour lequel les clés d'activation sont délivrées.
''' </summary>
Public Class claClePosteRoot

    Private m_CP As String = ""

    Public Sub New()
        m_CP = Stubs.ActivationKeyScheme.Code_Poste(Environment.MachineName)
    End Sub

    ''' <summary>Clé du poste, six groupes séparés par des tirets</summary>
    Public ReadOnly Property CP() As String
        Get
            Return m_CP
        End Get
    End Property

    ''' <summary>Vrai si la clé du poste a pu être calculée</summary>
    Public ReadOnly Property Valide() As Boolean
        Get
            Return m_CP.Split("-"c).Length = 6
        End Get
    End Property

End Class
