''' <summary>
''' Dialog that lets the user enter a configuration name and an optional memo, both exposed as
''' read/write properties so a caller can prefill them and read them back. The constructor stores
''' the context bag, builds the controls and then localizes all captions through the bag's Local
''' text service. OK accepts the entry only when the name is not blank, while Cancel and Escape
''' return Cancel. Every exit hides the form instead of disposing it, so the caller can still read
''' the properties after checking DialogResult.
''' </summary>
Public Class frmSaisieNomConfiguration
    Private m_oBag As ContextBag
    Private m_szValue1 As String
    Private m_szValue2 As String

    Public Sub New(ByRef p_oBag As ContextBag)
        ' The bag must be stored before LocalizeForm runs, because it reads m_oBag.Local, and
        ' InitializeComponent must come first so the controls being captioned exist.
        Me.m_oBag = p_oBag
        InitializeComponent()
        LocalizeForm()
    End Sub

    ''' <summary>
    ''' retourne ou définit le nom de la configuration matérielle
    ''' </summary>
    Public Property Nom_Configuration() As String
        Get
            Return Me.NameTextBox.BoxText
        End Get
        Set(ByVal value As String)
            Me.NameTextBox.BoxText = value
        End Set
    End Property
    ''' <summary>
    ''' retourne ou définit le mémo relatif à la configuration matérielle
    ''' </summary>
    Public Property Memo_Configuration() As String
        Get
            Return Me.MemoTextBox.BoxText
        End Get
        Set(ByVal value As String)
            Me.MemoTextBox.BoxText = value
        End Set
    End Property
    ''' <summary>
    ''' localise les éléments de la fenêtre
    ''' </summary>
    Private Sub LocalizeForm()

        Me.CancelButton.Text = Me.m_oBag.Local.GetText(ResourceIds.IdRes, "829", "frmSaisieNomConfiguration", {})
        Me.OkButton.Text = Me.m_oBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 62451), StringDecryptor.Decrypt("", 62246), {})
        ' The memo and name labels get the same fixed suffix appended after their localized text.
        Me.MemoTextBox.LabelText = Me.m_oBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 61734), StringDecryptor.Decrypt("", 60494), {}) & StringDecryptor.Decrypt("", 61069)
        Me.NameTextBox.LabelText = Me.m_oBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 60715), StringDecryptor.Decrypt("", 61908), {}) & StringDecryptor.Decrypt("", 61069)
        Me.Text = Me.m_oBag.Local.GetText(ResourceIds.IdRes, StringDecryptor.Decrypt("", 60919), StringDecryptor.Decrypt("", 62498), {})

    End Sub
    ''' <summary>
    '''  Traite  les évènements (Appui sur la touche Escape) du clavier 
    ''' </summary>
    Private Sub frmSaisieNomConfiguration_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then ' si Touche Escape, je sors sans rien enregistrer     
            Me.DialogResult = DialogResult.Cancel
            Me.Hide()
        End If
    End Sub

    Private Sub ValidateEntry()
        ' The warning title is fetched before the check even though only the blank-name branch
        ' uses it.
        Dim loc_SzMsgBoxTitle As String = Me.m_oBag.Local.GetText(ResourceIds.IdRes _
                                                , "1255" _
                                                , StringDecryptor.Decrypt("", 59282) _
                                                , {})

        ' The check reads Value rather than BoxText, and Trim makes a whitespace-only name such as
        ' "   " count as empty.
        If Me.NameTextBox.Value.ToString().Trim().Length = 0 Then
            System.Windows.Forms.MessageBox.Show(Me.m_oBag.Local.GetText(ResourceIds.IdRes, "386", StringDecryptor.Decrypt("", 63181), {}) _
                                                , loc_SzMsgBoxTitle _
                                                , MessageBoxButtons.OK _
                                                , MessageBoxIcon.Warning) ' afficher message "saisir nom"
            ' DialogResult stays unset here, so the dialog remains open for the user to correct
            ' the name.
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub OkButton_Click(sender As System.Object, e As System.EventArgs) Handles OkButton.Click
        Call ValidateEntry()
    End Sub

    Private Sub CancelButton_Click(sender As System.Object, e As System.EventArgs) Handles CancelButton.Click
        ' The properties still hold whatever was typed, so callers must check DialogResult before
        ' using them.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub
End Class
