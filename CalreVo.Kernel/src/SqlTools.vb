''' <summary>Outils pour les expressions de filtre des DataTable / DataView</summary>
Public NotInheritable Class SqlTools

    Private Sub New()
    End Sub

    ''' <summary>Littéral texte d'une expression de filtre : apostrophes doublées, entouré d'apostrophes si p_Quotes</summary>
    Public Shared Function PrepareString(ByVal p_Valeur As String, ByVal p_Quotes As Boolean) As String
        Dim l_valeur As String = If(p_Valeur, "").Replace("'", "''")
        If p_Quotes Then Return "'" & l_valeur & "'"
        Return l_valeur
    End Function

    ''' <summary>Ajoute à p_Filtre (avec AND) la condition "colonne LIKE '%texte%'" sur chacune des colonnes données (reliées par OR).
    ''' Les colonnes vides sont ignorées : sans colonne, le filtre reste inchangé.</summary>
    Public Shared Sub addLikeMidFilter(ByRef p_Filtre As String, ByVal p_Texte As String, ByVal p_Colonne1 As String, ByVal p_Colonne2 As String, ByVal p_Colonne3 As String)
        Dim l_motif As String = "'%" & Echapper_Like(If(p_Texte, "")) & "%'"
        Dim l_conditions As New List(Of String)

        For Each l_colonne As String In New String() {p_Colonne1, p_Colonne2, p_Colonne3}
            If Not String.IsNullOrWhiteSpace(l_colonne) Then l_conditions.Add("[" & l_colonne & "] LIKE " & l_motif)
        Next
        If l_conditions.Count = 0 Then Exit Sub

        Dim l_condition As String = "(" & String.Join(" OR ", l_conditions) & ")"
        If String.IsNullOrEmpty(p_Filtre) Then
            p_Filtre = l_condition
        Else
            p_Filtre = p_Filtre & " AND " & l_condition
        End If
    End Sub

    Private Shared Function Echapper_Like(ByVal p_Texte As String) As String
        Dim l_resultat As New System.Text.StringBuilder
        For Each l_caractere As Char In p_Texte
            Select Case l_caractere
                Case "*"c, "%"c, "["c, "]"c
                    l_resultat.Append("[").Append(l_caractere).Append("]")
                Case "'"c
                    l_resultat.Append("''")
                Case Else
                    l_resultat.Append(l_caractere)
            End Select
        Next
        Return l_resultat.ToString()
    End Function

End Class
