''' <summary>
''' A pop-up form showing a title and a message; setting the message regrows the form to fit the
''' wrapped text, and activation pulls it back inside the screen's working area. Clicking the close
''' icon or the title closes it, and Escape ends it with an Abort result.
''' </summary>
Public Class frmPopUp

    ''' <summary> Property Texte: Propriété du texte affiché </summary>
    Public Property Texte() As String
        Get
            Return MessageLabel.Text
        End Get
        Set(ByVal Value As String)
            MessageLabel.Text = Value
            ' Only the message resizes the form; the title does not.
            AutosizeForm()
        End Set
    End Property
    ''' <summary> Property Titre: Propriété du titre </summary>
    Public Property Titre() As String
        Get
            Return TitleLabel.Text
        End Get
        Set(ByVal Value As String)
            TitleLabel.Text = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        TitleLabel.Text = ""
        TitleLabel.Text = ""
    End Sub

    Private Sub Form_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseIcon.Click
        Me.Close()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = DialogResult.Abort
        End If
    End Sub

    Public Sub SetIconWarning()
        Me.WarningIcon.Image = Me.IconImages.Images(0)
    End Sub

    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Only the right and bottom edges are corrected.
        If Me.Right > My.Computer.Screen.WorkingArea.Right Then
            Me.Left = My.Computer.Screen.WorkingArea.Right - Me.Width
        End If
        If Me.Bottom > My.Computer.Screen.WorkingArea.Bottom Then
            Me.Top = My.Computer.Screen.WorkingArea.Bottom - Me.Height
        End If
    End Sub

    Private Sub AutosizeForm()
        Dim oGraph As Graphics = MessageLabel.CreateGraphics()
        ' Resetting to 80 each call keeps repeated resizes from piling up.
        Me.Height = 80
        ' Measured 50 against a 30-pixel label adds 20, giving height 100.
        Dim iWidthAdd As Integer = CInt(oGraph.MeasureString(MessageLabel.Text, MessageLabel.Font, MessageLabel.Width).Height) - MessageLabel.Height
        If iWidthAdd > 0 Then
            Me.Height += iWidthAdd
        End If
        oGraph.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TitleLabel.Click
        Me.Close()
    End Sub

End Class
