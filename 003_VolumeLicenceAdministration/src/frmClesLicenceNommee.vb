' Shows a named licence's activation-key screen: the workstation key split into six boxes, the
' licence's product details, and the two activation keys returned by Licence.Chercher_CA. The
' constructor stores the context bag, licence, licence manager and edit flag, and builds the
' title. Formulaire_Configurer must then run before the form is shown, because it fills every
' label and sets the two key fields that the buttons rely on. Each button opens a modal
' frmCleActivationLN on one of the stored keys, or on no key. After that dialog closes, the
' licence panel is redrawn if the licence reports a change.
Option Strict On
Option Explicit On

Imports CalreVo.Kernel

Public Class frmClesLicenceNommee

    Private Bag As ContextBag
    Private Locals As ClaLocalisation
    Private LicenceManager As claLicenceManagerServeurLN
    Private Licence As ClaLicenceNommee
    Private CleActivationAcceptee As ClaCleActivation
    Private CleActivationRefusee As ClaCleActivation

    Private Titre_Licence As String = ""
    Private Modification_Autorisee As Boolean

#Region "Initialisation"
    ''' <summary>
    ''' p_Bag and p_Licence are read at once, so neither may be Nothing. For example, product "X"
    ''' with LIC_NC 5 gives the title "X - Number of workstations - 5", with the middle text in the
    ''' language that Locals picks.
    ''' </summary>
    Sub New(ByRef p_Bag As ContextBag, ByRef p_Licence As ClaLicenceNommee, ByVal p_Modification_Autorisee As Boolean)
        ' Cet appel est requis par le Concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Bag = p_Bag
        LicenceManager = Bag.LicenceManager
        Modification_Autorisee = p_Modification_Autorisee
        Licence = p_Licence
        Locals = Bag.Local

        Titre_Licence = Licence.Nom_Produit & " - " & Locals.GetText(ResourceIds.IdRes, "Nombre de stations", "Number of workstations") & " - " & Licence.LIC_NC
    End Sub

    Private Sub frmClesLicenceNommee_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Setting DialogResult on a form shown with ShowDialog closes it, so Escape works like the
        ' Cancel button.
        If (e.KeyCode = System.Windows.Forms.Keys.Escape) Then
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Each caption label gets a trailing tab after its localized text. Every string here is
    ''' fetched with resource id 0 and a French and an English fallback.
    ''' </summary>
    Private Sub AfficherTexte()
        Me.Text = Locals.GetText(0, "Cles d'activation", "Activation Keys")

        CancelButton.Text = Locals.GetText(0, "Annuler", "Cancel")

        NameLabel.Text = Locals.GetText(0, "Description", "Description") & vbTab
        CaptionLabel.Text = Locals.GetText(0, "Machine", "Machine") & vbTab
        ServerLabel.Text = Locals.GetText(0, "Signature", "Signature") & vbTab
        LegendLabel.Text = Locals.GetText(0, "Numéro", "Number") & vbTab
        ModeLabel.Text = Locals.GetText(0, "Produit", "Product") & vbTab
        HeaderLabel.Text = Locals.GetText(0, "Edition", "Edition") & vbTab
        ClientLabel.Text = Locals.GetText(0, "CRCE", "CRCE") & vbTab
        SerialLabel.Text = Locals.GetText(0, "Nombre", "Number") & vbTab
        NoteLabel.Text = Locals.GetText(0, "Date création", "Creation date") & vbTab
        SitePartLabel.Text = Locals.GetText(0, "Nombre de stations", "Number of workstations") & vbTab

        EditButton.Text = Locals.GetText(0, "En utiliser une autre", "Use another one")
    End Sub
    ''' <summary>
    ''' AfficherCadre_Licence must run before the user can click the key buttons, because it fills
    ''' CleActivationAcceptee and CleActivationRefusee, which Utiliser passes on. The copy button is
    ''' shown only when the licence's workstation key is valid.
    ''' </summary>
    Public Sub Formulaire_Configurer()
        AfficherTexte()

        CopyButton.Visible = Licence.ClePoste.Valide

        AfficherCadre_CleActivation()
        AfficherCadre_Licence()
        EditButton.Enabled = Modification_Autorisee
    End Sub

#End Region

