''' <summary>
''' Gestion des licences : licence du produit lui-même (affichée par la boîte "A propos de").
''' </summary>
Public Class claLicenceManager
    Inherits ClaLicenceManagerRoot

    ''' <summary>Code produit (0 => pas de limitation du nombre de licences)</summary>
    Public Property LIC_IL As Integer
    ''' <summary>Version de licence (0 => pas de limitation du nombre de licences)</summary>
    Public Property LIC_VL As Integer
    Public Property LIC_CLV As String = ""
    Public Property LIC_NbParties As Integer
    Public Property LIC_AvecCRCE As Boolean
    Public Property LIC_CEV As String = ""
    Public Property Nom_Produit As String = ""
    Public Property Nom_Version As String = ""
    Public Property Texte_Application As String = ""

End Class
