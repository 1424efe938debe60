''' <summary>Outils sur les dates</summary>
Public NotInheritable Class DateTimeTools

    ''' <summary>Plus petite date significative des fichiers XML (une date inférieure ou égale vaut "pas de date")</summary>
    Public Shared ReadOnly Date_MinValueXML As Date = New Date(1900, 1, 1)

    Private Sub New()
    End Sub

    ''' <summary>Date au format court de la culture courante</summary>
    Public Shared Function DateToLocalString(ByVal p_Date As Date) As String
        Return p_Date.ToString("d", Globalization.CultureInfo.CurrentCulture)
    End Function

End Class
