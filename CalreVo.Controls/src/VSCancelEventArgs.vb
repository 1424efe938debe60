' Carries a cancel flag, inherited from CancelEventArgs, together with a read-only value fixed at
' construction; the parameterless constructor leaves the value Nothing.
Imports System.ComponentModel

#Region "VSCancelEventArgs"

''' <summary>
''' VSCancelEventArgs
''' </summary>
Public Class VSCancelEventArgs
    Inherits CancelEventArgs

    Private _Value As Object

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByVal Cancel As Boolean, ByVal Value As Object)
        MyBase.New(Cancel)
        _Value = Value
    End Sub

    ReadOnly Property Value() As Object
        Get
            Return _Value
        End Get
    End Property

End Class

#End Region
