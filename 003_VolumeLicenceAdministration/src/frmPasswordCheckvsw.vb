' Shows a password dialog whose buttons, Escape and Enter only set DialogResult and hide the form,
' so the caller can still read the typed text afterwards. The caller reads Acces_Valide after the
' dialog closes. That property copies the text box value into a read-only SecureString and returns
' whatever the controller's ActiveModeVSW gives for it.
Option Explicit On

Imports System.Security

Public Class frmPasswordCheckvsw

    Private m_Bag As ContextBag
    Private m_Controleur As claControleurLicenceNommee

    Public Sub New(ByRef p_oBag As ContextBag, ByRef p_Controleur As claControleurLicenceNommee)
        ' Both fields are set before TraduitForm runs, because TraduitForm reads m_Bag.
        m_Bag = p_oBag
        m_Controleur = p_Controleur

        'Cet appel est requis par le concepteur.
        InitializeComponent()

        '' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        TraduitForm()

    End Sub

    ''' <summary>
    ''' Each read builds a fresh SecureString and calls ActiveModeVSW again, so reading the property
    ''' twice checks the password twice.
    ''' </summary>
    Public ReadOnly Property Acces_Valide()
        Get
            Dim s As String
            Dim l As Integer

            Dim c As Char
            Dim securePassword As SecureString = New SecureString()

            s = Me.PasswordTextBox.Value.ToString()
            For l = 0 To s.Length - 1 Step 1
                c = s(l)
                securePassword.AppendChar(c)
            Next

            ' Locking the string stops later changes to it once it is handed to the controller.
            securePassword.MakeReadOnly()
            Return m_Controleur.ActiveModeVSW(securePassword)
        End Get
    End Property

    Private Sub TraduitForm()

        Me.PasswordTextBox.LabelText = m_Bag.Local.GetText(ResourceIds.IdRes, my_ecran_Password, my_element_password)

        'pourquoi ces textes sont ils dispersés dans le designer ???
        Me.CancelButton.Text = m_Bag.Local.GetText(ResourceIds.IdRes, my_ecran_frmSaisie_Serveur_Cache, my_element_bnCancel)
        ' The button texts reuse another screen's resources, and the title comes from a third.
        Me.OkButton.Text = m_Bag.Local.GetText(ResourceIds.IdRes, my_ecran_frmSaisie_Serveur_Cache, my_element_bnOK)
        Me.Text = m_Bag.Local.GetText(ResourceIds.IdRes, my_ecran_Explorateur, my_element_titre)

    End Sub

    Private Sub frmPasswordCheckvsw_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Hide()
        End If

        If e.KeyCode = Keys.Enter Then
            Me.DialogResult = DialogResult.OK
            Me.Hide()
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles OkButton.Click

        Me.DialogResult = DialogResult.OK
        ' Hide keeps the form and its text box alive, so Acces_Valide can still be read after the
        ' dialog closes.
        Me.Hide()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles CancelButton.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Hide()

    End Sub
End Class
