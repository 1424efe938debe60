''' <summary>
''' Base des gestionnaires de licences.
''' </summary>
Public Class ClaLicenceManagerRoot

    ''' <summary>Clé d'un produit (table Lic_Produit) construite à partir du code produit et de la version de licence</summary>
    Public Shared Function Construire_Cle_Produit(ByVal p_IL As Integer, ByVal p_VL As Integer) As String
        Return p_IL.ToString("000") & "." & p_VL.ToString("000")
    End Function

End Class
