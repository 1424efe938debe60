''' <summary>
''' Chaîne des options d'une clé d'activation : une suite de chiffres, chaque position porte une valeur
''' (lue par GetOptionString) ou des indicateurs (bits de la valeur du chiffre, lus par GetOptionBool).
''' </summary>
Public Class claChaineOptions

    Private m_Options As String

    Public Sub New(ByVal p_Options As String)
        m_Options = If(p_Options, "").Trim
    End Sub

    ''' <summary>Indicateur numéro p_Bit (1 = bit de poids 1, 2 = bit de poids 2...) du chiffre à la position p_Position</summary>
    Public Function GetOptionBool(ByVal p_Position As Integer, ByVal p_Bit As Integer) As Boolean
        Dim l_Chiffre As Integer = CInt(Val(GetOptionString(p_Position, 1)))
        Return ((l_Chiffre >> (p_Bit - 1)) And 1) = 1
    End Function

    ''' <summary>Texte de p_Longueur chiffres à partir de la position p_Position (1 = premier), "" hors de la chaîne</summary>
    Public Function GetOptionString(ByVal p_Position As Integer, ByVal p_Longueur As Integer) As String
        If p_Position < 1 OrElse p_Position > m_Options.Length Then Return ""
        Return Mid(m_Options, p_Position, p_Longueur)
    End Function

End Class
