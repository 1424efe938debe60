Imports System.Windows.Forms
Imports CalreVo.Controls

''' <summary>
''' One window hosting each public control of the library with a few items of data. The status
''' line at the bottom shows the events the controls raise.
''' </summary>
Public Class frmExample
    Inherits Form

    ' Input boxes
    Friend WithEvents txtNom As New VSTextBox
    Friend WithEvents txtQuantite As New VSTextBox
    Friend WithEvents txtDuree As New VSUniteTextBox
    Friend WithEvents dtbRendezVous As New VSDateTimeBox
    Friend WithEvents durDelai As New VSDurationBox
    Friend WithEvents txtTelephone As New VSPhoneTextBox
    Friend WithEvents txtEmail As New VSEmailTextBox
    Friend WithEvents txtFiltre As New VSFilterTextBox
    Friend WithEvents cplPays As New VsCodeLibellePicker
    Friend WithEvents cboCouleur As New VSComboBox
    Friend WithEvents icbFormes As New VSImageComboBox
    Friend WithEvents lngLangue As New VSLanguageBox
    Friend WithEvents chkActif As New VSCheckBox
    Friend WithEvents btnValider As New Button
    ' Lists and trees
    Friend WithEvents lstVilles As New VSListBox
    Friend WithEvents lvwFichiers As New VSListView
    Friend WithEvents tvwDossiers As New VSTreeView
    Friend WithEvents tstDroits As New VSTriStateTreeview
    ' Text and layout
    Friend WithEvents mnuPrincipal As New MenuStrip
    Friend WithEvents mnuVue As New ToolStripMenuItem("Vue")
    Friend WithEvents mnuArea As New VSToolStripAreaMenuItem
    Friend WithEvents rtbNote As New VSRichTextBox
    Friend WithEvents ntpMemo As New VSNotePad
    Friend WithEvents linSeparation As New VSLine
    Friend WithEvents tabPages As New VSCustomTabControl
    Friend WithEvents pagGrilles As New VSCustomTabPage
    Friend WithEvents pagDiagramme As New VSCustomTabPage
    ''' <summary>
    ''' Each grid is paired with a helper bar in SetUpGrids: grdLicences with sumLicences and
    ''' dgvUtilisateurs with fltUtilisateurs. WithEvents lets the Handles clauses below bind to the
    ''' controls' events.
    ''' </summary>
    Friend WithEvents grdLicences As New VSDataGrid
    Friend WithEvents sumLicences As New VSDataGridSumBar
    Friend WithEvents dgvUtilisateurs As New VSDataGridView
    Friend WithEvents fltUtilisateurs As New VSDataGridViewFilterBar
    Friend WithEvents dgmLiens As New VSDiagram1
    Friend WithEvents lblStatut As New Label

    ''' <summary>
    ''' Only btnValider_Click uses it, passing the form's top-level controls to
    ''' Valider_Saisie_VSTextBox and showing the result in the status line.
    ''' </summary>
    Private _CtlManager As New VSCtlManager

    ''' <summary>
    ''' Everything is built in the constructor with fixed pixel positions. AutoScaleMode None keeps
    ''' those coordinates unscaled, and the 1240 by 860 client area fits the layout: the status
    ''' label sits at y 836 with height 20, ending at 856.
    ''' </summary>
    Public Sub New()
        Me.Text = "CalreVo.Controls - exemple"
        Me.ClientSize = New Size(1240, 860)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(0, 0)
        Me.AutoScaleMode = AutoScaleMode.None

        ' The area item is given two areas, 0 "Liste" and 1 "Détail", before it joins the Vue
        ' menu. mnuArea_Click later reads the text of whichever AreaIndex is current.
        mnuPrincipal.Items.Add(mnuVue)
        mnuArea.Text = "Affichage"
        mnuArea.AutoSize = False
        mnuArea.Size = New Size(280, 24)
        mnuArea.Area(0).Text = "Liste"
        mnuArea.Area(1).Text = "Détail"
        mnuArea.CheckOnClick = True
        mnuVue.DropDownItems.Add(mnuArea)
        Me.MainMenuStrip = mnuPrincipal

        ' The three setup methods fill the left column, the right-hand lists and trees, and the
        ' tab area. The label and menu strip are added after them.
        SetUpInputBoxes()
        SetUpListsAndTrees()
        SetUpTextAndLayout()

        lblStatut.SetBounds(10, 836, 1220, 20)
        lblStatut.BorderStyle = BorderStyle.Fixed3D
        Me.Controls.Add(lblStatut)
        Me.Controls.Add(mnuPrincipal)
    End Sub

    ''' <summary>
    ''' Every top-level control goes through Place, so it gets its bounds and joins Me.Controls in
    ''' one step. Controls inside tab pages are added to the page directly and never pass here.
    ''' </summary>
    Private Sub Place(ByVal p_Ctl As Control, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        p_Ctl.SetBounds(x, y, w, h)
        Me.Controls.Add(p_Ctl)
    End Sub

#Region "Input boxes"

    Private Sub SetUpInputBoxes()
        ' y starts at 34 to leave the top strip for the menu. Each Place is followed on the same
        ' line by its y step, so rows fall at 34, 62, 90 and so on down to the button at 400.
        Dim y As Integer = 34

        txtNom.LabelText = "Nom"
        txtNom.BoxLeft = 110
        txtNom.BoxWidth = 200
        txtNom.RbtnVisible = True
        txtNom.BoxText = "Durand"
        Place(txtNom, 10, y, 400, 22) : y += 28

        txtQuantite.LabelText = "Quantité (1-100)"
        txtQuantite.BoxLeft = 110
        txtQuantite.BoxWidth = 90
        ' Integer data with MinValue 1 and MaxValue 100 bounds what the box accepts. The initial
        ' "12" lies inside that range. The ZeroValue and RightUnit settings show how zero and a
        ' unit are presented.
        txtQuantite.BoxDataType = eTextBoxDataType.Integer
        txtQuantite.MinValue = 1
        txtQuantite.MaxValue = 100
        txtQuantite.RightUnit = "kg"
        txtQuantite.ZeroValue = eTextBoxZero.ZeroYesHide
        txtQuantite.BoxText = "12"
        Place(txtQuantite, 10, y, 400, 22) : y += 28

        txtDuree.LabelText = "Durée"
        txtDuree.BoxLeft = 110
        txtDuree.BoxWidth = 90
        txtDuree.Valeur = 90
        Place(txtDuree, 10, y, 400, 22) : y += 28

        dtbRendezVous.LabelText = "Rendez-vous"
        dtbRendezVous.BoxLeft = 110
        dtbRendezVous.BoxDataType = eDateTimeBoxDataType.DateTime
        ' Two slots are added, 8:00 to 12:00 and 14:00 to 18:00. The date set afterwards, 9:30 on
        ' 15 March 2024, falls inside the first one.
        dtbRendezVous.AddPlage(New VSTimeSlot(New TimeSpan(8, 0, 0), New TimeSpan(12, 0, 0)))
        dtbRendezVous.AddPlage(New VSTimeSlot(New TimeSpan(14, 0, 0), New TimeSpan(18, 0, 0)))
        dtbRendezVous.BoxDate = New Date(2024, 3, 15, 9, 30, 0)
        Place(dtbRendezVous, 10, y, 400, 22) : y += 28

        durDelai.LabelText = "Délai"
        durDelai.Unit1LabelText = "h"
        durDelai.Unit2LabelText = "min"
        durDelai.Unit1LabelWidth = 30
        durDelai.Unit2LabelWidth = 40
        ' A duration of 135 is split across the two unit boxes labelled h and min.
        durDelai.BoxDuration = 135
        Place(durDelai, 10, y, 400, 22) : y += 28

        txtTelephone.LabelText = "Téléphone"
        txtTelephone.BoxLeft = 110
        txtTelephone.BoxWidth = 200
        txtTelephone.RbtnVisible = True
        ' The country table is assigned before DefaultCountryCode, and "FR" is a key in its
        ' cod_pays column.
        txtTelephone.CountryTable = CountryTable()
        txtTelephone.DefaultCountryCode = "FR"
        txtTelephone.BoxText = "0123456789"
        Place(txtTelephone, 10, y, 400, 22) : y += 28

        txtEmail.LabelText = "Email"
        txtEmail.BoxLeft = 110
        txtEmail.BoxWidth = 200
        txtEmail.BoxText = "contact@exemple.fr"
        Place(txtEmail, 10, y, 400, 22) : y += 28

        txtFiltre.LabelText = "Filtre ville"
        txtFiltre.BoxLeft = 110
        txtFiltre.BoxWidth = 200
        txtFiltre.ColumnName = "Ville"
        txtFiltre.BoxText = "Par*"
        Place(txtFiltre, 10, y, 400, 22) : y += 28

        cplPays.LabelText = "Pays"
        ' Source, Table, Colonne_Code and Colonne_Libelle name the data set built by PaysDataSet,
        ' its "Pays" table and its two columns. SetCode runs only after these are set and the
        ' control is on the form, and "FR" is one of the codes there.
        cplPays.Source = PaysDataSet()
        cplPays.Table = "Pays"
        cplPays.Colonne_Code = "Code"
        cplPays.Colonne_Libelle = "Libelle"
        cplPays.TitrePicker = "Pays"
        cplPays.Picker = New frmPickerPlain
        cplPays.BoxLeft = 110
        cplPays.BoxWidth = 50
        cplPays.RbtnVisible = True
        Place(cplPays, 10, y, 400, 22) : y += 28
        cplPays.SetCode("FR")

        cboCouleur.LabelText = "Couleur"
        cboCouleur.BoxLeft = 110
        cboCouleur.BoxWidth = 150
        ' Each entry pairs a shown text with a key. SelectedKey "V" therefore selects "Vert".
        cboCouleur.AddKey("Rouge", "R")
        cboCouleur.AddKey("Vert", "V")
        cboCouleur.AddKey("Bleu", "B")
        cboCouleur.SelectedKey = "V"
        Place(cboCouleur, 10, y, 400, 22) : y += 28

        ' Three 16 by 16 bitmaps are filled with one solid colour each, in the same order as the
        ' item texts. Only the Graphics object is disposed, and the bitmaps live on in the
        ' ImageList, which SetUpGrids reuses by index for the Forme column.
        Dim imlFormes As New ImageList
        For Each c As Color In New Color() {Color.Red, Color.Green, Color.Blue}
            Dim bmp As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(c)
            End Using
            imlFormes.Images.Add(bmp)
        Next
        icbFormes.ImageList = imlFormes
        icbFormes.ImageItemVisible = True
        icbFormes.Items.AddRange(New Object() {"Carré rouge", "Carré vert", "Carré bleu"})
        icbFormes.SelectedIndex = 0
        ' This control has no label, so it is placed at x 120 to line up with the boxes, and its
        ' row steps 30 instead of 28.
        Place(icbFormes, 120, y, 200, 22) : y += 30

        lngLangue.LabelText = "Langue"
        lngLangue.BoxLeft = 110
        lngLangue.BoxWidth = 150
        Place(lngLangue, 10, y, 400, 22) : y += 28
        lngLangue.Fill("fr")

        chkActif.LabelText = "Actif"
        chkActif.Checked = True
        Place(chkActif, 10, y, 200, 22) : y += 28

        btnValider.Text = "Valider la saisie"
        Place(btnValider, 110, y, 150, 24)
    End Sub

    ''' <summary>
    ''' Six columns, keyed on cod_pays, so a repeated country code would make Rows.Add throw. Each
    ''' row gives a dialling prefix, a mask and a minimum and maximum digit count, for example FR
    ''' with 33, 9 and 10.
    ''' </summary>
    Private Function CountryTable() As DataTable
        Dim dt As New DataTable("dtListePays")
        dt.Columns.Add("cod_pays", GetType(String))
        dt.Columns.Add("lib_pays", GetType(String))
        dt.Columns.Add("indicatif", GetType(String))
        dt.Columns.Add("masque", GetType(String))
        dt.Columns.Add("nb_digits_min", GetType(Integer))
        dt.Columns.Add("nb_digits_max", GetType(Integer))
        dt.PrimaryKey = New DataColumn() {dt.Columns(0)}
        dt.Rows.Add("FR", "France", "33", "(0)# ## ## ## ##", 9, 10)
        dt.Rows.Add("BE", "Belgique", "32", "(0)", 8, 9)
        dt.Rows.Add("CH", "Suisse", "41", "", 9, 9)
        Return dt
    End Function

    ''' <summary>
    ''' The table name and column names must match those set on cplPays. Unlike CountryTable, no
    ''' primary key is declared.
    ''' </summary>
    Private Function PaysDataSet() As DataSet
        Dim ds As New DataSet
        Dim dt As DataTable = ds.Tables.Add("Pays")
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Libelle", GetType(String))
        dt.Rows.Add("FR", "France")
        dt.Rows.Add("BE", "Belgique")
        dt.Rows.Add("CH", "Suisse")
        Return ds
    End Function

    Private Sub txtQuantite_ValidatingValue(ByVal sender As Object, ByVal e As VSCancelEventArgs) Handles txtQuantite.ValidatingValue
        ' e.Value is converted with CStr, so the label shows whatever value the box is validating.
        lblStatut.Text = "Quantité validée : " & CStr(e.Value)
    End Sub

    Private Sub txtNom_RightButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtNom.RightButtonClick
        lblStatut.Text = "Bouton de Nom : " & txtNom.BoxText
    End Sub

    Private Sub dtbRendezVous_DateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtbRendezVous.DateChanged
        lblStatut.Text = "Rendez-vous : " & dtbRendezVous.Text
    End Sub

    Private Sub txtFiltre_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtFiltre.Validated
        ' BuildFilter is called first so that Filter reflects the text just validated, "Par*" at
        ' start, on the Ville column.
        txtFiltre.BuildFilter()
        lblStatut.Text = "Filtre : " & txtFiltre.Filter
    End Sub

    ''' <summary>
    ''' The handler takes its arguments ByRef to match the Changement_Code event's signature.
    ''' </summary>
    Private Sub cplPays_Changement_Code(ByRef sender As Object, ByRef e As EventArgs) Handles cplPays.Changement_Code
        lblStatut.Text = "Pays : " & cplPays.GetCode() & " " & cplPays.GetLibelle()
    End Sub

    Private Sub cboCouleur_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCouleur.SelectedIndexChanged
        lblStatut.Text = "Couleur : " & cboCouleur.SelectedKey
    End Sub

    Private Sub chkActif_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkActif.CheckedChanged
        lblStatut.Text = "Actif : " & chkActif.Checked
    End Sub

    Private Sub btnValider_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnValider.Click
        ' The Boolean or text returned is concatenated straight into the status text.
        lblStatut.Text = "Saisie valide : " & _CtlManager.Valider_Saisie_VSTextBox(Me.Controls)
    End Sub

#End Region

#Region "Lists and trees"

    Private Sub SetUpListsAndTrees()
        ' Keys are two-digit codes, and SelectedKey "69" selects Lyon once the list is on the
        ' form.
        lstVilles.AddKey("Paris", "75")
        lstVilles.AddKey("Lyon", "69")
        lstVilles.AddKey("Lille", "59")
        Place(lstVilles, 420, 34, 180, 80)
        lstVilles.SelectedKey = "69"

        lvwFichiers.View = View.Details
        lvwFichiers.FullRowSelect = True
        lvwFichiers.Columns.Add("Fichier", 110)
        lvwFichiers.Columns.Add("Taille", 60)
        lvwFichiers.Items.Add(New ListViewItem(New String() {"licence.lic", "2 Ko"}))
        lvwFichiers.Items.Add(New ListViewItem(New String() {"users.xml", "8 Ko"}))
        lvwFichiers.Items.Add(New ListViewItem(New String() {"journal.txt", "1 Ko"}))
        Place(lvwFichiers, 610, 34, 200, 80)

        ' The root node is expanded so both children show at once. Multi-selection is switched on
        ' only for this tree.
        Dim n As TreeNode = tvwDossiers.Nodes.Add("Serveur")
        n.Nodes.Add("Licences")
        n.Nodes.Add("Journaux")
        n.Expand()
        tvwDossiers.EnableMultiSelection = True
        Place(tvwDossiers, 420, 120, 180, 110)

        Dim d As TreeNode = tstDroits.Nodes.Add("Droits")
        d.Nodes.Add("Lire")
        d.Nodes.Add("Écrire")
        d.Expand()
        Place(tstDroits, 610, 120, 200, 110)
        ' The first child, "Lire", is checked after the tree is placed. tstDroits_AfterCheck
        ' reports the checked count from GetNodeCheckedCount.
        tstDroits.CheckNode(d.Nodes(0))
    End Sub

    Private Sub tstDroits_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tstDroits.AfterCheck
        lblStatut.Text = "Droits cochés : " & tstDroits.GetNodeCheckedCount()
    End Sub

    Private Sub lstVilles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstVilles.SelectedIndexChanged
        lblStatut.Text = "Ville : " & lstVilles.SelectedKey
    End Sub

#End Region

#Region "Text and layout"

    Private Sub SetUpTextAndLayout()
        rtbNote.Text = "Note : les licences expirent le 31/12."
        ' Right column: x 820 plus width 410 ends at 1230, inside the 1240 client width.
        Place(rtbNote, 820, 34, 410, 80)

        ntpMemo.LabelText = "Mémo"
        ntpMemo.BoxLeft = 60
        ntpMemo.BoxWidth = 340
        ntpMemo.BoxText = "Texte du mémo"
        ntpMemo.ShowAlwaysToolBar = True
        Place(ntpMemo, 820, 120, 410, 110)

        linSeparation.Text = "Grilles et diagramme"
        Place(linSeparation, 420, 236, 810, 16)

        pagGrilles.Text = "Grilles"
        pagDiagramme.Text = "Diagramme"
        pagDiagramme.TabState = VSCustomTabPage.eTabState.Information
        tabPages.ColorTabManager = VSCustomTabControl.eTabColorManager.Gradient
        tabPages.TabStyle = VSCustomTabControl.eTabStyle.FloatLeft
        tabPages.TabPages.Add(pagGrilles)
        tabPages.TabPages.Add(pagDiagramme)
        ' The tab control spans y 252 to 830 (252 + 578), just above the status label at 836. The
        ' grids and the diagram are then built inside its two pages.
        Place(tabPages, 420, 252, 810, 578)

        SetUpGrids()
        SetUpDiagram()
    End Sub

    Private Sub SetUpGrids()
        Dim dt As New DataTable("Licences")
        dt.Columns.Add("Produit", GetType(String))
        dt.Columns.Add("Postes", GetType(Integer))
        dt.Columns.Add("Client", GetType(String))
        dt.Rows.Add("Comptabilité", 5, "Durand SA")
        dt.Rows.Add("Paie", 3, "Durand SA")
        dt.Rows.Add("Stocks", 8, "Martin et Durand")
        Dim style As New DataGridTableStyle
        ' MappingName "Licences" equals the DataTable name, which the DataGrid needs before it
        ' applies this table style. Each column is built with its own position, 0 to 2.
        style.MappingName = "Licences"
        Dim col0 As New VSDataGridTextBoxColumn(0)
        col0.HeaderText = "Produit"
        col0.MappingName = "Produit"
        col0.Width = 150
        col0.ReadOnly = False
        Dim col1 As New VSDataGridTextBoxColumn(1)
        col1.HeaderText = "Postes"
        col1.MappingName = "Postes"
        col1.ColumnType = eTextBoxColumnType.Integer
        col1.Width = 80
        col1.ReadOnly = False
        ' SumVisible marks Postes for the sum bar, which starts at 5 + 3 + 8 = 16.
        col1.SumVisible = True
        Dim col2 As New VSDataGridColorTextBoxColumn(2)
        col2.HeaderText = "Client"
        col2.MappingName = "Client"
        col2.Width = 200
        col2.ReadOnly = False
        style.GridColumnStyles.Add(col0)
        style.GridColumnStyles.Add(col1)
        style.GridColumnStyles.Add(col2)
        grdLicences.TableStyles.Add(style)
        grdLicences.DataSource = dt
        grdLicences.SetBounds(6, 6, 790, 220)
        pagGrilles.Controls.Add(grdLicences)
        pagGrilles.Controls.Add(sumLicences)
        ' The bar is linked to the grid before the first Calculate. The RowChanged handler then
        ' recalculates after every committed row edit, so the total follows changes.
        sumLicences.DataGrid = grdLicences
        sumLicences.Calculate()
        AddHandler dt.RowChanged, Sub() sumLicences.Calculate()

        Dim du As New DataTable("Utilisateurs")
        du.Columns.Add("Nom", GetType(String))
        du.Columns.Add("Poste", GetType(String))
        du.Columns.Add("Temporaire", GetType(Boolean))
        du.Columns.Add("Site", GetType(String))
        du.Columns.Add("Profil", GetType(String))
        du.Columns.Add("Service", GetType(String))
        du.Columns.Add("Forme", GetType(Integer))
        du.Rows.Add("Martin", "PC-01", False, "LY", "U", "CO", 0)
        du.Rows.Add("Bernard", "PC-02", True, "PA", "A", "PA", 1)
        du.Rows.Add("Petit", "PC-03", False, "LY", "U", "CO", 2)
        ' Codes "0" to "2" line up with the integer values in the Forme column and with the
        ' ImageList indexes, so each item gets the square of the same colour.
        Dim formes As List(Of VSDataGridViewItemDataSource) = Liste("0", "Carré rouge", "1", "Carré vert", "2", "Carré bleu")
        For i As Integer = 0 To 2
            formes(i).Image = icbFormes.ImageList.Images(i)
        Next
        dgvUtilisateurs.ReadOnly = False
        dgvUtilisateurs.AllowGridManageCopyPasteCut = True
        ' Column names equal the DataTable column names. The combo, list and tree-view columns get
        ' code lists whose codes, such as LY, PA, U, A and CO, are the values the rows hold.
        ' DataSource is assigned only after all columns exist.
        dgvUtilisateurs.AddColumn("Nom", "Nom", eTextBoxColumnType.String, eDataGridViewTypeSaisie.Standard, 110, False)
        dgvUtilisateurs.AddColumn("Poste", "Poste", eTextBoxColumnType.String, eDataGridViewTypeSaisie.Standard, 80, False)
        dgvUtilisateurs.AddColumn("Temporaire", "Temporaire", eTextBoxColumnType.Boolean, eDataGridViewTypeSaisie.Standard, 80, False)
        dgvUtilisateurs.AddColumnComboBox("Site", "Site", eTextBoxColumnType.String, 90, False, Liste("LY", "Lyon", "PA", "Paris"))
        dgvUtilisateurs.AddColumnList("Profil", "Profil", eTextBoxColumnType.String, 90, False, Liste("U", "Utilisateur", "A", "Administrateur"))
        dgvUtilisateurs.AddColumnTreeView("Service", "Service", eTextBoxColumnType.String, 110, False, Liste("CO", "Comptabilité", "PA", "Paie"))
        dgvUtilisateurs.AddColumn("Forme", "Forme", eTextBoxColumnType.Integer, eDataGridViewTypeSaisie.ImageComboBox, 110, False, formes)
        dgvUtilisateurs.DataSource = du
        dgvUtilisateurs.SetBounds(6, 285, 790, 255)
        pagGrilles.Controls.Add(dgvUtilisateurs)
        pagGrilles.Controls.Add(fltUtilisateurs)
        ' The filter bar is linked after the grid has its data source.
        fltUtilisateurs.DataGridView = dgvUtilisateurs
    End Sub

    ''' <summary>
    ''' The arguments are read as code then label, two at a time: Liste("U", "Utilisateur", "A",
    ''' "Administrateur") yields two items. An odd count throws IndexOutOfRangeException on the
    ''' unpaired last code.
    ''' </summary>
    Private Function Liste(ByVal ParamArray p_CodeLibelle() As String) As List(Of VSDataGridViewItemDataSource)
        Dim l As New List(Of VSDataGridViewItemDataSource)
        For i As Integer = 0 To p_CodeLibelle.Length - 1 Step 2
            l.Add(New VSDataGridViewItemDataSource With {.Code = p_CodeLibelle(i), .Libelle = p_CodeLibelle(i + 1)})
        Next
        Return l
    End Function

    Private Sub dgvUtilisateurs_ContextMenuShow(ByVal sender As Object, ByVal e As VSDataGridViewContextMenuEventArg) Handles dgvUtilisateurs.ContextMenuShow
        ' A menu item is added when the menu opens. Clicking it writes utilisateurs.csv to the
        ' temp folder with ";" as separator and shows ExportCSV's result.
        e.ContextMenu.Items.Add("Exporter en CSV", Nothing, Sub() lblStatut.Text = "Export CSV : " & dgvUtilisateurs.ExportCSV(IO.Path.Combine(IO.Path.GetTempPath(), "utilisateurs.csv"), ";"))
    End Sub

    Private Sub SetUpDiagram()
        dgmLiens.BoxWidth = 140
        ' Two text lines per box match the two Item entries, 0 and 1, filled for each box below.
        dgmLiens.CentralBoxLines = 2
        dgmLiens.BoxLines = 2
        dgmLiens.LinkLabelWidth = 50
        ' Boxes get ids 1 to 4 and links 10 to 12. Each link names its box by the id given to
        ' AddTopBox or AddBottomBox: 2 for the server, and 3 and 4 for the two workstations.
        With dgmLiens.AddCentralBox(1)
            .Item(0) = "Licence"
            .Item(1) = "Comptabilité"
        End With
        With dgmLiens.AddTopBox(2)
            .Item(0) = "Serveur"
            .Item(1) = "SRV-01"
        End With
        With dgmLiens.AddBottomBox(3)
            .Item(0) = "Poste"
            .Item(1) = "PC-01"
        End With
        With dgmLiens.AddBottomBox(4)
            .Item(0) = "Poste"
            .Item(1) = "PC-02"
        End With
        dgmLiens.AddTopLink(10, 2, 0).LabelText = "héberge"
        dgmLiens.AddBottomLink(11, 3, 0).LabelText = "utilise"
        dgmLiens.AddBottomLink(12, 4, 0).LabelText = "utilise"
        ' Dock Fill makes the diagram take the whole Diagramme page, so it needs no bounds.
        dgmLiens.Dock = DockStyle.Fill
        pagDiagramme.Controls.Add(dgmLiens)
    End Sub

    Private Sub dgmLiens_BoxClick(ByVal sender As Object, ByVal e As VSDiagramBoxClicEventArgs) Handles dgmLiens.BoxClick
        ' Every box was given both lines, so Item(0) and Item(1) give the kind and the name, for
        ' example "Poste PC-01".
        lblStatut.Text = "Boîte : " & e.Box.Item(0) & " " & e.Box.Item(1)
    End Sub

    Private Sub dgmLiens_LinkClick(ByVal sender As Object, ByVal e As VSDiagramLinkClicEventArgs) Handles dgmLiens.LinkClick
        lblStatut.Text = "Lien : " & e.Link.LabelText
    End Sub

    Private Sub mnuArea_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuArea.Click
        ' AreaIndex selects which of the two area texts, "Liste" or "Détail", is reported.
        lblStatut.Text = "Affichage : " & mnuArea.Area(mnuArea.AreaIndex).Text
    End Sub

#End Region

End Class
