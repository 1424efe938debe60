''' <summary>Outils sur les chaînes</summary>
Public NotInheritable Class StringTools

    Private Sub New()
    End Sub

    ''' <summary>Compare les p_NbParties premières parties (séparées par des points) de deux numéros de version</summary>
    ''' <returns>-1 si p_Version1 est antérieure, 0 si égale, 1 si postérieure</returns>
    Public Shared Function Comparer_Versions(ByVal p_Version1 As String, ByVal p_Version2 As String, ByVal p_NbParties As Integer) As Integer
        Dim l_parties1() As String = If(p_Version1, "").Split("."c)
        Dim l_parties2() As String = If(p_Version2, "").Split("."c)

        For l_index As Integer = 0 To p_NbParties - 1
            Dim l_valeur1 As Long = If(l_index < l_parties1.Length, CLng(Val(l_parties1(l_index))), 0)
            Dim l_valeur2 As Long = If(l_index < l_parties2.Length, CLng(Val(l_parties2(l_index))), 0)
            If l_valeur1 < l_valeur2 Then Return -1
            If l_valeur1 > l_valeur2 Then Return 1
        Next
        Return 0
    End Function

    ''' <summary>Ajoute p_Ligne à p_Texte sur une nouvelle ligne</summary>
    Public Shared Sub ConcatNewLine(ByRef p_Texte As String, ByVal p_Ligne As String)
        Concat(p_Texte, vbNewLine, p_Ligne)
    End Sub

    ''' <summary>Ajoute p_Valeur à p_Texte, précédée de p_Separateur si p_Texte n'est pas vide</summary>
    Public Shared Sub Concat(ByRef p_Texte As String, ByVal p_Separateur As String, ByVal p_Valeur As String)
        If String.IsNullOrEmpty(p_Texte) Then
            p_Texte = p_Valeur
        Else
            p_Texte = p_Texte & p_Separateur & p_Valeur
        End If
    End Sub

End Class
