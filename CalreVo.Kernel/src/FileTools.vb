''' <summary>Outils sur les fichiers</summary>
Public NotInheritable Class FileTools

    Private Sub New()
    End Sub

    ''' <summary>Remplace par '_' les caractères interdits dans un nom de fichier (Windows et système courant)</summary>
    Public Shared Function Convert_String_to_FileName(ByVal p_Texte As String) As String
        Dim l_interdits As New HashSet(Of Char)(System.IO.Path.GetInvalidFileNameChars())
        For Each l_caractere As Char In "\/:*?""<>|"
            l_interdits.Add(l_caractere)
        Next

        Dim l_resultat As New System.Text.StringBuilder
        For Each l_caractere As Char In If(p_Texte, "")
            If l_interdits.Contains(l_caractere) OrElse Char.IsControl(l_caractere) Then
                l_resultat.Append("_"c)
            Else
                l_resultat.Append(l_caractere)
            End If
        Next
        Return l_resultat.ToString().Trim()
    End Function

End Class
