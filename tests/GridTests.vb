Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports CalreVo.Controls
Imports Xunit

' The grids of CalreVo.Controls at their jobs, each hosted in a form shown under Xvfb as the program
' hosts it (VSDataGrid: main list and connection history; VSDataGridView: licence window), and used
' through its window messages as the mouse uses it. The spreadsheet exports go to the stand-ins of
' stubs/ (Excel, OpenOffice Calc), whose cells are read back.
Public Class GridTests
    Implements IDisposable

    ''' <summary>
    ''' Host form for every grid built in a test. The 900 by 420 client area leaves room for the
    ''' 700-wide grid at Y 30 and for the second grid at Y 340.
    ''' </summary>
    Private ReadOnly m_Form As New Form With {.ClientSize = New Size(900, 420)}
    ''' <summary>
    ''' Scratch folder under the temp path, one per class instance. xUnit builds a new instance for
    ''' each test, so each test writes into its own folder. The GUID in "N" format keeps the folder
    ''' names distinct.
    ''' </summary>
    Private ReadOnly m_Dossier As String = Path.Combine(Path.GetTempPath(), "gridtests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Created before any test runs, so the export paths built with Path.Combine point into an
        ' existing directory.
        Directory.CreateDirectory(m_Dossier)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes every grid and bar that a test added to its Controls.
        m_Form.Dispose()
        ' The recursive delete removes the exported CSV, XLSX and XLS files along with the folder.
        Directory.Delete(m_Dossier, True)
    End Sub

#Region " Outils "

    ' Dépose des données glissées au point donné du contrôle
    Private Shared Sub Deposer(ByVal p_Ctl As Control, ByVal p_Donnees As Object, ByVal p_Point As Point)
        ' DragEventArgs carries screen coordinates, so the client point is converted first.
        Dim l_Ecran As Point = p_Ctl.PointToScreen(p_Point)
        ' The payload is wrapped in a DataObject. Key state 0 means no button or modifier is down;
        ' all effects are allowed and Move is the current effect.
        Dim l_Args As New DragEventArgs(New DataObject(p_Donnees), 0, l_Ecran.X, l_Ecran.Y, DragDropEffects.All, DragDropEffects.Move)
        ' OnDragDrop is protected, so it is reached through reflection on Control. Invoke
        ' dispatches virtually to the grid's override, and the system drag loop never runs.
        GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(p_Ctl, New Object() {l_Args})
    End Sub

    Private Sub Montrer()
        ' The form is shown only the first time; later calls from the same test just pump
        ' messages.
        If Not m_Form.Visible Then m_Form.Show()
        ' Pumps pending messages so newly added grids get their handles and layout before the
        ' tests compute click points from cell bounds.
        Application.DoEvents()
    End Sub

#End Region

#Region " VSDataGrid "

    ''' <summary>
    ''' Data set built by the last Grille call, shared with the test that called it.
    ''' </summary>
    Private m_Licences As DataSet
    ''' <summary>
    ''' View the grid orders and filters: the table's DefaultView when the grid is bound to the
    ''' table, or a separate DataView otherwise. Tests read rows back from it in view order.
    ''' </summary>
    Private m_Vue As DataView

    ' Liste du programme : produit joint par relation, nom coloré, colonnes typées
    Private Function Grille(Optional ByVal p_Barres As Boolean = False, Optional ByVal p_Table As Boolean = False) As VSDataGrid
        ' Rebuilt on each call, so a filter, sort or edit made by one test cannot reach another.
        m_Licences = New DataSet("Licences")
        Dim l_Produits As DataTable = m_Licences.Tables.Add("Produit")
        l_Produits.Columns.Add("Id", GetType(Integer))
        l_Produits.Columns.Add("Nom", GetType(String))
        l_Produits.Rows.Add(1, "Alpha")
        l_Produits.Rows.Add(2, "Beta")
        Dim l_Licences As DataTable = m_Licences.Tables.Add("Licence")
        l_Licences.Columns.Add("Produit", GetType(Integer))
        l_Licences.Columns.Add("Nom", GetType(String))
        l_Licences.Columns.Add("Postes", GetType(Integer))
        l_Licences.Columns.Add("Montant", GetType(Decimal))
        l_Licences.Columns.Add("Fin", GetType(Date))
        ' Three licences: products 1, 2 and 1; Postes 3, 5 and 7; Montant 10.5, 2.25 and 1. The
        ' expected sums and sort orders in the tests are worked from these values.
        l_Licences.Rows.Add(1, "pierre martin", 3, 10.5D, #1/2/2024#)
        l_Licences.Rows.Add(2, "paul martin", 5, 2.25D, #2/3/2024#)
        l_Licences.Rows.Add(1, "jean dupont", 7, 1D, #3/4/2024#)
        ' Links parent Produit.Id to child Licence.Produit. The join column follows this relation
        ' by name, so product 1 shows as Alpha and product 2 as Beta, which is what the exports
        ' expect.
        m_Licences.Relations.Add("Produit_Licence", l_Produits.Columns("Id"), l_Licences.Columns("Produit"))

        ' AllowColumnMoving is what lets the header drag in Grille_GlisserEntete move a column.
        Dim l_Grille As New VSDataGrid With {.Bounds = New Rectangle(0, 30, 700, 300), .ReadOnly = True, .RowHeadersVisible = False, .AllowColumnMoving = True, .UseAlternateColor = True}
        ' Column 0 is given the relation name and the parent Nom column, so it shows the product
        ' name rather than the integer key. Column 1 is the coloured-name column.
        Dim l_Colonnes() As VSDataGridTextBoxColumn = {New VSDataGridJoinTextBoxColumn(0, "Produit_Licence", l_Produits.Columns("Nom")),
            New VSDataGridColorTextBoxColumn(1), New VSDataGridTextBoxColumn(2), New VSDataGridTextBoxColumn(3), New VSDataGridTextBoxColumn(4)}
        Dim l_Champs() As String = {"Produit", "Nom", "Postes", "Montant", "Fin"}
        ' Entries line up with l_Champs by index.
        Dim l_Types() As eTextBoxColumnType = {eTextBoxColumnType.Texte, eTextBoxColumnType.String, eTextBoxColumnType.Numeric, eTextBoxColumnType.Decimal, eTextBoxColumnType.ShortDate}
        For i As Integer = 0 To 4
            l_Colonnes(i).MappingName = l_Champs(i)
            ' Headers get a T prefix, so exported header cells such as TNom and TProduit can be
            ' told apart from field names.
            l_Colonnes(i).HeaderText = "T" & l_Champs(i)
            l_Colonnes(i).ColumnType = l_Types(i)
            l_Colonnes(i).Width = 110
            ' Every column forwards its CellFormat to SetRowBrushes. Each cell therefore takes the
            ' colours of its row, the same call that Grille_CouleursDesLignes checks directly.
            AddHandler l_Colonnes(i).CellFormat, Sub(s, e) l_Grille.SetRowBrushes(e)
        Next
        ' Only Postes (index 2) and Montant (index 3) are summed, which is why the sum bar is read
        ' at indexes 2 and 3.
        l_Colonnes(2).SumVisible = True
        l_Colonnes(3).SumVisible = True
        ' DataGrid applies a table style only when its MappingName matches the bound list's name,
        ' here the table name Licence. AllowSorting lets header clicks sort.
        Dim l_Style As New DataGridTableStyle With {.MappingName = "Licence", .ReadOnly = True, .RowHeadersVisible = False, .AllowSorting = True}
        l_Style.GridColumnStyles.AddRange(l_Colonnes)
        l_Grille.TableStyles.Add(l_Style)
        m_Form.Controls.Add(l_Grille)
        ' With p_Table the grid binds to the table, and m_Vue is set to its DefaultView, which the
        ' grid then orders. Otherwise one separate DataView is both bound and kept in m_Vue.
        m_Vue = If(p_Table, l_Licences.DefaultView, New DataView(l_Licences))
        l_Grille.DataSource = If(p_Table, CObj(l_Licences), m_Vue)
        ' The caption becomes the first exported row (Excel cell 1,3 holds Licences) and the title
        ' that the print test measures.
        l_Grille.CaptionText = "Licences"
        Montrer()
        Return l_Grille
    End Function

    ' La barre de filtre filtre la liste, la barre de sommes somme les lignes filtrées
    <Fact>
    Public Sub Grille_BarresDeFiltreEtDeSommes()
        Dim l_Grille As VSDataGrid = Grille()
        Dim l_Barre As New VSDataGridFilterBar()
        Dim l_Sommes As New VSDataGridSumBar()
        m_Form.Controls.AddRange({l_Barre, l_Sommes})
        l_Barre.DataGrid = l_Grille
        l_Sommes.DataGrid = l_Grille
        ' The bar only builds the filter text; this handler is what applies it to the view. That
        ' lets Filter and m_Vue.Count be checked separately.
        AddHandler l_Barre.FilterChanged, Sub() m_Vue.RowFilter = l_Barre.Filter

        ' Index 1 is Nom. "pa" becomes the prefix match Nom LIKE 'pa*', which keeps only paul
        ' martin, hence Count 1.
        l_Barre.SetFilterText(1, "pa")
        l_Barre.BuildFilter()

        Assert.Equal("Nom LIKE 'pa*'", l_Barre.Filter)
        Assert.Equal(1, m_Vue.Count)

        ' The filter is set straight on the view: pierre martin and paul martin remain.
        m_Vue.RowFilter = "Nom LIKE '*martin'"
        l_Sommes.Calculate()

        ' Postes 3 + 5 = 8 and Montant 10.5 + 2.25 = 12.75; jean dupont is filtered out.
        Assert.Equal(8D, CDec(l_Sommes(2)))
        Assert.Equal(12.75D, CDec(l_Sommes(3)))

        ' Une fenêtre modale (Mono rafraîchit alors la barre désactivée) laisse les totaux
        Avec_Reponses(Sub() MessageBox.Show("?"), Repondre(DialogResult.OK))
        Assert.Equal(8D, CDec(l_Sommes(2)))
    End Sub

    ' Un clic sur l'en-tête trie, un second clic inverse le tri, un clic sur une ligne la sélectionne seule et signale le clic
    <Fact>
    Public Sub Grille_Clics_TrientEtSelectionnent()
        Dim l_Grille As VSDataGrid = Grille()
        Dim l_Clic As VSCellPositionEventArgs = Nothing
        AddHandler l_Grille.LeftClick, Sub(s, e) l_Clic = e
        ' Row 0, column 2 is Postes. A point 5 pixels above the first row's top lands in the
        ' column header.
        Dim l_Entete As Rectangle = l_Grille.GetCellBounds(0, 2)

        ' The first click sorts Postes ascending (3, 5, 7), so pierre martin leads and the view's
        ' Sort names Postes.
        Cliquer(l_Grille, l_Entete.X + 20, l_Entete.Y - 5)
        Assert.Equal("pierre martin", m_Vue(0)("Nom"))
        Assert.Contains("Postes", m_Vue.Sort)
        ' A second click on the same header reverses the order to 7, 5, 3, which puts jean dupont
        ' first.
        Cliquer(l_Grille, l_Entete.X + 20, l_Entete.Y - 5)
        Assert.Equal("jean dupont", m_Vue(0)("Nom"))

        ' Row 2, column 1. Select(0) runs first, so the click has to replace an existing selection
        ' and leave a single selected row.
        Dim l_Cellule As Rectangle = l_Grille.GetCellBounds(2, 1)
        l_Grille.Select(0)
        Cliquer(l_Grille, l_Cellule.X + 5, l_Cellule.Y + 3)
        Assert.Equal(1, l_Grille.GetSelection_Count())
        Assert.Equal(2, l_Grille.GetSelection_FirstRowIndex())
        Assert.Equal(2, l_Grille.CurrentRowIndex)
        ' LeftClick reports the clicked row, the same index as the selection and CurrentRowIndex.
        Assert.Equal(2, l_Clic.Row)
    End Sub

    ' Table liée (exemple des contrôles), triée sur une colonne sans style (historique des connexions, trié
    ' sur son ID) : le clic sur l'en-tête trie en croissant, le second en décroissant
    <Fact>
    Public Sub Grille_ClicsEntete_TableTrieeSurColonneCachee()
        ' Bound to the table itself, so m_Vue is its DefaultView and any sort done by the grid
        ' shows in m_Vue.
        Dim l_Grille As VSDataGrid = Grille(p_Table:=True)
        ' ID has no column style, so the grid shows no column for it, and every row holds DBNull
        ' there.
        m_Vue.Table.Columns.Add("ID", GetType(Integer))
        ' The starting sort names a column the header click cannot name; the click must still sort
        ' on Postes.
        m_Vue.Sort = "ID DESC"
        Dim l_Entete As Rectangle = l_Grille.GetCellBounds(0, 2)

        Cliquer(l_Grille, l_Entete.X + 20, l_Entete.Y - 5)
        ' Ascending order 3, 5, 7, read in view order.
        Assert.Equal({3, 5, 7}, m_Vue.Cast(Of DataRowView).Select(Function(l) CInt(l("Postes"))))
        Cliquer(l_Grille, l_Entete.X + 20, l_Entete.Y - 5)
        Assert.Equal({7, 5, 3}, m_Vue.Cast(Of DataRowView).Select(Function(l) CInt(l("Postes"))))
    End Sub

    ' Un en-tête glissé sur un autre déplace la colonne ; la barre de filtre suit
    <Fact>
    Public Sub Grille_GlisserEntete_DeplaceLaColonne()
        Dim l_Grille As VSDataGrid = Grille()
        Dim l_Barre As New VSDataGridFilterBar()
        m_Form.Controls.Add(l_Barre)
        l_Barre.DataGrid = l_Grille
        ' Filter text goes on column 0 (Produit); after the move it must sit at index 3 along with
        ' its column.
        l_Barre.SetFilterText(0, "Alpha")
        Dim l_Source As Rectangle = l_Grille.GetCellBounds(0, 0)
        ' Header of column 3, Montant, is the drop target.
        Dim l_Cible As Rectangle = l_Grille.GetCellBounds(0, 3)

        ' WM_LBUTTONDOWN with MK_LBUTTON (1) in wParam. lParam packs the client Y in the high word
        ' and X in the low word, here 5 pixels above row 0, so the press lands on the Produit
        ' header.
        Envoyer(l_Grille, &H201, 1, ((l_Source.Y - 5) << 16) Or (l_Source.X + 20))
        ' Whatever the grid holds in _DragSource after the press becomes the drop payload.
        Dim l_Glisse As Object = Membre(l_Grille, "_DragSource")
        ' Dropped on the Montant header, Produit ends up after Montant, giving Nom, Postes,
        ' Montant, Produit, Fin.
        Deposer(l_Grille, l_Glisse, New Point(l_Cible.X + 20, l_Cible.Y - 5))

        Dim l_Ordre As New List(Of String)
        ' The order is read from GridColumnStyles, so the move must reorder the style collection
        ' itself.
        For Each l_Col As DataGridColumnStyle In l_Grille.TableStyles(0).GridColumnStyles
            l_Ordre.Add(l_Col.MappingName)
        Next
        Assert.Equal({"Nom", "Postes", "Montant", "Produit", "Fin"}, l_Ordre)
        Assert.Equal("Alpha", l_Barre(3))
    End Sub

    ' Une cellule glissée d'une grille sur une autre signale la source et la cible
    <Fact>
    Public Sub Grille_GlisserCellule_SignaleSourceEtCible()
        Dim l_Cible As VSDataGrid = Grille()
        ' A second grid placed below the first, at Y 340.
        Dim l_Source As New VSDataGrid With {.Bounds = New Rectangle(0, 340, 300, 60)}
        m_Form.Controls.Add(l_Source)
        Dim l_Depot As VSGridDragEventArgs = Nothing, l_Origine As VSGridDragEventArgs = Nothing
        ' The DragDrop handler receives two VSGridDragEventArgs: the first is the dropped payload,
        ' the second describes the target grid, row and cell value.
        AddHandler l_Cible.DragDrop, Sub(s, t)
                                         l_Origine = s
                                         l_Depot = t
                                     End Sub
        ' Row 1, column 1 of the target: paul martin's Nom.
        Dim l_Cellule As Rectangle = l_Cible.GetCellBounds(1, 1)

        ' The payload is a VSGridDragEventArgs holding "paquet"; it comes back unchanged as the
        ' handler's first argument.
        Deposer(l_Cible, New VSGridDragEventArgs("paquet"), New Point(l_Cellule.X + 5, l_Cellule.Y + 3))

        Assert.Equal("paquet", l_Origine.Data)
        Assert.Same(l_Cible, l_Depot.Grid)
        Assert.Equal(1, l_Depot.Row)
        ' The target's Data is the value of the cell under the drop, the Nom of row 1.
        Assert.Equal("paul martin", l_Depot.Data)
    End Sub

    ' Un clic sur l'en-tête pendant une saisie la valide sur sa propre ligne avant de trier (exemple des contrôles)
    <Fact>
    Public Sub Grille_TriPendantUneSaisie_ValideSurSaLigne()
        ' Separate table, not Grille: two editable columns, Produit and Postes, in a grid whose
        ' style is not read-only.
        Dim l_Table As New DataTable("Licences")
        l_Table.Columns.Add("Produit", GetType(String))
        l_Table.Columns.Add("Postes", GetType(Integer))
        l_Table.Rows.Add("Comptabilité", 5)
        l_Table.Rows.Add("Paie", 3)
        l_Table.Rows.Add("Stocks", 8)
        Dim l_Grille As New VSDataGrid With {.Bounds = New Rectangle(0, 0, 400, 200)}
        ' The MappingName Licences matches the table name, so the style applies.
        Dim l_Style As New DataGridTableStyle With {.MappingName = "Licences"}
        For i As Integer = 0 To 1
            ' Each column is set to ReadOnly = False, so clicking a cell opens it in a TextBox.
            l_Style.GridColumnStyles.Add(New VSDataGridTextBoxColumn(i) With {.MappingName = l_Table.Columns(i).ColumnName, .ReadOnly = False, .Width = 120})
        Next
        l_Grille.TableStyles.Add(l_Style)
        m_Form.Controls.Add(l_Grille)
        l_Grille.DataSource = l_Table
        Montrer()
        ' Row 0, column 1: Comptabilité's Postes, value 5.
        Dim l_Cellule As Rectangle = l_Grille.GetCellBounds(0, 1)

        ' Clicking the cell shows its TextBox editor; the visible TextBox among the grid's
        ' children is the one in use.
        Cliquer(l_Grille, l_Cellule.X + 5, l_Cellule.Y + 3)
        ' Typing 7 replaces the 5.
        Taper(l_Grille.Controls.OfType(Of TextBox)().First(Function(t) t.Visible), "7")
        ' Click on the Postes header while the edit is still open. After the ascending sort, Paie
        ' (3) is view row 0, yet the 7 must still go to Comptabilité, the row it was typed on.
        Cliquer(l_Grille, l_Cellule.X + 5, l_Cellule.Y - 5)
        ' A click on row 2 leaves the edited row.
        Cliquer(l_Grille, l_Cellule.X + 5, l_Grille.GetCellBounds(2, 0).Y + 3)

        ' Table rows keep their insertion order whatever the view's sort. Reading
        ' DataRowVersion.Current means the 7 only shows once the row edit has been ended, not
        ' merely proposed.
        Assert.Equal({"Comptabilité7", "Paie3", "Stocks8"}, l_Table.Rows.Cast(Of DataRow).Select(Function(l) CStr(l(0)) & CStr(l(1, DataRowVersion.Current))))
    End Sub

    ' Couleurs des lignes : ligne courante, lignes sélectionnées, couleur alternée
    <Fact>
    Public Sub Grille_CouleursDesLignes()
        Dim l_Grille As VSDataGrid = Grille()
        ' Setting an alternate colour makes the check on row 2 show that this colour does not
        ' apply to that row.
        l_Grille.AlternatingBackColor = Color.LightYellow
        ' Row 0 is both selected and current, and it reports Current. SelectRange then adds row 1.
        l_Grille.Select(0)
        l_Grille.SelectRange(1, 1)

        Dim l_Etats As New List(Of eDataGridRowState), l_Fonds As New List(Of Color)
        For l_Ligne As Integer = 0 To 2
            ' Fresh arguments for each row, with black brushes. SetRowBrushes sets RowState and
            ' BackBrush on them.
            Dim l_Args As New VSFormatCellEventArgs(0, 1, l_Ligne, l_Grille.Font, Brushes.Black, Brushes.Black)
            l_Grille.SetRowBrushes(l_Args)
            l_Etats.Add(l_Args.RowState)
            ' The back brushes are expected to be SolidBrush; the cast reads their colour.
            l_Fonds.Add(CType(l_Args.BackBrush, SolidBrush).Color)
        Next

        Assert.Equal({eDataGridRowState.Current, eDataGridRowState.Selected, eDataGridRowState.Normal}, l_Etats.ToArray())
        Assert.Equal(l_Grille.RowSelectionBackColor, l_Fonds(1))
        Assert.Equal(l_Grille.BackColor, l_Fonds(2))
    End Sub

    ' L'impression place le titre, puis les en-têtes à la hauteur de la police de la grille
    <Fact>
    Public Sub Grille_Impression_AvanceSousLesEntetes()
        Dim l_Grille As VSDataGrid = Grille()
        ' No row has Postes > 100, so only the caption and the headers print, and the final Y
        ' depends on them alone.
        m_Vue.RowFilter = "Postes > 100"
        Using l_Image As New Bitmap(850, 1100), l_G As Graphics = Graphics.FromImage(l_Image)
            l_Grille.InitPrint()
            ' The margin bounds start at Y 50, the top that the expected Y counts from. The page
            ' is drawn on a bitmap's Graphics.
            l_Grille.PrintPage(New PrintPageEventArgs(l_G, New Rectangle(50, 50, 750, 1000), New Rectangle(0, 0, 850, 1100), Nothing))

            ' Caption height is measured on the same Graphics and rounded by CInt.
            Dim l_Titre As Integer = CInt(l_Grille.CaptionFont.GetHeight(l_G))
            ' Expected Y is the 50 top, plus three caption heights, plus one grid font height,
            ' plus 3. For example, a caption height of 16 and a font height of 13 give 50 + 48 +
            ' 13 + 3 = 114.
            Assert.Equal(50 + 3 * l_Titre + l_Grille.Font.Height + 3, l_Grille.CurrentYPrint)
        End Using
    End Sub

    ' Sans liste liée (premier démarrage du programme), on quitte la grille : le focus passe au contrôle suivant
    <Fact>
    Public Sub Grille_SansSource_QuitterLaGrille()
        ' No DataSource is ever set on this grid.
        Dim l_Grille As New VSDataGrid With {.Dock = DockStyle.Fill}
        Dim l_Suivant As New TextBox With {.Dock = DockStyle.Top}
        Dim l_Quittee As Boolean = False
        AddHandler l_Grille.Leave, Sub() l_Quittee = True
        m_Form.Controls.AddRange(New Control() {l_Grille, l_Suivant})
        Montrer()
        ' Focus goes to the grid and then moves away; Leave must fire even though the grid has no
        ' list.
        l_Grille.Focus()
        l_Suivant.Focus()
        ' Pumps messages so the focus events are delivered before the asserts.
        Application.DoEvents()
        Assert.True(l_Quittee)
        Assert.Same(l_Suivant, m_Form.ActiveControl)
    End Sub

    ' Export vers le tableur : Excel, puis OpenOffice Calc
    <Fact>
    Public Sub Grille_ExportTableur_ExcelEtOpenOffice()
        Dim l_Grille As VSDataGrid = Grille()

        ' Both exports run in turn. Each result is read back from the newest entry of the Stubs
        ' Instances and Documents collections.
        l_Grille.ExportExcel()
        l_Grille.ExportOpenOffice()

        Dim l_Excel As Stubs.ExcelApplication = Stubs.ExcelApplication.Instances.Last()
        ' Excel cells are (row, column) counted from 1: caption in row 1, headers in row 3, data
        ' from row 4 in view order.
        Dim l_Feuille As Stubs.ExcelWorksheet = l_Excel.Workbooks(1).Worksheets(1)
        Assert.True(l_Excel.Visible)
        Assert.Equal("Licences", l_Feuille.Cells(1, 3).Value)
        Assert.Equal("TNom", l_Feuille.Cells(3, 2).Value)
        ' Row 4 is pierre martin, product 1, shown as Alpha. Row 5 is paul with 2.25, and row 6 is
        ' jean dupont with 7 postes.
        Assert.Equal("Alpha", l_Feuille.Cells(4, 1).Value)
        Assert.Equal(7, l_Feuille.Cells(6, 3).Value)
        Assert.Equal(2.25D, l_Feuille.Cells(5, 4).Value)
        Dim l_Document As Stubs.OpenOfficeSpreadsheetDocument = Stubs.OpenOfficeServiceManager.Documents.Last()
        ' Calc cells are (column, row) counted from 0, so (1, 2) is the same header cell as
        ' Excel's (3, 2), and (0, 4) holds paul martin's product, Beta.
        Dim l_Calc As Stubs.OpenOfficeSheet = l_Document.getSheets().getByIndex(0)
        Assert.True(l_Document.IsVisible)
        Assert.Equal("Export", l_Calc.Name)
        Assert.Equal("TNom", l_Calc.getCellByPosition(1, 2).String)
        Assert.Equal("Beta", l_Calc.getCellByPosition(0, 4).String)
        ' Calc returns numbers as Double.
        Assert.Equal(7.0, l_Calc.getCellByPosition(2, 5).Value)
    End Sub

    ' Le CSV et l'OpenXML relus : la colonne jointe donne le nom du produit
    <Fact>
    Public Sub Grille_ExportCsvEtOpenXml_Relus()
        Dim l_Grille As VSDataGrid = Grille()
        ' Both files go into the per-test folder that Dispose removes.
        Dim l_Csv As String = Path.Combine(m_Dossier, "liste.csv")
        Dim l_Xlsx As String = Path.Combine(m_Dossier, "liste.xlsx")

        ' Both exports return True on success; ";" is the field separator.
        Assert.True(l_Grille.ExportCSV(l_Csv, ";"))
        Assert.True(l_Grille.ExportOpenXML(l_Xlsx))

        Dim l_Lignes() As String = File.ReadAllLines(l_Csv)
        Assert.Equal("TProduit;TNom;TPostes;TMontant;TFin", l_Lignes(0))
        Assert.Equal("Beta;paul martin;5;2,25;2024-02-03 00:00:00", l_Lignes(2))
        Using l_Classeur As New ClosedXML.Excel.XLWorkbook(l_Xlsx)
            ' Sheet named Export. Headers are in row 3 and data in rows 4 to 6, so row 6 is jean
            ' dupont: product Alpha, 7 postes.
            Dim l_Feuille = l_Classeur.Worksheet("Export")
            Assert.Equal("TProduit", l_Feuille.Cell(3, 1).GetString())
            Assert.Equal("Alpha", l_Feuille.Cell(6, 1).GetString())
            Assert.Equal(7.0, l_Feuille.Cell(6, 3).GetDouble())
        End Using

        ' Une cellule vide d'une colonne booléenne s'exporte vide, en CSV comme vers le tableur
        CType(l_Grille.TableStyles(0).GridColumnStyles(2), VSDataGridTextBoxColumn).ColumnType = eTextBoxColumnType.Boolean
        ' Row 0 of the view, pierre martin, loses its Postes value.
        m_Vue(0)("Postes") = DBNull.Value
        Dim l_Messages As New List(Of String)
        ' Any message shown during these exports is recorded in l_Messages and closed; the list
        ' must stay empty.
        Using Fermer_Les_Messages(l_Messages)
            Assert.True(l_Grille.ExportCSV(l_Csv, ";"))
            Assert.True(l_Grille.ExportExcelData(Path.Combine(m_Dossier, "donnees.xls")))
        End Using
        Assert.Empty(l_Messages)
        Assert.Equal("Alpha;pierre martin;;10,5;2024-01-02 00:00:00", File.ReadAllLines(l_Csv)(1))

        ' Un texte sur deux lignes reste dans son enregistrement, entre guillemets
        m_Vue(2)("Nom") = "jean" & vbLf & "dupont"
        ' Row 2, jean dupont, now has a line feed inside its name.
        Assert.True(l_Grille.ExportCSV(l_Csv, ";"))
        ' The quoted field keeps the line feed inside it, and jean's 7 postes print as True under
        ' the Boolean type.
        Assert.Contains("Alpha;""jean" & vbLf & "dupont"";True;", File.ReadAllText(l_Csv))
    End Sub

#End Region

#Region " VSDataGridView "

    ''' <summary>
    ''' View over the table built by Vue, kept so tests can read edited values back.
    ''' </summary>
    Private m_Postes As DataView
    ''' <summary>
    ''' Sum bar built by Vue; tests read its Value by column index.
    ''' </summary>
    Private m_Sommes As VSDataGridViewSumBar

    ' Grille de la fenêtre des licences : colonne d'en-tête de ligne, colonnes cachées de largeur 0,
    ' colonnes typées, groupes d'en-têtes, jetons à bascule, barre de sommes
    Private Function Vue() As VSDataGridView
        Dim l_Table As New DataTable("Liste_Affichage")
        l_Table.Columns.Add("Num_Ordre", GetType(Integer))
        l_Table.Columns.Add("Machine", GetType(String))
        l_Table.Columns.Add("Utilisateur", GetType(String))
        l_Table.Columns.Add("Compteur", GetType(Integer))
        l_Table.Columns.Add("Derniere", GetType(Date))
        l_Table.Columns.Add("J1", GetType(Boolean))
        l_Table.Columns.Add("J2", GetType(Boolean))
        l_Table.Columns.Add("Couleur", GetType(Integer))
        l_Table.Rows.Add(1, "PC-A", "pierre", 3, #1/2/2024 10:30:00 AM#, True, False, 1)
        l_Table.Rows.Add(2, "PC-B", "paul", 5, #2/3/2024 11:00:00 AM#, False, False, 2)
        l_Table.Rows.Add(3, "PC-C", "jean", 7, #3/4/2024 12:00:00 PM#, True, True, 1)
        m_Postes = New DataView(l_Table)

        ' Row header width 80, for the header column added below.
        Dim l_Vue As New VSDataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .RowHeadersWidth = 80}
        m_Sommes = New VSDataGridViewSumBar With {.Dock = DockStyle.Bottom}
        ' The grid and the bar are linked to each other before any column is added.
        l_Vue.DataGridViewSumBar = m_Sommes
        m_Sommes.DataGridView = l_Vue
        m_Form.Controls.Add(l_Vue)
        m_Form.Controls.Add(m_Sommes)

        l_Vue.ReadOnly = False
        ' Group numbers 1, 2 and 3 passed to AddColumn refer to these three groups in order.
        ' Groupes(2) being Permanents and owning J1 shows this.
        l_Vue.AddGroup("", "")
        l_Vue.AddGroup("", "Permanents")
        l_Vue.AddGroup("TEXT164", "Temporaires")
        ' The header column becomes Columns(0), so Num_Ordre is 1, Machine 2, Utilisateur 3,
        ' Compteur 4, Derniere 5, J1 6 and J2 7.
        l_Vue.AddHeaderColumn("", "Couleur", eTextBoxColumnType.VSTypeString, 50)
        ' Added with width 0, then hidden and left out of exports; its width ends up equal to its
        ' MinimumWidth.
        Dim l_Ordre As VSDataGridViewColumn = l_Vue.AddColumn("N", "Num_Ordre", eTextBoxColumnType.VSTypeNumber, 0, True, 1S, Nothing)
        l_Ordre.Visible = False
        l_Ordre.ExportVisible = False
        Dim l_Machine As VSDataGridViewColumn = l_Vue.AddColumn("Poste", "Machine", eTextBoxColumnType.VSTypeString, eDataGridViewTypeSaisie.VSTypeReadOnly, 100, True, Nothing, 1)
        l_Machine.SumVisible = True
        ' With SumVisible, MaxValue 5 gives the "3 / 5" total in the exports: three filled rows
        ' out of five.
        l_Machine.MaxValue = 5
        l_Vue.AddColumn("Utilisateur", "Utilisateur", eTextBoxColumnType.VSTypeString, eDataGridViewTypeSaisie.VSTypeReadOnly, 100, True, Nothing, 1)
        l_Vue.AddColumn("Compteur", "Compteur", eTextBoxColumnType.VSTypeNumber, eDataGridViewTypeSaisie.VSTypeReadOnly, 60, False, Nothing, 1)
        Dim l_Date As VSDataGridViewColumn = l_Vue.AddColumn("Dernière", "Derniere", eTextBoxColumnType.VSTypeDateTime, eDataGridViewTypeSaisie.VSTypeReadOnly, 150, True, Nothing, 1)
        l_Date.MinDate = New DateTime(1900, 1, 1)
        For Each l_Jeton As String In {"J1", "J2"}
            ' Toggle columns: J1 in group 2 and J2 in group 3, each summed with a MaxValue of 2.
            Dim l_Col As VSDataGridViewColumn = l_Vue.AddColumnBascule(l_Jeton, l_Jeton, eTextBoxColumnType.VSTypeBoolean, 60, False, Nothing, If(l_Jeton = "J1", 2, 3))
            l_Col.SumVisible = True
            l_Col.Bascule = True
            l_Col.MaxValue = 2
        Next
        l_Vue.AutoResizeColumnHeadersHeight()
        l_Vue.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        ' An empty filter lets the bar count every row.
        m_Sommes.Filter = ""

        ' Binding comes after every column and group exists. Refresh and Calculate then fill the
        ' bar, so m_Sommes.Value holds totals before any test reads it.
        l_Vue.Datasource = m_Postes
        l_Vue.DataMember = ""
        m_Sommes.Refresh()
        m_Sommes.Calculate()
        Montrer()
        Return l_Vue
    End Function

    <Fact>
    Public Sub Vue_ColonnesTypeesEtGroupes()
        Dim l_Vue As VSDataGridView = Vue()

        Assert.Equal(3, l_Vue.Rows.Count)
        ' Index 2 is Machine, a string column; index 5 is the date column Derniere and index 6 the
        ' Boolean toggle J1.
        Assert.IsType(Of VsDataGridViewTextBoxColumn)(l_Vue.Columns(2))
        Assert.IsType(Of VsDataGridViewDateTimeColumn)(l_Vue.Columns(5))
        Assert.IsType(Of VsDataGridViewCheckBoxColumn)(l_Vue.Columns(6))
        ' Num_Ordre was added with width 0.
        Assert.Equal(l_Vue.Columns(1).MinimumWidth, l_Vue.Columns(1).Width)
        Assert.Equal(5, l_Vue.Groupes(1).ColumnsCount)
        Assert.Equal("Permanents", l_Vue.Groupes(2).Libelle)
        Assert.Same(l_Vue.Groupes(2), l_Vue.Columns(6).GetHeaderCell.Groupe)
        ' Row 2, column 3: jean's Utilisateur.
        Assert.Equal("jean", l_Vue.Rows(2).Cells(3).FormattedValue)
    End Sub

    ' Lignes ajoutées par programme, clic sur une ligne, puis cellules : la sélection de la grille suit
    <Fact>
    Public Sub Vue_SelectionDeLignes()
        Dim l_Vue As VSDataGridView = Vue()

        ' RowSelectionChange replaces the selection with row 0; RowSelectionAdd adds row 2 without
        ' clearing it.
        l_Vue.RowSelectionChange(0)
        l_Vue.RowSelectionAdd(2)
        Assert.Equal(2, l_Vue.SelectedRows.Count)
        ' CurrentSelectionRows holds the two indexes, 0 then 2.
        Assert.Equal({0, 2}, l_Vue.CurrentSelectionRows.Values.ToArray())

        ' Row 1, column 3 (Utilisateur).
        Dim l_Cellule As Rectangle = l_Vue.GetCellDisplayRectangle(3, 1, False)
        ' A plain click drops the programmatic selection and keeps only row 1.
        Cliquer(l_Vue, l_Cellule.X + 5, l_Cellule.Y + 5)
        Assert.Equal(1, l_Vue.SelectedRows.Count)
        Assert.Equal(1, l_Vue.SelectedRows(0).Index)

        l_Vue.SelectionMode = DataGridViewSelectionMode.CellSelect
        ' In cell mode, adding row 2, column 3 brings the count of selected cells to 2.
        l_Vue.CellSelectionAdd(2, 3)
        Assert.Equal(2, l_Vue.SelectedCells.Count)
        Assert.Equal(2, l_Vue.CurrentSelectionCells.Count)

        ' Tout sélectionner (Ctrl+A) alors que Mono ne donne aucune première cellule affichée
        l_Vue.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        l_Vue.SelectAllRows()
        Assert.Equal(3, l_Vue.SelectedRows.Count)
    End Sub

    ' Tri sur plusieurs colonnes (Alt+clic sur les en-têtes) : la colonne du milieu change de sens à sa place ; retirer
    ' une colonne ne retire qu'elle, même à côté d'un nom qui prolonge le sien ; une colonne triée par une autre trie sur celle-ci
    <Fact>
    Public Sub Vue_TriSurPlusieursColonnes()
        ' Site2 begins with the name Site, so removing a sort has to match the exact bracketed
        ' name.
        Dim l_Table As New DataTable("Postes")
        Dim l_Vue As New VSDataGridView With {.Dock = DockStyle.Fill}
        m_Form.Controls.Add(l_Vue)
        Dim l_Colonnes As New List(Of VSDataGridViewColumn)
        For Each l_Nom As String In {"Site2", "Site", "Nom"}
            l_Table.Columns.Add(l_Nom, GetType(String))
            l_Colonnes.Add(l_Vue.AddColumn(l_Nom, l_Nom, eTextBoxColumnType.String, eDataGridViewTypeSaisie.Standard, 100, False))
        Next
        l_Table.Rows.Add("B", "L", "Martin")
        l_Table.Rows.Add("A", "P", "Petit")
        ' Lien has no data property. SortedLinkColumn 2 makes sorting on it sort on Nom, column
        ' index 2.
        Dim l_Lien As VSDataGridViewColumn = l_Vue.AddColumn("Lien", "", eTextBoxColumnType.String, eDataGridViewTypeSaisie.Standard, 100, False)
        l_Lien.SortedLinkColumn = 2
        l_Vue.Datasource = New DataView(l_Table)
        Montrer()

        For Each l_Col As VSDataGridViewColumn In l_Colonnes
            ' Ascending on all three, in order: [Site2] ASC,[Site] ASC,[Nom] ASC.
            l_Vue.AddSort(l_Col, System.ComponentModel.ListSortDirection.Ascending)
        Next
        ' Adding Site again with the other direction changes it in its own place, not at the end.
        l_Vue.AddSort(l_Colonnes(1), System.ComponentModel.ListSortDirection.Descending)
        Assert.Equal("[Site2] ASC,[Site] DESC,[Nom] ASC", l_Vue.SortString)
        l_Vue.RemoveSort(l_Colonnes(1))
        Assert.Equal("[Site2] ASC,[Nom] ASC", l_Vue.SortString)
        ' Sorting Lien descending changes Nom's direction in place instead of adding a [Lien]
        ' entry.
        l_Vue.AddSort(l_Lien, System.ComponentModel.ListSortDirection.Descending)
        Assert.Equal("[Site2] ASC,[Nom] DESC", l_Vue.SortString)
        l_Vue.RemoveSort(l_Lien)
    End Sub

    ' Copier une ligne, la coller sur une autre, annuler, refaire, par le menu contextuel (clic droit)
    <Fact>
    Public Sub Vue_MenuContextuel_CopierCollerAnnulerRefaire()
        Dim l_Vue As VSDataGridView = Vue()
        ' Turned on before any right click opens the menu.
        l_Vue.AllowGridManageCopyPasteCut = True
        Dim l_Menu As ContextMenuStrip = Nothing
        ' The menu is captured from ContextMenuShow each time it opens, so l_Choisir always works
        ' on the last menu shown.
        AddHandler l_Vue.ContextMenuShow, Sub(s, e) l_Menu = e.ContextMenu
        Dim l_Choisir = Sub(p_Ligne As Integer, p_Texte As String)
                            Dim l_Cellule As Rectangle = l_Vue.GetCellDisplayRectangle(2, p_Ligne, False)
                            ' The True argument makes this the right click that opens the menu, on
                            ' column 2 of the given row.
                            Cliquer(l_Vue, l_Cellule.X + 5, l_Cellule.Y + 5, True)
                            ' The item is found by its visible text; First throws if no item has
                            ' that text.
                            l_Menu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = p_Texte).PerformClick()
                            ' Hidden after each choice, so the next right click opens it again.
                            l_Menu.Hide()
                        End Sub

        l_Vue.RowSelectionChange(0)
        ' Row 0 holds Compteur 3 and J2 False.
        l_Choisir(0, "Copier la sélection")
        l_Vue.RowSelectionChange(2)
        ' Pasted on row 2 (Compteur 7, J2 True), which takes row 0's values.
        l_Choisir(2, "Coller")
        Assert.Equal(3, m_Postes(2)("Compteur"))
        Assert.Equal(False, m_Postes(2)("J2"))
        ' Undo gives row 2 back its own values; Redo then pastes row 0's values again.
        l_Choisir(2, "Annuler")
        Assert.Equal(7, m_Postes(2)("Compteur"))
        Assert.Equal(True, m_Postes(2)("J2"))
        l_Choisir(2, "Refaire")
        Assert.Equal(3, m_Postes(2)("Compteur"))
        Assert.Equal(False, m_Postes(2)("J2"))

        ' Une saisie annulée puis remplacée par une autre ne revient pas par Refaire
        l_Vue.Rows(0).Cells(3).Value = "aaa"
        l_Vue.Annuler()
        l_Vue.Rows(1).Cells(3).Value = "bbb"
        l_Vue.Annuler()
        l_Vue.Annuler()
        l_Vue.Refaire()
        ' Checked in the data view, where a redone "aaa" would have landed on row 0.
        Assert.Equal("pierre", m_Postes(0)("Utilisateur"))
    End Sub

    ' Saisie dans une cellule entière : les lettres sont refusées, le nombre est enregistré
    <Fact>
    Public Sub Vue_SaisieTypee_RefuseLesLettres()
        Dim l_Vue As VSDataGridView = Vue()
        ' Column 4 is Compteur, an integer column.
        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(4)
        l_Vue.BeginEdit(True)
        ' The editing control is a VSTextBox, and its first child control receives the keys.
        Dim l_Boite As Control = l_Vue.EditingControl.Controls(0)
        ' Cleared first, so the typed text is the whole value.
        CType(l_Vue.EditingControl, VSTextBox).BoxText = ""
        Taper(l_Boite, "4x2")
        ' The x is refused, and the digits on either side join to 42.
        Assert.Equal("42", l_Boite.Text)

        ' Entrée valide la saisie de la boîte, puis la grille termine l'édition
        Envoyer(l_Boite, &H100, Keys.Return, 0)
        l_Vue.EndEdit()

        ' Stored as the integer 42 in the data.
        Assert.Equal(42, m_Postes(0)("Compteur"))
    End Sub

    ' Sommes des postes et des jetons, puis barre de filtre : la grille et les sommes suivent
    <Fact>
    Public Sub Vue_BarresDeSommesEtDeFiltre()
        Dim l_Vue As VSDataGridView = Vue()
        ' Machine (index 2) counts 3 rows; J1 (index 6) counts 2 checked tokens, pierre and jean.
        Assert.Equal(3, CInt(m_Sommes.Value(2)))
        Assert.Equal(2, CInt(m_Sommes.Value(6)))

        Dim l_Filtre As New VSDataGridViewFilterBar With {.Dock = DockStyle.Top}
        m_Form.Controls.Add(l_Filtre)
        l_Filtre.DataGridView = l_Vue
        ' Index 3 is Utilisateur; "p" keeps pierre and paul.
        l_Filtre.SetFilterText(3, "p")
        l_Filtre.BuildFilter()
        ' Calculate is called again so the sums follow the filter.
        m_Sommes.Calculate()

        Assert.Equal(2, l_Vue.Rows.Count)
        ' Of pierre and paul, only pierre has J1 checked.
        Assert.Equal(1, CInt(m_Sommes.Value(6)))

        ' Le bouton d'effacement rend toutes les lignes à la grille
        Membre(Of Button)(l_Filtre, "btn_Raz").PerformClick()
        Assert.Equal(3, l_Vue.Rows.Count)

        ' Deux colonnes mises en tête l'une après l'autre : les barres les prennent dans l'ordre d'affichage
        l_Vue.Columns(3).DisplayIndex = 0
        ' Each move to display index 0 shifts the other columns. getColumnsByDisplayOrder must
        ' still return them ordered 0 to ColumnCount - 1, with no gap or repeat.
        l_Vue.Columns(4).DisplayIndex = 0
        Assert.Equal(Enumerable.Range(0, l_Vue.ColumnCount), l_Vue.getColumnsByDisplayOrder().Select(Function(c) c.DisplayIndex))
    End Sub

    ' Export en fichier relu : OpenXML (titre, groupes, totaux) ; le CSV est exporté par la fenêtre de licence (LicenceWindowTests)
    <Fact>
    Public Sub Vue_ExportOpenXml_Relu()
        Dim l_Vue As VSDataGridView = Vue()
        Dim l_Xlsx As String = Path.Combine(m_Dossier, "licences.xlsx")
        l_Vue.Title = "Client : Dupont"
        ' Title lines are cleared before one is added, so only this date line follows the title.
        l_Vue.ClearTitleLine()
        l_Vue.AddTitleLine("Date : 01/01/2024", False)
        ' Export_Sum_Values adds the totals row below the data.
        l_Vue.Export_Sum_Values = True

        Assert.True(l_Vue.ExportOpenXML(l_Xlsx))

        Using l_Classeur As New ClosedXML.Excel.XLWorkbook(l_Xlsx)
            Dim l_Feuille = l_Classeur.Worksheet("Export")
            ' Row 1 holds the title. Groups are in row 6, headers in row 7, data in rows 8 to 10
            ' and totals in row 11.
            Assert.Equal("Client : Dupont", l_Feuille.Cell(1, 1).GetString())
            ' Column 1 is the header column and Num_Ordre is not exported, so J1 falls in column
            ' 6, under its group Permanents.
            Assert.Equal("Permanents", l_Feuille.Cell(6, 6).GetString())
            Assert.Equal("Poste", l_Feuille.Cell(7, 2).GetString())
            Assert.Equal("jean", l_Feuille.Cell(10, 3).GetString())
            ' Machine's total: 3 filled rows against a MaxValue of 5.
            Assert.Equal("3 / 5", l_Feuille.Cell(11, 2).GetString())
        End Using
    End Sub

    ' Export vers OpenOffice Calc ; Excel est exporté par la fenêtre de licence (LicenceWindowTests)
    <Fact>
    Public Sub Vue_ExportTableur_OpenOffice()
        Dim l_Vue As VSDataGridView = Vue()
        l_Vue.Title = "Client : Dupont"
        l_Vue.Export_Sum_Values = True

        l_Vue.ExportOpenOffice()

        ' Calc cells are (column, row) counted from 0: headers in row 2, pierre, paul and jean in
        ' rows 3 to 5, totals in row 6.
        Dim l_Calc As Stubs.OpenOfficeSheet = Stubs.OpenOfficeServiceManager.Documents.Last().getSheets().getByIndex(0)
        Assert.Equal("Poste", l_Calc.getCellByPosition(1, 2).String)
        Assert.Equal("paul", l_Calc.getCellByPosition(2, 4).String)
        ' jean's checked J1 comes out as 1.
        Assert.Equal(1.0, l_Calc.getCellByPosition(5, 5).Value)
        Assert.Equal("3 / 5", l_Calc.getCellByPosition(1, 6).String)
    End Sub

    ' Export vers Excel : les durées gardent leurs jours, en ligne comme au total ; une colonne d'en-tête de ligne
    ' non exportée ne prend pas de place ; une date vide s'exporte vide, en page comme en données
    <Fact>
    Public Sub Vue_ExportExcel_DureesEtEnTetesDeLigne()
        Dim l_Table As New DataTable("Temps")
        l_Table.Columns.Add("Code", GetType(String))
        l_Table.Columns.Add("Nom", GetType(String))
        l_Table.Columns.Add("Duree", GetType(Integer))
        l_Table.Columns.Add("Fin", GetType(Date))
        ' 1500 minutes on the first row, together with an empty date.
        l_Table.Rows.Add("C1", "Martin", 1500, DBNull.Value)
        l_Table.Rows.Add("C2", "Petit", 60, #1/2/2024#)
        Dim l_Vue As New VSDataGridView With {.Dock = DockStyle.Fill, .Export_Sum_Values = True}
        Dim l_Sommes As New VSDataGridViewSumBar With {.Dock = DockStyle.Bottom}
        l_Vue.DataGridViewSumBar = l_Sommes
        l_Sommes.DataGridView = l_Vue
        m_Form.Controls.Add(l_Vue)
        m_Form.Controls.Add(l_Sommes)
        ' Code is a header column left out of the export, so Nom becomes the first exported
        ' column.
        l_Vue.AddHeaderColumn("Code", "Code", eTextBoxColumnType.VSTypeString, 50).ExportVisible = False
        l_Vue.AddHeaderColumn("Nom", "Nom", eTextBoxColumnType.VSTypeString, 50)
        ' The integer is read as minutes: 1500 gives 25:00, and the total 1500 + 60 = 1560 gives
        ' 26:00 rather than wrapping past a day.
        l_Vue.AddColumn("Durée", "Duree", eTextBoxColumnType.IntTimeSpan, eDataGridViewTypeSaisie.VSTypeReadOnly, 60, False).SumVisible = True
        l_Vue.AddColumn("Fin", "Fin", eTextBoxColumnType.Date, eDataGridViewTypeSaisie.VSTypeReadOnly, 80, False)
        l_Vue.Datasource = New DataView(l_Table)
        l_Sommes.Refresh()
        l_Sommes.Calculate()
        Montrer()

        l_Vue.ExportExcel()
        Dim l_Feuille As Stubs.ExcelWorksheet = Stubs.ExcelApplication.Instances.Last().Workbooks(1).Worksheets(1)
        ' Headers in row 4, Martin in row 5, Petit in row 6, totals in row 7.
        Assert.Equal("Nom", l_Feuille.Cells(4, 1).Value)
        Assert.Equal("Martin", l_Feuille.Cells(5, 1).Value)
        Assert.Equal("25:00", l_Feuille.Cells(5, 2).Value)
        Assert.Equal("26:00", l_Feuille.Cells(7, 2).Value)

        ' An unbound grid with one empty row, so its date cell holds no value.
        Dim l_Libre As New VSDataGridView
        m_Form.Controls.Add(l_Libre)
        l_Libre.AddColumn("Fin", "", eTextBoxColumnType.Date, eDataGridViewTypeSaisie.Standard, 100, False)
        l_Libre.Rows.Add()
        Dim l_Messages As New List(Of String)
        Using Fermer_Les_Messages(l_Messages)
            Assert.True(l_Vue.ExportExcelData(Path.Combine(m_Dossier, "temps.xls")))
            l_Libre.ExportExcel()
        End Using
        Assert.Empty(l_Messages)
    End Sub

    ' Impression sur deux pages quand la marge ne tient pas toutes les lignes
    <Fact>
    Public Sub Vue_Impression_ContinueSurLaPageSuivante()
        Dim l_Vue As VSDataGridView = Vue()
        Using l_Image As New Bitmap(850, 1100), l_G As Graphics = Graphics.FromImage(l_Image)
            ' The margin is only 110 pixels high, so not all rows fit and PrintPage asks for
            ' another page.
            Dim l_Page1 As New PrintPageEventArgs(l_G, New Rectangle(50, 50, 750, 110), New Rectangle(0, 0, 850, 1100), Nothing)
            l_Vue.PrintPage(l_Page1)
            Assert.True(l_Page1.HasMorePages)
            ' The second page has a full margin; the remaining rows fit and printing ends.
            Dim l_Page2 As New PrintPageEventArgs(l_G, New Rectangle(50, 50, 750, 1000), New Rectangle(0, 0, 850, 1100), Nothing)
            l_Vue.PrintPage(l_Page2)
            Assert.False(l_Page2.HasMorePages)
        End Using
    End Sub

    ' Colonne liste : la cellule s'édite dans la liste déroulante, le code choisi est enregistré ;
    ' colonne date : la cellule s'édite dans la boîte de date
    <Fact>
    Public Sub Vue_ColonnesListeEtDate_Editees()
        Dim l_Table As New DataTable("Postes")
        l_Table.Columns.Add("Site", GetType(String))
        l_Table.Columns.Add("Fin", GetType(Date))
        l_Table.Columns.Add("Actif", GetType(Boolean))
        l_Table.Rows.Add("P", #1/2/2024#, True)
        Dim l_Vue As New VSDataGridView With {.Dock = DockStyle.Fill, .ReadOnly = False}
        m_Form.Controls.Add(l_Vue)
        ' Code is the value stored in the table; Libelle is the text shown.
        Dim l_Sites As New List(Of VSDataGridViewItemDataSource) From {
            New VSDataGridViewItemDataSource With {.Code = "P", .Libelle = "Paris"},
            New VSDataGridViewItemDataSource With {.Code = "L", .Libelle = "Lyon"}}
        l_Vue.AddColumnComboBox("Site", "Site", eTextBoxColumnType.String, 100, False, l_Sites)
        l_Vue.AddColumn("Fin", "Fin", eTextBoxColumnType.Date, eDataGridViewTypeSaisie.Standard, 100, False)
        l_Vue.AddColumn("Actif", "Actif", eTextBoxColumnType.Boolean, eDataGridViewTypeSaisie.Standard, 60, False)
        l_Vue.Datasource = New DataView(l_Table)
        Montrer()

        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(0)
        l_Vue.BeginEdit(False)
        Dim l_Liste As VsDataGridViewComboBoxEditingControl = Assert.IsType(Of VsDataGridViewComboBoxEditingControl)(l_Vue.EditingControl)
        ' The cell's code P opens as its label, Paris.
        Assert.Equal("Paris", l_Liste.Text)
        ' Index 1 is Lyon; EndEdit writes its code L into the table.
        l_Liste.SelectedIndex = 1
        l_Vue.EndEdit()
        Assert.Equal("L", l_Table.Rows(0)("Site"))

        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(1)
        l_Vue.BeginEdit(False)
        Assert.IsType(Of VsDataGridViewDateTimeEditingControl)(l_Vue.EditingControl)

        ' Une case cochée, puis une date vide, s'ouvrent aussi en édition
        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(2)
        ' BeginEdit returns True when the cell enters edit mode. CancelEdit then leaves the stored
        ' True unchanged.
        Assert.True(l_Vue.BeginEdit(False))
        l_Vue.CancelEdit()
        Assert.Equal(True, l_Table.Rows(0)("Actif"))
        ' A DBNull date must still open its editor.
        l_Table.Rows(0)("Fin") = DBNull.Value
        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(1)
        Assert.True(l_Vue.BeginEdit(False))
    End Sub

    ' Colonne liste après une autre colonne : l'éditeur s'ouvre sur la valeur de sa propre cellule
    <Fact>
    Public Sub Vue_ColonneListe_EditeeApresUneAutreColonne()
        Dim l_Table As New DataTable("Postes")
        l_Table.Columns.Add("Nom", GetType(String))
        l_Table.Columns.Add("Site", GetType(String))
        l_Table.Rows.Add("Martin", "L")
        Dim l_Vue As New VSDataGridView With {.Dock = DockStyle.Fill, .ReadOnly = False}
        m_Form.Controls.Add(l_Vue)
        l_Vue.AddColumn("Nom", "Nom", eTextBoxColumnType.String, eDataGridViewTypeSaisie.Standard, 100, False)
        l_Vue.AddColumnComboBox("Site", "Site", eTextBoxColumnType.String, 100, False, New List(Of VSDataGridViewItemDataSource) From {
            New VSDataGridViewItemDataSource With {.Code = "P", .Libelle = "Paris"},
            New VSDataGridViewItemDataSource With {.Code = "L", .Libelle = "Lyon"}})
        l_Vue.Datasource = New DataView(l_Table)
        Montrer()

        ' The list column is edited right after the current cell is set; the editor shows Lyon,
        ' from this row's code L.
        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(1)
        l_Vue.BeginEdit(False)
        Assert.Equal("Lyon", l_Vue.EditingControl.Text)

        ' Grille sans source : une ligne ajoutée sans valeur s'ouvre en édition
        Dim l_Libre As New VSDataGridView With {.Dock = DockStyle.Fill, .ReadOnly = False}
        m_Form.Controls.Add(l_Libre)
        l_Libre.AddColumnComboBox("Site", "", eTextBoxColumnType.String, 100, False, New List(Of VSDataGridViewItemDataSource) From {
            New VSDataGridViewItemDataSource With {.Code = "P", .Libelle = "Paris"}})
        l_Libre.Rows.Add()
        ' Brought to the front, and messages pumped, so the second grid is laid out over the first
        ' before it is edited.
        l_Libre.BringToFront()
        Application.DoEvents()
        l_Libre.CurrentCell = l_Libre.Rows(0).Cells(0)
        ' A row with no value in an unbound list column still enters edit mode.
        Assert.True(l_Libre.BeginEdit(False))
    End Sub

    ' Grille éditée par programme : un clic droit sur la cellule courante ouvre le menu sans l'éditeur
    ' (qui écrirait sa valeur sur celle collée par le menu) ; le double clic ouvre l'éditeur, prêt à la frappe
    <Fact>
    Public Sub Vue_EditionAuDoubleClicSeulement()
        Dim l_Vue As VSDataGridView = Vue()
        l_Vue.RowSelectionChange(0)
        ' Column 4 is Compteur, made current while row 0 is selected.
        l_Vue.CurrentCell = l_Vue.Rows(0).Cells(4)
        Dim l_Cellule As Rectangle = l_Vue.GetCellDisplayRectangle(4, 0, False)
        ' A right click on the current cell must leave it out of edit mode.
        Cliquer(l_Vue, l_Cellule.X + 5, l_Cellule.Y + 5, True)
        Assert.False(l_Vue.IsCurrentCellInEditMode)

        ' lParam packed as in the header drag: Y in the high word, X in the low word.
        Dim l_Pos As Integer = ((l_Cellule.Y + 5) << 16) Or (l_Cellule.X + 5)
        ' The cursor is placed over the same point as the message coordinates.
        Cursor.Position = l_Vue.PointToScreen(New Point(l_Cellule.X + 5, l_Cellule.Y + 5))
        ' WM_LBUTTONDBLCLK followed by WM_LBUTTONUP. After them the editor must hold focus, so
        ' typing goes straight into it.
        Envoyer(l_Vue, &H203, 1, l_Pos)
        Envoyer(l_Vue, &H202, 0, l_Pos)
        Assert.True(l_Vue.EditingControl.ContainsFocus)
    End Sub

#End Region

End Class
