
''' <summary>
''' Holds one shared integer, IdRes, which starts at zero.
''' </summary>
Public Class SessionState
    Public Shared Property IdRes As Integer = 0
End Class
