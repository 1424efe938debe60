Imports CalreVo
Imports CalreVo.Kernel
Imports CalreVo.Controls

''' <summary>
''' Classe de gestion de la fenêtre d'affichage des historiques de connexions à une licence nommée.
''' </summary>
Public Class frmHistoriqueConnexions

    Private mzbag As ContextBag
    Private mlocal As ClaLocalisation
    Private mlicence_nommee As ClaLicenceNommee
    Private mview As New DataView
    Private mmulti_serveur As Boolean = False
    Private mnb_colonnes As Integer = 6

    'Nombre maxi de lignes que l'on veut conserver dans le fichier d'historique des connexions
    Private Const cst_nb_cnx_maxi As Integer = 1000

    ''' <summary>
    ''' Action à la pression d'une touche exécutée dans la fenêtre.
    ''' </summary>
    Private Sub frmHistoriqueConnexions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Traduction des libellés de la fenêtre.
    ''' </summary>
    Private Sub Traduire_Formulaire()

        'Définit le titre de la fenêtre
        Me.Text = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "Title")

        'Libellés des boutons
        Me.PurgeButton.Text = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "btnPurger_Fichier")
        Me.CloseButton.Text = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "btnFermer")

    End Sub

    ''' <summary>
    ''' Actions exécutées au chargement de la licence nommée dans la fenêtre.
    ''' </summary>
    Public Sub Formulaire_Charger(ByRef p_Bag As ContextBag, ByVal p_Licence As ClaLicenceNommee, ByVal p_Machine As String, _
                                  ByVal p_Login As String, ByVal p_Existe_Serveurs As Boolean)

        mzbag = p_Bag
        mlocal = mzbag.Local
        mlicence_nommee = p_Licence
        mmulti_serveur = p_Existe_Serveurs

        'Libellé
        Me.CaptionLabel.Text = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "lblDescriptif", DateTimeTools.DateToLocalString(mlicence_nommee.Date_Debut_Journal_Connexions))

        'Initialisations diverses
        Traduire_Formulaire()

        'Affichage de la datagrid
        Affecter_Proprietes_Datagrid()

        'Jeu de travail pour la datagrid
        mview.Table = p_Licence.dt_Cnx

        'Tri par ordre décroissant
        mview.Sort = "ID DESC"

        'Si pas de machine ni d'utilisateur
        If String.IsNullOrWhiteSpace(p_Login) Then
            mview.RowFilter = ""
            Afficher_Compteur_Lignes(True)

            'Si machine et utilisateur
        Else

            'Totaux côté machine
            Me.CaptionLabel.Text += " - " + mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "lblDescriptif_Machine_Login", p_Machine, p_Login)

            'Sélection de lignes
            mview.RowFilter = String.Format("Machine_Utilisateur LIKE {0} OR Utilisateur_Reseau LIKE {1}", SqlTools.PrepareString(p_Machine, True), SqlTools.PrepareString(p_Login, True))

            Afficher_Compteur_Lignes(False)
        End If

        'Affecte les données à la grille
        Me.HistoryGrid.DataSource = mview
        Me.HistoryGrid.CalcAutosize()

    End Sub

    ''' <summary>
    ''' Action exécutée lors du redimmensionnement des bords de la fenêtre.
    ''' </summary>
    Private Sub frmHistoriqueConnexions_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Me.HistoryGrid.CalcAutosize()
    End Sub

    ''' <summary>
    ''' Affecte les propriétés à la la datagrid.
    ''' </summary>
    ''' <remarks>Elle remplace l'appel de celles du designer.</remarks>
    Private Sub Affecter_Proprietes_Datagrid()

        With Me.HistoryGrid

            'Propriétés classiques
            .DataMember = ""
            .RowHeaderWidth = 16
            .ReadOnly = True
            .RowHeadersVisible = False

            'Opérations possibles sur la grille
            .UseAlternateColor = True
            .AllowColumnMoving = False
            .AllowDrop = False

            'Propriétés cosmétiques de la datagrid
            .AlternatingBackColor = Color.LightYellow
            .CaptionText = ""
            .RowSelectionEnabled = False

            'Propriétés de navigation
            .AllowNavigation = False
        End With

        'Entêtes et colonnes
        Initialiser_Datagrid()
        Initialiser_Colonnes_Datagrid()

        'Barre de filtres
        Me.FilterBar.DataGrid = Me.HistoryGrid
    End Sub

    ''' <summary>
    ''' Initialise les entêtes de la grille
    ''' </summary>
    ''' <remarks>Elle doit être appelée avant la déclaration des données</remarks>
    Private Sub Initialiser_Datagrid()

        Dim dts As New DataGridTableStyle
        Dim dtf() As VSDataGridTextBoxColumn
        Dim dtp, dts_fin As Integer

        'Nombre de colonnes selon la présence de serveurs
        mnb_colonnes = CInt(IIf(mmulti_serveur, 7, 6))

        'Affectation des entêtes
        ReDim dtf(mnb_colonnes - 1)
        dts_fin = mnb_colonnes - 1

        For dtp = 0 To dts_fin

            'Nouvelle colonne
            dtf(dtp) = New VSDataGridTextBoxColumn(dtp)

            'Evénement lorsque l'on met en forme
            AddHandler dtf(dtp).CellFormat, AddressOf datagrid_CellFormat

            'Evénement lorsque l'on redimensionne
            AddHandler dtf(dtp).WidthChanged, AddressOf datagrid_WidthChanged
        Next

        'On crée un nouveau tablestyle pour la datagrid
        Me.HistoryGrid.TableStyles.Clear()
        With dts
            .GridColumnStyles.AddRange(dtf)
            .GridLineStyle = DataGridLineStyle.None
            .HeaderForeColor = SystemColors.ControlText
            .MappingName = "BagParamBD"
            .ReadOnly = True
            .RowHeadersVisible = False
            .ColumnHeadersVisible = True
            .AllowSorting = True
            .GridLineStyle = DataGridLineStyle.Solid
        End With

        'Ajoute dans le tableau de styles le nouveau style
        'd'entêtes que l'on vient de créer
        Me.HistoryGrid.TableStyles.Add(dts)
    End Sub

    ''' <summary>
    ''' Définit les propriétés des colonnes
    ''' </summary>
    Private Sub Initialiser_Colonnes_Datagrid()

        Dim tableau_dts As VSDataGridTextBoxColumn
        Dim col_aff As Integer

        col_aff = 0

        'Date de connexion
        tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
        tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne6")
        tableau_dts.MappingName = "Date_Connexion"
        tableau_dts.Width = 110
        tableau_dts.TextAlignment = StringAlignment.Center
        tableau_dts.SumVisible = False
        tableau_dts.FilterVisible = True
        tableau_dts.Format = "dd/MM/yyyy HH:mm:ss"
        tableau_dts.ColumnType = eTextBoxColumnType.ntcDate
        tableau_dts = Nothing

        'Utilisateur connecté
        col_aff += 1
        tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
        tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne1")
        tableau_dts.MappingName = "Utilisateur_Connecte"
        tableau_dts.Width = 120
        tableau_dts.SumVisible = False
        tableau_dts.FilterVisible = True
        tableau_dts.ColumnType = eTextBoxColumnType.ntcString
        tableau_dts = Nothing

        'Machine + Utilisateur
        If mmulti_serveur Then

            col_aff += 1
            tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
            tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne5")
            tableau_dts.MappingName = "Machine_Utilisateur"
            tableau_dts.Width = 120
            tableau_dts.SumVisible = False
            tableau_dts.FilterVisible = True
            tableau_dts.ColumnType = eTextBoxColumnType.ntcString
            tableau_dts = Nothing

        End If

        'Chemin complet du fichier de licence
        col_aff += 1
        tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
        tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne7")
        tableau_dts.MappingName = "Chemin_Complet_Fichier_Licence"
        tableau_dts.Width = 110
        tableau_dts.SumVisible = False
        tableau_dts.FilterVisible = True
        tableau_dts.ColumnType = eTextBoxColumnType.ntcString
        tableau_dts.Autosize = True
        tableau_dts = Nothing

        'Utilisateur réseau
        col_aff += 1
        tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
        tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne8")
        tableau_dts.MappingName = "Utilisateur_Reseau"
        tableau_dts.Width = 200
        tableau_dts.SumVisible = False
        tableau_dts.FilterVisible = True
        tableau_dts.ColumnType = eTextBoxColumnType.ntcString
        tableau_dts.Autosize = True
        tableau_dts = Nothing

        'Adresse MAC
        col_aff += 1
        tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
        tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne9")
        tableau_dts.MappingName = "Adresse_Mac"
        tableau_dts.Width = 110
        tableau_dts.SumVisible = False
        tableau_dts.FilterVisible = True
        tableau_dts.ColumnType = eTextBoxColumnType.ntcString
        tableau_dts = Nothing

        'Machine
        col_aff += 1
        tableau_dts = Me.HistoryGrid.TableStyles(0).GridColumnStyles(col_aff)
        tableau_dts.HeaderText = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "vsdgrdHistoriqueConnexions_colonne2")
        tableau_dts.MappingName = "Machine"
        tableau_dts.Width = 110
        tableau_dts.SumVisible = False
        tableau_dts.FilterVisible = True
        tableau_dts.ColumnType = eTextBoxColumnType.ntcString
        tableau_dts = Nothing

        Me.HistoryGrid.CalcAutosize()
    End Sub

    ''' <summary>
    ''' Formate les cellules de la datagrid après l'allocation de la source de données
    ''' </summary>
    Private Sub datagrid_CellFormat(ByVal sender As Object, ByVal e As CalreVo.Controls.VSFormatCellEventArgs)

        Me.HistoryGrid.SetRowBrushes(e)
    End Sub

    ''' <summary>
    ''' Action exécutée lors du redimmensionnement de la largeur d'une colonne.
    ''' </summary>
    Private Sub datagrid_WidthChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.HistoryGrid.CalcAutosize()
    End Sub

    ''' <summary>
    ''' Ajoute un filtre à la datagrid
    ''' </summary>
    Private Sub FilterBar_OnFilterChanged() Handles FilterBar.FilterChanged
        Try
            mview.RowFilter = FilterBar.Filter
        Catch
            mview.RowFilter = ""
        End Try
    End Sub

    ''' <summary>
    ''' Constructeur de la classe.
    ''' </summary>
    Public Sub New()

        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Action exécutée lors du clic sur le bouton 'Exporter'.
    ''' </summary>
    Private Sub ExportButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportButton.Click

        If mzbag.UserGlobalSettings.Tableur.Logiciel = eVSLogicielTableur.xlsOpenOffice Then
            mzbag.Progression.Titre = mzbag.Local.GetText(ResourceIds.IdRes, "ExportOpenOfficeDo", "ProgressTitle", "Open Office (Calc)")
        Else
            mzbag.Progression.Titre = mzbag.Local.GetText(ResourceIds.IdRes, "ExportOpenOfficeDo", "ProgressTitle", "Microsoft Office Excel")
        End If

        'Titre de l'opération
        mzbag.Progression.EtatText = mzbag.Local.GetText(ResourceIds.IdRes, "UniqueWord", "Processing")
        mzbag.Progression.AfficherBoutonAnnuler = True
        mzbag.Progression.Start()

        'Titre de la grille exportée
        Me.HistoryGrid.CaptionText = Me.CaptionLabel.Text

        If mzbag.UserGlobalSettings.Tableur.Logiciel = eVSLogicielTableur.xlsOpenOffice Then

            Me.HistoryGrid.ExportOpenOffice()

        Else

            Me.HistoryGrid.ExportExcel()

        End If

        Try
            mzbag.Progression.Stop()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Action à l'appui sur le bouton 'Fermer'.
    ''' </summary>
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click

        Me.Close()
    End Sub

    ''' <summary>
    ''' Action à l'affichage (True) ou non (False) du clic sur le bouton 'Purger le fichier'.
    ''' </summary>
    Private Sub Afficher_Compteur_Lignes(ByVal p_Afficher As Boolean)

        'Affichera le compteur de lignes + clic sur le bouton
        If p_Afficher Then

            Me.CountLabel.Text = mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "lblNombre_Lignes", mlicence_nommee.Nb_Lignes_Journal_Connexions.ToString)
            Me.PurgeButton.Visible = True
            Me.PurgeButton.Enabled = (mlicence_nommee.Nb_Lignes_Journal_Connexions > cst_nb_cnx_maxi)

            'N'affichera que les totaux côté machine + utilisateur
        Else

            Me.CountLabel.Text = ""
            Me.PurgeButton.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Action à la pression du bouton de purge des connexions à une licence nommée.
    ''' </summary>
    Private Sub PurgeButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PurgeButton.Click

        If MsgBox(mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "btnPurger_Fichier_dialogue_Message_1") & vbNewLine & _
                  mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "btnPurger_Fichier_dialogue_Message_2", cst_nb_cnx_maxi) & vbNewLine & _
                  vbNewLine, _
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, Me.Text) <> MsgBoxResult.No Then

            Me.Cursor = Windows.Forms.Cursors.WaitCursor

            If Not mlicence_nommee.Epurer_Fichier_Journal_Connexions(cst_nb_cnx_maxi) Then

                'Message d'erreur
                If mlicence_nommee.Message_Erreur.Length > 0 Then
                    MsgBox(mlicence_nommee.Message_Erreur, MsgBoxStyle.Critical, "")
                End If
                Me.Cursor = Windows.Forms.Cursors.Default

                'Perte du pointeur sur la table
                'Récupération immédiate
            Else

                mview.Table = Nothing
                mlicence_nommee.Lire_Fichier_Journal_Connexions()
                mview.Table = mlicence_nommee.dt_Cnx
                ' The view loses its sort with its table: newest first again, as on opening
                mview.Sort = "ID DESC"
                ' Mono's DataGrid shows no row after its view changes table: bind it again
                Me.HistoryGrid.DataSource = Nothing
                Me.HistoryGrid.DataSource = mview
                Afficher_Compteur_Lignes(True)

                Me.Cursor = Windows.Forms.Cursors.Default

                MsgBox(mzbag.Local.GetText(ResourceIds.IdRes, "frmHistoriqueConnexionsLicenceNommee", "btnPurger_Fichier_dialogue_Confirmation"), _
                       MsgBoxStyle.Information, "")
            End If
        End If

    End Sub

End Class
