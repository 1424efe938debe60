''' <summary>
''' Paramètre de l'évènement permettant de traiter la progression de la 
''' barre de chargement
''' </summary>
Public Class VSProcessingStepEventArgs
    Inherits System.EventArgs

    ' Attributs privés
    Private _StepText As String
    Private _StepPourcent As Integer
    Private _Cancel As Boolean

    ' Constructeur
    Public Sub New(ByVal StepPourcent As Integer, ByVal StepText As String)
        ' Cancel starts False; a handler sets it True to ask for a stop. The percentage is
        ' stored as given, with no range check.
        _StepPourcent = StepPourcent
        _StepText = StepText
        _Cancel = False
    End Sub

    ' Propriétés
    Public ReadOnly Property StepText() As String
        Get
            Return _StepText
        End Get
    End Property

    Public ReadOnly Property StepPourcent() As Integer
        Get
            Return _StepPourcent
        End Get
    End Property

    Public Property Cancel() As Boolean
        Get
            Return _Cancel
        End Get
        Set(ByVal value As Boolean)
            _Cancel = value
        End Set
    End Property

End Class
