Imports CalreVo.Kernel

''' <summary>
''' Fiche de saisie d'une ligne de la licence nommée (un utilisateur) : ajout ou modification.
''' </summary>
Public Class frmDetailLicenceNommee

    Private m_oBag As ContextBag
    Private m_oControleur As claControleurLicenceNommee
    Private m_Mode As eModeSaisie
    ''' <summary>
    ''' Stays -1 until Configurer_Formulaire sets it. Callers pass -1 in add mode and the grid's ID
    ''' column value when editing; Valider hands it to Licence_Existe.
    ''' </summary>
    Private m_NumOrdre As Integer = -1
    ''' <summary>
    ''' The record being filled in: a new instance in add mode, otherwise the one the controller
    ''' returns for p_NumOrdre. Valider writes the trimmed fields into it.
    ''' </summary>
    Private m_User As claXMLServeurLNUser

    ''' <summary>Type de la ligne à saisir</summary>
    Public Property Temporaire As Boolean
    ''' <summary>
    ''' The caller sets these flags before showing the form. In add mode they choose which quota
    ''' check runs and which type flags are stored.
    ''' </summary>
    Public Property Permanent As Boolean
    Public Property Hors_Contingent As Boolean

    Public Sub New(ByRef p_oBag As ContextBag, ByRef p_Controleur As claControleurLicenceNommee)
        m_oBag = p_oBag
        m_oControleur = p_Controleur

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Prépare la fiche
    ''' </summary>
    ''' <param name="p_Mode">Ajout, Edition (ligne hors contingent hors mode VSW : consultation) ou EditionService</param>
    ''' <param name="p_Licence">Licence nommée</param>
    ''' <param name="p_NumOrdre">rang de la ligne dans la grille (-1 en ajout)</param>
    Public Sub Configurer_Formulaire(ByVal p_Mode As eModeSaisie, ByVal p_Licence As ClaLicenceNommee, ByVal p_NumOrdre As Integer)

        m_Mode = p_Mode
        m_NumOrdre = p_NumOrdre

        If m_Mode = eModeSaisie.Ajout Then
            m_User = New claXMLServeurLNUser
            ' A new line starts with only the site filled, taken from the controller's default
            ' site.
            SiteTextBox.BoxText = m_oControleur.Site_Par_Defaut
        Else
            m_User = m_oControleur.get_Licence(p_NumOrdre)
            NomTextBox.BoxText = m_User.Nom
            PrenomTextBox.BoxText = m_User.Prenom
            WindowsNameTextBox.BoxText = m_User.WindowsName
            MachineNameTextBox.BoxText = m_User.MachineName
            SiteTextBox.BoxText = m_User.Site
        End If

        ' Edition is pure consultation: all five boxes are locked and OK is disabled, so Valider
        ' cannot run. EditionService leaves everything editable.
        If m_Mode = eModeSaisie.Edition Then
            For Each l_Box As CalreVo.Controls.VSTextBox In New CalreVo.Controls.VSTextBox() {NomTextBox, PrenomTextBox, WindowsNameTextBox, MachineNameTextBox, SiteTextBox}
                l_Box.ReadOnly = True
            Next
            OkButton.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Contrôle la saisie puis ajoute ou met à jour la ligne
    ''' </summary>
    ''' <returns>Vrai si la ligne est enregistrée</returns>
    Private Function Valider() As Boolean

        ' The trimmed login and machine are used both for the checks below and as the stored
        ' values, so surrounding spaces never reach the record.
        Dim l_Login As String = WindowsNameTextBox.BoxText.Trim
        Dim l_Machine As String = MachineNameTextBox.BoxText.Trim

        If l_Login.Length = 0 Then
            MessageBox.Show(m_oBag.Local.GetText(ResourceIds.IdRes, "frmDetailLicenceNommee_LoginObligatoire", "Le login Windows est obligatoire."), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Any non-zero result from Licence_Existe is treated as a duplicate for this machine/login
        ' pair.
        If m_oControleur.Licence_Existe(m_NumOrdre, l_Machine, l_Login) <> 0 Then
            MessageBox.Show(m_oBag.Local.GetText(ResourceIds.IdRes, "frmDetailLicenceNommee_Doublon", "Cet utilisateur existe déjà pour cette machine."), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If m_Mode = eModeSaisie.Ajout Then
            ' Exactly one quota check runs: out-of-quota wins, then temporary, else permanent. For
            ' example, Hors_Contingent=True with Temporaire=True calls only
            ' PeutAjouterHorsContingent.
            If Not (If(Hors_Contingent, m_oControleur.PeutAjouterHorsContingent(), If(Temporaire, m_oControleur.PeutAjouterTemporaire(), m_oControleur.PeutAjouterPermanent()))) Then
                MessageBox.Show(m_oBag.Local.GetText(ResourceIds.IdRes, "frmDetailLicenceNommee_Quota", "Aucune licence disponible pour ce type de ligne."), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        m_User.Nom = NomTextBox.BoxText.Trim
        m_User.Prenom = PrenomTextBox.BoxText.Trim
        m_User.WindowsName = l_Login
        m_User.MachineName = l_Machine
        m_User.Site = SiteTextBox.BoxText.Trim

        ' Type flags are written only when adding; an edited line keeps the flags it already had.
        If m_Mode = eModeSaisie.Ajout Then
            m_User.Hors_Contingent = Hors_Contingent
            ' An out-of-quota line is never stored as temporary: Temporaire=True with
            ' Hors_Contingent=True stores Temporaire=False.
            m_User.Temporaire = Temporaire AndAlso Not Hors_Contingent
            If Not m_oControleur.Ajoute_Licence(m_User) Then
                MessageBox.Show(m_oControleur.Message_Retour, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Else
            m_oControleur.Modifie_Licence(m_User)
        End If

        Return True

    End Function

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not Valider() Then Exit Sub
        Me.DialogResult = DialogResult.OK
        ' Hide rather than Close keeps the instance alive, so the caller can read DialogResult and
        ' then dispose the form itself.
        Me.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub frmDetailLicenceNommee_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape ends the form the same way as the Cancel button.
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Hide()
        End If
    End Sub

End Class
