' Event data that carries one string code to handlers; Code can be changed after the event data is
' built.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Public Class CodeEventArg
    Inherits System.EventArgs

    Private _strCode As String


    Public Property Code() As String
        Get
            Return _strCode
        End Get
        Set(ByVal value As String)
            _strCode = value
        End Set
    End Property

#Region " Constructeur "

    Public Sub New()
        ' Parameterless construction yields an empty code rather than Nothing.
        _strCode = String.Empty
    End Sub

    Public Sub New(ByVal p_strCode As String)
        _strCode = p_strCode
    End Sub
#End Region

End Class
