Public Class claGlobalInfo
    Public Const NOM_PRODUIT As String = "Volume_Licence_Administration"
    Public Const NOM_PRODUIT_ETENDU As String = "Volume Licence Administration"
    Public Const LICENCE_COPYRIGHT As String = "2015-2017"
    Public Const SMTP_SERVER_DEFAUT As String = "smtp.mailserver.example"
    Private Shared _version As String = ""
    Public Shared Property Version_Produit() As String
        Get
            Return _version
        End Get
        Set(ByVal Value As String)
            _version = Value
        End Set
    End Property

End Class
