Imports System.Threading

''' <summary>Fenêtre de progression affichée par claProgression depuis son propre thread</summary>
Public Class frmProgression
    Inherits Form

    ''' <summary>Mise à jour d'une barre de progression (valeur 0..100, négative = barre masquée ; libellé)</summary>
    Public Delegate Sub Delegate_Progression(ByVal p_Valeur As Integer, ByVal p_Texte As String)

    Private ReadOnly lblEtat As New Label
    Private ReadOnly lblProgression1 As New Label
    Private ReadOnly pgbProgression1 As New ProgressBar
    Private ReadOnly lblProgression2 As New Label
    Private ReadOnly pgbProgression2 As New ProgressBar
    Private WithEvents btnAnnuler As New Button

    Private _eventHandle() As EventWaitHandle
    Private _arretDemande As Boolean

    ''' <summary>Ferme la fenêtre (à appeler par Invoke)</summary>
    Public ReadOnly Delegate_Attente_Fermer As MethodInvoker
    ''' <summary>Met à jour la première barre (à appeler par Invoke)</summary>
    Public ReadOnly Delegate_Attente_Progression1 As Delegate_Progression
    ''' <summary>Met à jour la seconde barre (à appeler par Invoke)</summary>
    Public ReadOnly Delegate_Attente_Progression2 As Delegate_Progression

    Public Sub New()
        Delegate_Attente_Fermer = AddressOf Fermer
        Delegate_Attente_Progression1 = Sub(v, t) Afficher_Progression(pgbProgression1, lblProgression1, v, t)
        Delegate_Attente_Progression2 = Sub(v, t) Afficher_Progression(pgbProgression2, lblProgression2, v, t)

        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.ClientSize = New Size(420, 170)

        lblEtat.SetBounds(12, 10, 396, 20)
        lblProgression1.SetBounds(12, 36, 396, 18)
        pgbProgression1.SetBounds(12, 56, 396, 18)
        lblProgression2.SetBounds(12, 82, 396, 18)
        pgbProgression2.SetBounds(12, 102, 396, 18)
        btnAnnuler.SetBounds(320, 132, 88, 26)
        btnAnnuler.Text = "Annuler"
        btnAnnuler.Visible = False
        For Each l_barre As ProgressBar In New ProgressBar() {pgbProgression1, pgbProgression2}
            l_barre.Minimum = 0
            l_barre.Maximum = 100
            l_barre.Visible = False
        Next

        Me.Controls.AddRange(New Control() {lblEtat, lblProgression1, pgbProgression1, lblProgression2, pgbProgression2, btnAnnuler})
    End Sub

    ''' <summary>Signalé quand la fenêtre est affichée (attendu par claProgression.Start)</summary>
    Public WriteOnly Property EventHandle() As EventWaitHandle()
        Set(ByVal value As EventWaitHandle())
            _eventHandle = value
        End Set
    End Property

    Public WriteOnly Property AfficherBoutonAnnuler() As Boolean
        Set(ByVal value As Boolean)
            btnAnnuler.Visible = value
        End Set
    End Property

    Public WriteOnly Property Titre() As String
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public WriteOnly Property EtatText() As String
        Set(ByVal value As String)
            lblEtat.Text = value
        End Set
    End Property

    ''' <summary>Vrai quand l'utilisateur a cliqué sur Annuler</summary>
    Public ReadOnly Property ArretDemande() As Boolean
        Get
            Return _arretDemande
        End Get
    End Property

    Private Sub frmProgression_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If _eventHandle IsNot Nothing Then
            For Each l_handle As EventWaitHandle In _eventHandle
                If l_handle IsNot Nothing Then l_handle.Set()
            Next
        End If
    End Sub

    Private Sub btnAnnuler_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAnnuler.Click
        _arretDemande = True
        btnAnnuler.Enabled = False
    End Sub

    Private Sub Fermer()
        ' Mono ignore Close tant qu'une autre fenêtre modale (celle qui exporte) est la fenêtre active : le résultat ferme
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Shared Sub Afficher_Progression(ByVal p_Barre As ProgressBar, ByVal p_Libelle As Label, ByVal p_Valeur As Integer, ByVal p_Texte As String)
        p_Libelle.Text = p_Texte
        p_Barre.Visible = p_Valeur >= 0
        If p_Valeur >= 0 Then p_Barre.Value = Math.Min(p_Valeur, 100)
    End Sub

End Class
