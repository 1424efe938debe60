Imports CalreVo.Kernel
Public Class frmOptionsLicenceNommee
    'Class which manages the options about named licences
    Private m_oBag As ContextBag 'Set IdRes
    Private m_oLicence As ClaLicenceNommee 'Set Licence
    Public Sub New(ByRef p_oBag As ContextBag)
        m_oBag = p_oBag
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        UpdateLocalizedTexts()
    End Sub
    Public Property Selectionner_Toutes_Options As Boolean
        Get
            Selectionner_Toutes_Options = SelectAllCheckBox.Checked
        End Get
        Set(ByVal Value As Boolean)
            SelectAllCheckBox.Checked = Value
        End Set
    End Property
    Public Property Site_Par_Defaut As String 'Get or Set the default site
        Get
            Site_Par_Defaut = CStr(SiteTextBox.Value)
        End Get
        Set(ByVal Value As String)
            SiteTextBox.Value = Value
        End Set
    End Property
    Public Property Licence As ClaLicenceNommee 'Get or Set the licence set
        Get
            Licence = m_oLicence
        End Get
        Set(ByVal Value As ClaLicenceNommee)
            m_oLicence = Value
        End Set
    End Property
    Public Sub Formulaire_Configurer()

    End Sub
    Private Sub UpdateLocalizedTexts() 'Updates the localized elements
        SeparatorLine.Text = m_oBag.Local.GetText(ResourceIds.IdRes, "frmOptions_RCNL", "Autres options", New String() {})
        HeaderLine.Text = m_oBag.Local.GetText(ResourceIds.IdRes, "", "", New String() {})
        SelectAllCheckBox.LabelText = m_oBag.Local.GetText(ResourceIds.IdRes, "", "", New String() {})
        SiteTextBox.LabelText = m_oBag.Local.GetText(ResourceIds.IdRes, "", "", New String() {})
        OkButton.Text = m_oBag.Local.GetText(ResourceIds.IdRes, "", "", New String() {})
        CancelButton.Text = m_oBag.Local.GetText(ResourceIds.IdRes, "", "", New String() {})
        Me.Text = m_oBag.Local.GetText(ResourceIds.IdRes, "", "", New String() {})
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click 'By clicking on ok
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click 'By clicking on cancel
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub frmOptionsLicenceNommee_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown 'By pressing escape
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
        End If
    End Sub


End Class
