Imports System.Windows.Forms
Imports CalreVo.Controls

''' <summary>
''' The plainest picker a VsCodeLibellePicker can be handed: one list of the codes and labels of
''' the table, filtered by FiltreGrille, and an OK button. Options and extra filters are ignored.
''' </summary>
Public Class frmPickerPlain
    Inherits Form
    Implements IfrmPickerCodeLib

    Private WithEvents lst As New ListBox
    Private WithEvents btnOK As New Button
    ''' <summary>
    ''' View over the named table, built by Formulaire_Configurer. After RowFilter its rows match
    ''' the list items one to one and in the same order, so Code_Choisi and Libelle_Choisi can read
    ''' a row using lst.SelectedIndex directly.
    ''' </summary>
    Private _dv As DataView

    Public Property FiltreGrille As String Implements IfrmPickerCodeLib.FiltreGrille
    Public Property ds_ListeCodes As DataSet Implements IfrmPickerCodeLib.ds_ListeCodes
    Public Property Nom_DataTable As String Implements IfrmPickerCodeLib.Nom_DataTable
    Public Property Nom_Colonne_Code As String Implements IfrmPickerCodeLib.Nom_Colonne_Code
    Public Property Nom_Colonne_Libelle As String Implements IfrmPickerCodeLib.Nom_Colonne_Libelle
    Public Property Code_Initial As String Implements IfrmPickerCodeLib.Code_Initial
    Public Property Options_Visible As Boolean Implements IfrmPickerCodeLib.Options_Visible

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        ' Manual placement makes the form open at the Location set through the interface rather
        ' than at a position Windows picks.
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(240, 180)
        lst.SetBounds(4, 4, 232, 140)
        btnOK.SetBounds(160, 150, 76, 24)
        btnOK.Text = "OK"
        Me.Controls.Add(lst)
        Me.Controls.Add(btnOK)
        ' Pressing Enter clicks OK, which sets DialogResult and so closes the modal dialog.
        Me.AcceptButton = btnOK
    End Sub

    Public Property Titre As String Implements IfrmPickerCodeLib.Titre
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Private and under another name, this member is reached only through
    ''' IfrmPickerCodeLib.Location and forwards to the form's own Location.
    ''' </summary>
    Private Property PickerLocation As Point Implements IfrmPickerCodeLib.Location
        Get
            Return Me.Location
        End Get
        Set(ByVal value As Point)
            Me.Location = value
        End Set
    End Property

    Public ReadOnly Property Code_Choisi As String() Implements IfrmPickerCodeLib.Code_Choisi
        Get
            ' With no selection the caller gets an empty array, not Nothing; otherwise a
            ' one-element array, since this list picks a single row.
            If lst.SelectedIndex < 0 Then Return New String() {}
            ' Reads the code column of the view row at the selected index. For example, if the
            ' filter leaves three rows and the second item is picked, this reads _dv(1).
            Return New String() {CStr(_dv(lst.SelectedIndex)(Nom_Colonne_Code))}
        End Get
    End Property

    Public ReadOnly Property Libelle_Choisi As String() Implements IfrmPickerCodeLib.Libelle_Choisi
        Get
            If lst.SelectedIndex < 0 Then Return New String() {}
            Return New String() {CStr(_dv(lst.SelectedIndex)(Nom_Colonne_Libelle))}
        End Get
    End Property

    Public Sub Ajoute_Option(ByVal Code As Integer, ByVal Label As String, ByVal Etat As Boolean, ByVal Filtre As String, ByVal RelationFiltreLier As String, ByVal ColonneLier As String, ByVal FiltreLier As String) Implements IfrmPickerCodeLib.Ajoute_Option
    End Sub

    Public Sub Ajoute_Filtre_Code_Libelle(ByVal iCode As Integer, ByVal Libelle As String, ByVal NomChampCodeFiltrage As String, ByVal NomChampLibFiltrage As String, ByVal LibChampCodeFiltrage As String, ByVal LibChampLibelleFiltrage As String, ByVal ValeurCodeDefaut As String, ByVal ValeurLibelleDefaut As String, ByVal FiltreOptionnel As String) Implements IfrmPickerCodeLib.Ajoute_Filtre_Code_Libelle
    End Sub

    Public Sub Formulaire_Configurer() Implements IfrmPickerCodeLib.Formulaire_Configurer
        ' Must run before Codes_Filtrer_Liste, which uses _dv. The table is looked up by name in
        ' ds_ListeCodes.
        _dv = New DataView(ds_ListeCodes.Tables(Nom_DataTable))
    End Sub

    Public Sub Codes_Filtrer_Liste() Implements IfrmPickerCodeLib.Codes_Filtrer_Liste
        ' Setting RowFilter refilters the view in place; an empty filter shows every row of the
        ' table.
        _dv.RowFilter = FiltreGrille
        lst.Items.Clear()
        For Each r As DataRowView In _dv
            ' Each item reads "code - label"; code 12 with label Paris gives "12 - Paris".
            lst.Items.Add(r(Nom_Colonne_Code) & " - " & r(Nom_Colonne_Libelle))
            ' Items.Clear has reset the selection, so only a row whose code equals Code_Initial
            ' gets selected. If several rows match, the last one wins because each match
            ' overwrites SelectedIndex.
            If CStr(r(Nom_Colonne_Code)) = Code_Initial Then lst.SelectedIndex = lst.Items.Count - 1
        Next
    End Sub

    ''' <summary>
    ''' Implements the interface's ShowDialog and calls Form.ShowDialog on the base class.
    ''' </summary>
    Public Function ShowPicker(ByVal owner As IWin32Window) As DialogResult Implements IfrmPickerCodeLib.ShowDialog
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Also handles a double-click on the list. Setting DialogResult on a modal form closes it, so
    ''' a double-click on empty space still returns OK, with empty choice arrays.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click, lst.DoubleClick
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
