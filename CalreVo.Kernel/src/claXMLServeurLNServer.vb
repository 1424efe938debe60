''' <summary>
''' Serveur de licences déclaré dans une licence nommée.
''' </summary>
Public Class claXMLServeurLNServer

    ''' <summary>Nom de la machine serveur</summary>
    Public Property Name As String = ""

    Public ReadOnly Property MachineName() As String
        Get
            Return Name
        End Get
    End Property

End Class
