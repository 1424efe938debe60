' Lets the user edit, in a one-column grid, the server names held by a controller. The constructor
' stores the context and its localisation, then the caller must call Formulaire_Configurer before
' showing the form. That call builds the grid column and binds it to a BindingList over the
' controller's server list. OK writes the list back and marks the controller modified, while
' Escape and Cancel only close.
Imports System.ComponentModel

Imports CalreVo.Kernel


Public Class frmSaisieServeurs

    Private m_Bag As ContextBag
    Private m_Localisation As ClaLocalisation

    Private m_Controleur As claControleurLicenceNommee
    Private m_Serveurs As BindingList(Of claXMLServeurLNServer)

    Public Sub New(ByVal p_Bag As ContextBag)

        ' Cet appel est requis par le concepteur.
        Me.InitializeComponent()

        m_Bag = p_Bag
        m_Localisation = m_Bag.Local

        Formulaire_Initialiser()

    End Sub

    ''' <summary>
    ''' Escape closes without assigning the server list back to the controller.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal p_sender As Object, ByVal p_e As KeyEventArgs) Handles Me.KeyDown

        If (p_e.KeyCode = Keys.Escape) Then

            Me.Close()

        End If

    End Sub

    Private Sub Formulaire_Initialiser()

    End Sub


    Public Sub Formulaire_Configurer(ByRef p_Controleur As claControleurLicenceNommee)

        m_Controleur = p_Controleur

        If (Not m_Controleur.ModeVSW) Then

            MessageBox.Show(Me, m_Localisation.Message_Get(34), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()

        End If

        Grille_Configurer()

        m_Serveurs = New BindingList(Of claXMLServeurLNServer)(m_Controleur.List_Servers)
        m_Serveurs.AllowNew = True
        ' Supplies a new server object whenever the grid's new row is committed, which AllowNew
        ' requires.
        AddHandler m_Serveurs.AddingNew, Sub(s, args) args.NewObject = New claXMLServeurLNServer()
        Me.ServersGrid.DataSource = m_Serveurs

    End Sub

    Private Sub Grille_Configurer()

        ' A single editable text column bound to each server's Name property, filling the grid's
        ' remaining width.
        Dim Tableau_Column(0) As DataGridViewColumn

        Tableau_Column(0) = New DataGridViewTextBoxColumn()
        Tableau_Column(0).SortMode = DataGridViewColumnSortMode.NotSortable
        With Tableau_Column(0)
            .HeaderText = ""
            .DataPropertyName = "Name"
            .ReadOnly = False
            .Width = 150
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End With

        Me.ServersGrid.Columns.AddRange(Tableau_Column)

    End Sub

    Private Sub OkButton_Click(p_sender As Object, p_e As EventArgs) Handles OkButton.Click

        ' ToList copies the bound items into a new list before the controller is flagged as
        ' modified.
        m_Controleur.List_Servers = m_Serveurs.ToList()

        m_Controleur.EstModifie = True
        Close()

    End Sub

    Private Sub CancelButton_Click(p_sender As Object, p_e As EventArgs) Handles CancelButton.Click

        Me.Close()

    End Sub

End Class
