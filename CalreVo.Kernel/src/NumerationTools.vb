''' <summary>Outils de numération (base 32 des clés d'activation)</summary>
Public NotInheritable Class NumerationTools

    ''' <summary>Alphabet base 32 : chiffres et lettres sans I, L, O, U ('O' saisi vaut '0')</summary>
    Private Const BASE32_ALPHABET As String = "0123456789ABCDEFGHJKMNPQRSTVWXYZ"

    Private Sub New()
    End Sub

    Public Shared Function IsBase32Char(ByVal p_Caractere As Char) As Boolean
        Return BASE32_ALPHABET.IndexOf(p_Caractere) >= 0
    End Function

    ''' <summary>Ne garde d'un texte que les caractères base 32 (en majuscules, 'O' lu comme '0')</summary>
    Public Shared Function CleanUp_Base32String(ByVal p_Texte As String) As String
        Dim l_resultat As New System.Text.StringBuilder
        For Each l_caractere As Char In If(p_Texte, "").ToUpperInvariant()
            If l_caractere = "O"c Then l_caractere = "0"c
            If IsBase32Char(l_caractere) Then l_resultat.Append(l_caractere)
        Next
        Return l_resultat.ToString()
    End Function

End Class
