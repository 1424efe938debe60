Imports System
Imports System.Windows.Forms

Public Class frmPasswordLicenceNommee


#Region "Déclaration de l'objet de base pour la visibilité du Bag dans tout le formulaire."
    Dim m_oBag As ContextBag
#End Region

    Dim m_oControleur As claControleurLicenceNommee
    Dim m_ControleSecurite As Boolean

#Region "New pour initialiser la bag, code d'accès et gestion du keypreview"

    Public Sub New(ByRef p_oBag As ContextBag)
        m_oBag = p_oBag

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Valeur saisie comme mot de passe.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Code_Acces() As String
        Get
            Return PasswordTextBox.Value
        End Get
        Set(ByVal value As String)
            PasswordTextBox.Value = value
            ConfirmTextBox.Value = value
        End Set
    End Property

    Public Property Controle_Securite() As Boolean
        Get
            Return m_ControleSecurite
        End Get
        Set(ByVal value As Boolean)
            m_ControleSecurite = value
        End Set
    End Property

#End Region

#Region "Configurer Formulaire"

    Public Sub Formulaire_Configurer(ByRef p_Controleur As claControleurLicenceNommee)
        m_oControleur = p_Controleur

        If m_oControleur.EstProtege Then
            If Controle_Securite Then
                ' SI présence de droits spécificiques
                ' + droit d'utiliser la saisie rapide
                ' ALORS
                '   NE PAS mettre le code de sécurité pour l'utilisateur. 
                '   Adapte aussi la taille du formulaire.
                ConfirmTextBox.Visible = False
                Me.Height = Me.Height - ConfirmTextBox.Height
            End If
        End If

        ' Positionner les textes
        mFormDefinirLocal()

    End Sub

#End Region

#Region "Procédure pour positionner les textes"

    Private Sub mFormDefinirLocal()

        If Not m_oControleur.EstProtege Then
            PasswordTextBox.LabelText = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_080, cnsTransUnit_157)
        Else
            PasswordTextBox.LabelText = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_086, cnsTransUnit_071)
        End If

        ConfirmTextBox.LabelText = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_085, cnsTransUnit_022)
        OkButton.Text = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_075, cnsTransUnit_071)
        CancelButton.Text = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_111, cnsTransUnit_068)
        Me.Text = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_087, cnsTransUnit_150)

    End Sub

#End Region
#Region "Contrôle de saisie"

    ''' <summary>
    ''' Contrôle que tous les champs obligatoires sont bien non vides.
    ''' </summary>
    ''' <returns>Vrai si saisie ok</returns>
    ''' <remarks></remarks>
    Private Function PasswordLicenceNommee_SaisieControl() As Boolean

        Dim MaFrame As String = m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_099, cnsTransUnit_165)

        ' Si un objet de sécurité existe, 
        If m_oControleur.EstProtege Then

            ' SI la saisie rapide est active et 
            If Controle_Securite Then
                If Not m_oControleur.Controle_Securite(PasswordTextBox.BoxText) Then
                    MessageBox.Show(m_oControleur.Message_Retour, MaFrame, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If

                Return True
            End If

        End If

        ' Si le password n'est pas le même que la confirmation
        If PasswordTextBox.Value <> ConfirmTextBox.Value Then
            MessageBox.Show(m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_005, cnsTransUnit_134), MaFrame, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Si pas de password ou si le password est un champ vide
        ' Et pas de validation ======================================================
        If String.IsNullOrEmpty(PasswordTextBox.Value) OrElse String.IsNullOrWhiteSpace(PasswordTextBox.Value) Then
            If MessageBox.Show(m_oBag.Local.GetText(ResourceIds.IdRes, cnsTransUnit_081, cnsTransUnit_105), MaFrame, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Return False
            End If
            ' Validation = Il n'a pas choisi de ne pas enregistrer

        Else
            ' Si le Password fait moins de 3 caractères
            If PasswordTextBox.Value.ToString.Length < 3 Then
                MessageBox.Show(m_oBag.Local.GetText(ResourceIds.IdRes, "", ""), MaFrame, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
        End If

        ' Dans tous les autres cas validé : saisie de password classique ======================================================
        If Not m_oControleur.Modifie_Securite(PasswordTextBox.BoxText) Then
            MessageBox.Show(m_oControleur.Message_Retour, MaFrame, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        Return True

    End Function

#End Region


#Region "Bouton Ok"

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not PasswordLicenceNommee_SaisieControl() = True Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

#End Region
#Region "Bouton Cancel"

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Hide()
    End Sub

#End Region
#Region "Bouton Cancel par la touche échap ou entrer"

    Private Sub frmPasswordLicenceNommee_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
        End If
    End Sub

    Private Sub frmCodeAcces_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PasswordTextBox.KeyDown
        If e.KeyCode = Keys.Return Then
            If PasswordLicenceNommee_SaisieControl() = True Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Hide()
            End If
        End If
    End Sub

#End Region

End Class
