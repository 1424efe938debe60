''' <summary>
''' Holds one process-wide integer in a shared field, read and written through the shared IdRes
''' property and set to zero by the shared constructor before first use.
''' </summary>
Public Class ResourceIds

    Private Shared currentIdRes As Integer
    Shared Sub New()
        IdRes = 0
    End Sub

    Public Shared Property IdRes As Integer
        Get
            Return ResourceIds.currentIdRes
        End Get
        Set(value As Integer)
            ResourceIds.currentIdRes = value
        End Set
    End Property
End Class
