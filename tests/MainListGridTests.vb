Imports System.Windows.Forms
Imports CalreVo.Controls
Imports Xunit

' La liste des licences de la fenêtre principale : une VSDataGrid au produit joint par relation, dans une fenêtre
' montrée sous Xvfb, cliquée par ses messages de fenêtre comme la souris la clique.
Public Class MainListGridTests
    Implements IDisposable

    Private ReadOnly m_Form As New Form With {.ClientSize = New Size(400, 200)}
    Private m_Vue As DataView

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Form.Dispose()
    End Sub

    ' Produit (joint) puis NC, dans l'ordre de lecture des fichiers, lignes lues (non modifiées)
    Private Function Liste() As VSDataGrid
        Dim l_Donnees As New DataSet
        Dim l_Produits As DataTable = l_Donnees.Tables.Add("Produit")
        l_Produits.Columns.Add("Id", GetType(Integer))
        l_Produits.Columns.Add("Nom", GetType(String))
        l_Produits.Rows.Add(1, "Produit A")
        l_Produits.Rows.Add(2, "Ancienne version")
        Dim l_Licences As DataTable = l_Donnees.Tables.Add("Licence")
        l_Licences.Columns.Add("Produit", GetType(Integer))
        l_Licences.Columns.Add("NC", GetType(Integer))
        l_Licences.Rows.Add(1, 3)
        l_Licences.Rows.Add(1, 7)
        l_Licences.Rows.Add(2, 1)
        l_Donnees.Relations.Add("Produit_Licence", l_Produits.Columns("Id"), l_Licences.Columns("Produit"))
        l_Donnees.AcceptChanges()

        Dim l_Grille As New VSDataGrid With {.Dock = DockStyle.Fill, .ReadOnly = True, .RowHeadersVisible = False}
        Dim l_Style As New DataGridTableStyle With {.MappingName = "Licence", .ReadOnly = True, .RowHeadersVisible = False}
        l_Style.GridColumnStyles.AddRange({New VSDataGridJoinTextBoxColumn(0, "Produit_Licence", l_Produits.Columns("Nom")) With {.MappingName = "Produit", .Width = 150},
                                           New VSDataGridTextBoxColumn(1) With {.MappingName = "NC", .Width = 60}})
        l_Grille.TableStyles.Add(l_Style)
        m_Form.Controls.Add(l_Grille)
        m_Vue = New DataView(l_Licences)
        l_Grille.DataSource = m_Vue
        m_Form.Show()
        Application.DoEvents()
        Return l_Grille
    End Function

    ' Le double-clic ouvre la licence dans une fenêtre modale, qui prend le relâchement du second clic ; un clic simple
    ' ensuite sélectionne sa ligne sans rouvrir
    <Fact>
    Public Sub Clic_simple_apres_un_double_clic_selectionne_sans_rouvrir()
        Dim l_Grille As VSDataGrid = Liste()
        Dim l_Ouvertures As Integer
        AddHandler l_Grille.DoubleClick, Sub(s, e) l_Ouvertures += 1
        Dim l_Ligne0 As Rectangle = l_Grille.GetCellBounds(0, 1)
        Dim l_Ligne2 As Rectangle = l_Grille.GetCellBounds(2, 1)

        Cliquer(l_Grille, l_Ligne0.X + 5, l_Ligne0.Y + 3)
        Envoyer(l_Grille, &H203, 1, ((l_Ligne0.Y + 3) << 16) Or (l_Ligne0.X + 5))
        Cliquer(l_Grille, l_Ligne2.X + 5, l_Ligne2.Y + 3)

        Assert.Equal(1, l_Ouvertures)
        Assert.Equal(2, l_Grille.CurrentRowIndex)
    End Sub

    ' Après un clic sur l'en-tête NC, la colonne jointe peint le produit de chaque ligne à sa nouvelle place
    <Fact>
    Public Sub Tri_par_en_tete_le_produit_peint_suit_sa_ligne()
        Dim l_Grille As VSDataGrid = Liste()
        Dim l_Peint As New Dictionary(Of Integer, String)
        AddHandler CType(l_Grille.TableStyles(0).GridColumnStyles(0), VSDataGridTextBoxColumn).CellFormat, Sub(s, e) l_Peint(e.Row) = CStr(l_Grille.Item(e.Row, 0))
        Dim l_Entete As Rectangle = l_Grille.GetCellBounds(0, 1)

        Cliquer(l_Grille, l_Entete.X + 20, l_Entete.Y - 5)

        Assert.Equal(1, m_Vue(0)("NC"))
        Assert.Equal("Ancienne version", l_Peint(0))
    End Sub

End Class
