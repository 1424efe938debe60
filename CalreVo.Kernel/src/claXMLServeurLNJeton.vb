''' <summary>
''' Jeton d'option pris par un utilisateur d'une licence nommée.
''' </summary>
Public Class claXMLServeurLNJeton

    Public Property Num_Option As Integer
    Public Property Temporaire As Boolean

End Class