#Region "Clé activation"
    Private Sub AfficherCadre_CleActivation()
        Dim Valeurs() As String


        ' The key is read from the licence manager, not from Licence, and is split on hyphens.
        Valeurs = LicenceManager.ClePoste.CP.Split(CChar("-"))

        ' Only exactly six segments (UBound 5) fill the boxes, e.g. "A-B-C-D-E-F" puts "A" in part
        ' 1 and "F" in part 6. Any other count blanks the boxes.
        If (UBound(Valeurs) = 5) Then
          PosteKeyPart1.Text = Valeurs(0)
          PosteKeyPart3.Text = Valeurs(2)
          PosteKeyPart4.Text = Valeurs(3)
          PosteKeyPart5.Text = Valeurs(4)
          PosteKeyPart6.Text = Valeurs(5)
          PosteKeyPart2.Text = Valeurs(1)
      Else
          PosteKeyPart1.Text = ""
          PosteKeyPart3.Text = ""
          PosteKeyPart4.Text = ""
          PosteKeyPart6.Text = ""
          PosteKeyPart2.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Redraws the licence frame and can be called again after a child dialog changes the licence.
    ''' </summary>
    Private Sub AfficherCadre_Licence()
        TitleLabel.Text = Titre_Licence

        ProductNameLabel.Text = Licence.Nom_Produit
        VersionLabel.Text = Licence.Nom_Version
        CrcLabel.Text = Licence.LIC_CRCE
        SiteLabel.Text = CStr(Licence.LIC_NC)
        DescriptionLabel.Text = Licence.Description

        ' Both fields are cleared and then looked up again, so a key that has vanished from the
        ' licence no longer drives a button.
        CleActivationRefusee = Nothing
        CleActivationAcceptee = Nothing
        ' Both lookups pass 1; the Boolean argument selects which key ends up in each field.
        CleActivationAcceptee = Licence.Chercher_CA(1, False)
        CleActivationRefusee = Licence.Chercher_CA(1, True)

        If Not (CleActivationAcceptee Is Nothing) Then
            ActivationDescriptionLabel.Text = CleActivationAcceptee.Description
            ActivationStatusLabel.Text = CleActivationAcceptee.Texte_Statut
            ' A key whose Acceptee flag is set is highlighted in LemonChiffon; otherwise both
            ' labels keep the normal control colour.
            If (CleActivationAcceptee.Acceptee) Then
                ActivationDescriptionLabel.BackColor = Color.LemonChiffon
                ActivationStatusLabel.BackColor = Color.LemonChiffon
            Else
                ActivationDescriptionLabel.BackColor = SystemColors.Control
                ActivationStatusLabel.BackColor = SystemColors.Control
            End If
            ' The button for a key is visible only when that key was found, so Utiliser is never
            ' reached through a hidden button.
            ActivationButton.Visible = True
        Else
            ActivationDescriptionLabel.Text = "" & Locals.GetText(0, "", "") & ""
            ActivationStatusLabel.Text = ""
            ActivationDescriptionLabel.BackColor = SystemColors.Control
            ActivationStatusLabel.BackColor = SystemColors.Control
            ActivationButton.Visible = False
        End If

        If Not (CleActivationRefusee Is Nothing) Then
            TemporaryDescriptionLabel.Text = CleActivationRefusee.Description
            TemporaryStatusLabel.Text = CleActivationRefusee.Texte_Statut
            If (CleActivationRefusee.Acceptee) Then
                TemporaryDescriptionLabel.BackColor = Color.LemonChiffon
                TemporaryStatusLabel.BackColor = Color.LemonChiffon
            Else
                TemporaryDescriptionLabel.BackColor = SystemColors.Control
                TemporaryStatusLabel.BackColor = SystemColors.Control
            End If
            TemporaryActivationButton.Visible = True
        Else
            TemporaryDescriptionLabel.Text = "" & Locals.GetText(0, "", "") & ""
            TemporaryStatusLabel.Text = ""
            TemporaryDescriptionLabel.BackColor = SystemColors.Control
            TemporaryStatusLabel.BackColor = SystemColors.Control
            TemporaryActivationButton.Visible = False
        End If

        StatusLabel.Text = Licence.Texte_Statut
        ' A non-empty error message is appended directly after the status text.
        If (Licence.Message_Erreur.Length > 0) Then
            StatusLabel.Text &= "" & Licence.Message_Erreur
        End If

    End Sub

    ''' <summary>
    ''' True opens the dialog on the refused key and False on the accepted key. The dialog gets the
    ''' form's own edit permission.
    ''' </summary>
    Private Sub Utiliser(ByVal p_ClePoste As Boolean)
        Dim Form_CleActivationEnCours As frmCleActivationLN
        If (p_ClePoste = True) Then
            Form_CleActivationEnCours = New frmCleActivationLN(Bag, Licence, CleActivationRefusee, Titre_Licence, Modification_Autorisee)
        Else
            Form_CleActivationEnCours = New frmCleActivationLN(Bag, Licence, CleActivationAcceptee, Titre_Licence, Modification_Autorisee)
        End If

        Form_CleActivationEnCours.Formulaire_Configurer()
        Form_CleActivationEnCours.ShowDialog(Me)
        ' The child form is disposed as soon as its modal session ends; nothing from it is read
        ' afterwards.
        Form_CleActivationEnCours.Dispose()

        ' The panel is redrawn only when the description or the licence was flagged as modified,
        ' which skips needless redraws.
        If (Licence.DescriptionModifiee = True OrElse Licence.LicenceModifiee = True) Then
            AfficherCadre_Licence()
        End If

    End Sub

    ''' <summary>
    ''' Opens the dialog with no key and with editing always allowed, so a new key can be entered.
    ''' The redraw check here looks only at LicenceModifiee.
    ''' </summary>
    Private Sub Saisir()
        Dim Form_CleActivationEnCours As frmCleActivationLN
        Form_CleActivationEnCours = New frmCleActivationLN(Bag, Licence, Nothing, Titre_Licence, True)

        Form_CleActivationEnCours.Formulaire_Configurer()
        Form_CleActivationEnCours.ShowDialog(Me)
        Form_CleActivationEnCours.Dispose()

        If (Licence.LicenceModifiee = True) Then
            AfficherCadre_Licence()
        End If

    End Sub
#End Region

#Region "Evènements Boutons"

    Private Sub ValiderAnnuler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub InscrirePressePapier(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyButton.Click
        ' Copies Licence.ClePoste.CP, the same string that the six boxes show in split form.
        Clipboard.SetDataObject(Licence.ClePoste.CP)
    End Sub

    Private Sub UtiliserCle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivationButton.Click
        Utiliser(False)
    End Sub

    ''' <summary>
    ''' The temporary-activation button leads to the key held in CleActivationRefusee.
    ''' </summary>
    Private Sub ConfirmerCle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TemporaryActivationButton.Click
        Utiliser(True)
    End Sub

    Private Sub SaisirCle(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditButton.Click
        Saisir()
    End Sub

#End Region

End Class
