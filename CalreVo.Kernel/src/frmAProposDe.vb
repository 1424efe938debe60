''' <summary>Boîte "A propos de" : produit, version, copyright, liens</summary>
Public Class frmAProposDe
    Inherits Form

    ''' <summary>
    ''' This may be Nothing. OnLoad then falls back to Application.ProductName and
    ''' Application.ProductVersion.
    ''' </summary>
    Private ReadOnly _licenceManager As claLicenceManager
    ''' <summary>
    ''' Read only in OnLoad, so entries must be added through DicUrl before the form is shown. Later
    ''' entries do not appear.
    ''' </summary>
    Private ReadOnly _dicUrl As New Dictionary(Of String, String)

    Private ReadOnly picLogo As New PictureBox
    Private ReadOnly picIcone As New PictureBox
    Private ReadOnly lblProduit As New Label
    Private ReadOnly lblVersion As New Label
    Private ReadOnly lblCopyright As New Label
    Private ReadOnly pnlLiens As New FlowLayoutPanel
    Private ReadOnly btnOK As New Button

    ''' <param name="p_LicenceManager">Licence du produit (nom, version)</param>
    ''' <param name="p_Licence_Visible">Non utilisé par cette boîte</param>
    Public Sub New(ByVal p_LicenceManager As claLicenceManager, ByVal p_Licence_Visible As Boolean)
        _licenceManager = p_LicenceManager

        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(460, 260)

        picLogo.SetBounds(12, 12, 436, 70)
        picLogo.SizeMode = PictureBoxSizeMode.Zoom
        picIcone.SetBounds(12, 92, 48, 48)
        picIcone.SizeMode = PictureBoxSizeMode.Zoom
        lblProduit.SetBounds(72, 92, 376, 20)
        lblProduit.Font = New Font(Me.Font, FontStyle.Bold)
        lblVersion.SetBounds(72, 114, 376, 20)
        lblCopyright.SetBounds(72, 136, 376, 20)
        pnlLiens.SetBounds(72, 160, 376, 50)
        pnlLiens.FlowDirection = FlowDirection.TopDown
        btnOK.SetBounds(360, 222, 88, 26)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        Me.AcceptButton = btnOK
        ' OK is also the cancel button, so Escape closes the dialog with DialogResult.OK as well.
        Me.CancelButton = btnOK

        Me.Controls.AddRange(New Control() {picLogo, picIcone, lblProduit, lblVersion, lblCopyright, pnlLiens, btnOK})
    End Sub

    ''' <summary>
    ''' Copied to lblCopyright in OnLoad, so it must be set before the form is shown.
    ''' </summary>
    Public Property Texte_Copyright As String = ""

    ''' <summary>Liens affichés : texte -> adresse</summary>
    Public ReadOnly Property DicUrl() As Dictionary(Of String, String)
        Get
            Return _dicUrl
        End Get
    End Property

    Public Property Logo() As Image
        Get
            Return picLogo.Image
        End Get
        Set(ByVal value As Image)
            picLogo.Image = value
        End Set
    End Property

    Public Property IconPng() As Image
        Get
            Return picIcone.Image
        End Get
        Set(ByVal value As Image)
            picIcone.Image = value
        End Set
    End Property

    ''' <summary>Saisie du code poste dans la boîte (non proposée par cette boîte)</summary>
    Public Property Saisie_CP_Activee As Boolean

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' If the manager is Nothing or its Nom_Produit is empty, the caption and title fall back
        ' to Application.ProductName.
        Dim l_produit As String = If(_licenceManager IsNot Nothing, _licenceManager.Nom_Produit, "")
        If String.IsNullOrEmpty(l_produit) Then l_produit = Application.ProductName

        Me.Text = l_produit
        lblProduit.Text = l_produit
        ' The version falls back the same way. An empty Nom_Version gives "Version " followed by
        ' Application.ProductVersion.
        lblVersion.Text = "Version " & If(_licenceManager IsNot Nothing AndAlso Not String.IsNullOrEmpty(_licenceManager.Nom_Version), _licenceManager.Nom_Version, Application.ProductVersion)
        lblCopyright.Text = Texte_Copyright

        ' The panel is emptied first so that the links are built afresh from _dicUrl each time
        ' OnLoad runs.
        pnlLiens.Controls.Clear()
        For Each l_lien As KeyValuePair(Of String, String) In _dicUrl
            Dim l_label As New LinkLabel
            l_label.AutoSize = True
            ' An entry with an empty key shows its address as the link text. For example, key ""
            ' with value "X" displays "X".
            l_label.Text = If(String.IsNullOrEmpty(l_lien.Key), l_lien.Value, l_lien.Key)
            ' Lien_Clique reads the address back from Tag, not from the displayed text.
            l_label.Tag = l_lien.Value
            AddHandler l_label.LinkClicked, AddressOf Lien_Clique
            pnlLiens.Controls.Add(l_label)
        Next

        ' The base OnLoad runs last, so Load event handlers already see the filled labels and
        ' links.
        MyBase.OnLoad(e)
    End Sub

    Private Sub Lien_Clique(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        Try
            ' Process.Start opens the address through the shell. Any exception is swallowed, so a
            ' failing link simply does nothing.
            Process.Start(CStr(CType(sender, LinkLabel).Tag))
        Catch
        End Try
    End Sub

End Class
