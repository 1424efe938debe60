''' <summary>
''' One entry of the list of a combo, list or image column: a code, its label and an optional
''' image. Code and Libelle are properties because the combo binds them by name.
''' </summary>
Public Class VSDataGridViewItemDataSource

    Private _Code As String
    Private _Libelle As String
    Private _Image As Image

    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            _Code = value
        End Set
    End Property

    Public Property Libelle() As String
        Get
            Return _Libelle
        End Get
        Set(ByVal value As String)
            _Libelle = value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
        End Set
    End Property

    ''' <summary>
    ''' The item's text is its label.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _Libelle
    End Function

End Class
