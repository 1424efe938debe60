' Keeps a strip of per-column filter text boxes aligned above a VSDataGridView and merges their
' individual filters into one AND-joined expression that is handed to the grid. Assigning
' DataGridView unhooks any previous grid, docks the bar above the new one, creates one
' VSFilterTextBox per VSDataGridViewColumn and registers the bar as the grid's FilterBar. Grid
' resize, scroll, column-width and display-order events re-run the layout so boxes track their
' columns. Filtering runs through f_Filtrer, which is reached from BuildFilter, from a box's
' Validated event after typing, or on each key-up in string boxes when KeySensitive is on.
' f_Filtrer raises FilterChanged and then calls the grid's SetFilter.
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing

Public Class VSDataGridViewFilterBar
    Inherits System.Windows.Forms.UserControl

    Public Event FilterChanged()

    ''' <summary>
    ''' The grid this bar follows; the layout and filter routines dereference it without checking,
    ''' so they rely on it being set first.
    ''' </summary>
    Private _DataGridView As VSDataGridView
    ''' <summary>
    ''' Indexed by column Index so box i belongs to column i; slots for columns that are not
    ''' VSDataGridViewColumn stay Nothing, and an upper bound of -1 means no boxes.
    ''' </summary>
    Private _TextBox() As VSFilterTextBox
    ''' <summary>
    ''' Result of the last f_Filtrer run; it is empty when no box has text or when any box failed to
    ''' build its filter.
    ''' </summary>
    Private _Filter As String
    Private _SyntaxError As Boolean
    ''' <summary>
    ''' Raised only while SetFilterText writes a box, so that write is not treated as user input.
    ''' </summary>
    Private _SuspendUpdate As Boolean = False
    ''' <summary>
    ''' Set by key-up and by the reset button; Validated only re-filters when it is set, so focus
    ''' leaving an untouched box does not re-query the grid.
    ''' </summary>
    Private _TextChanged As Boolean = False
    Private _KeySensitive As Boolean = False

    Private Const _ct_Indicateur_erreur As String = " (?)"

#Region "Constructeur"
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        InitializeProperties()
    End Sub

#End Region

    Private Sub InitializeProperties()
        ' User painting with double buffering, which limits flicker while boxes are moved on
        ' scroll.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                     ControlStyles.UserPaint Or _
                     ControlStyles.DoubleBuffer, True)
        Me.Height = 24
        ' An empty array makes every loop up to GetUpperBound(0) run zero times before a grid is
        ' attached.
        ReDim _TextBox(-1)
        _Filter = ""
        _SyntaxError = False
    End Sub

    '*****************************************************************************************
    'Gestion des propriétés
    'Propriété DataGridView.
    Public Property DataGridView() As VSDataGridView
        Get
            Return _DataGridView
        End Get
        Set(ByVal Value As VSDataGridView)
            ' The old grid is detached first so its events stop driving this bar; its FilterBar is
            ' cleared only if it still points to this instance.
            If _DataGridView IsNot Nothing Then
                RemoveHandler _DataGridView.Resize, AddressOf Me.f_OnDatagridResize
                RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf Me.f_OnDataGridColumnMoved
                RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf Me.f_OnColumnWidthChanged
                RemoveHandler _DataGridView.Scroll, AddressOf f_OnScroll
                RemoveHandler _DataGridView.ColumnWidthChanged, AddressOf f_OnColumnWidthChanged
                If _DataGridView.FilterBar Is Me Then _DataGridView.FilterBar = Nothing
            End If
            _DataGridView = Value
            If Value Is Nothing Then
                f_Clear()
            Else
                f_Init_Datagrid()
            End If
        End Set
    End Property

    'propriété Filter
    ReadOnly Property Filter() As String
        Get
            Return _Filter
        End Get
    End Property

    Default ReadOnly Property FilterText(ByVal Index As Integer) As String
        Get
            ' An out-of-range index returns an empty string instead of throwing; for example, with
            ' 3 boxes, index 3 gives "".
            If Index >= 0 And Index <= _TextBox.GetUpperBound(0) Then
                Return _TextBox(Index).BoxText
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Sets text without filtering: the flag blocks the Validated path and _TextChanged is reset,
    ''' so the caller must call BuildFilter to apply it.
    ''' </summary>
    Public Sub SetFilterText(ByVal index As Integer, ByVal Text As String)
        If index >= 0 And index <= _TextBox.GetUpperBound(0) Then
            _SuspendUpdate = True
            _TextBox(index).BoxText = Text
            _SuspendUpdate = False
            _TextChanged = False
        End If
    End Sub

    Public Sub BuildFilter()
        f_Filtrer()
    End Sub

    Property BtnBackColor() As Color
        Get
            Return btn_Raz.BackColor
        End Get
        Set(ByVal Value As Color)
            btn_Raz.BackColor = Value
        End Set
    End Property

    Property BtnVisible() As Boolean
        Get
            Return btn_Raz.Visible
        End Get
        Set(ByVal Value As Boolean)
            btn_Raz.Visible = Value
        End Set
    End Property

    Property KeySensitive() As Boolean
        Get
            Return _KeySensitive
        End Get
        Set(ByVal Value As Boolean)
            _KeySensitive = Value
        End Set
    End Property

    ReadOnly Property SyntaxError() As Boolean
        Get
            Return _SyntaxError
        End Get
    End Property
    '
    '*****************************************************************************************

    '*****************************************************************************************
    'Gestion des TextBox
    '
    'Supprime tous les controls VSFilterTextBox.
    Private Sub f_Clear()
        Dim i As Integer
        For i = 0 To _TextBox.GetUpperBound(0)
            RemoveHandler _TextBox(i).KeyUp, AddressOf f_OnTextBoxKeyUp
            RemoveHandler _TextBox(i).Validated, AddressOf f_OnTextBoxValidated
            Me.Controls.Remove(_TextBox(i))
            _TextBox(i).Dispose()
            _TextBox(i) = Nothing
        Next
        ReDim _TextBox(-1)
        _Filter = ""
        _SyntaxError = False
        _TextChanged = False
    End Sub

    'Indique s'il y a des colonnes dans le datagrid.
    Private Function f_Existe_colonne() As Boolean
        f_Existe_colonne = _DataGridView.Columns.Count > 0
    End Function

    'Effectue toutes les opérations nécessaires pour positionner la Filterbar
    'par rapport à un datagrid.
    Private Sub f_Init_Datagrid()
        ' Geometry is set before clearing; a grid with zero columns leaves the bar empty and not
        ' registered as the grid's FilterBar.
        f_OnDatagridResize(Me, New EventArgs)
        f_Clear()
        If Not f_Existe_colonne() Then Exit Sub

        f_Init_Boxes()
        _DataGridView.FilterBar = Me
    End Sub

    'Créé la liste des objets VSFilterTextBox pour chaque colonne du 
    'datagrid associé.
    Private Sub f_Init_Boxes()
        Dim i As Integer, cur_left As Integer

        f_Clear()
        If Not f_Existe_colonne() Then
            Exit Sub
        End If

        ' Sized to Columns.Count so each box index equals its column Index.
        ReDim _TextBox(_DataGridView.Columns.Count - 1)
        cur_left = 0
        For i = 0 To _DataGridView.Columns.Count - 1
            If TypeOf _DataGridView.Columns(i) Is VSDataGridViewColumn Then
                ' Initial left comes from summing widths in index order; f_Positionne_TextBox then
                ' corrects it for display order, frozen columns and row headers.
                f_Add_Box(i, _DataGridView.Columns(i), cur_left - _DataGridView.HorizontalScrollingOffset)
            End If
            ' Width is added even for skipped columns so later boxes still line up with their
            ' columns.
            cur_left += _DataGridView.Columns(i).Width
        Next
        f_Positionne_TextBox()

        _Filter = ""
        _SyntaxError = False
        _TextChanged = False
        ' Removing before adding leaves exactly one subscription when Refresh rebuilds the boxes.
        RemoveHandler _DataGridView.Resize, AddressOf Me.f_OnDatagridResize
        RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf Me.f_OnDataGridColumnMoved
        RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf Me.f_OnColumnWidthChanged
        AddHandler _DataGridView.Resize, AddressOf Me.f_OnDatagridResize
        AddHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf Me.f_OnDataGridColumnMoved
        AddHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf Me.f_OnColumnWidthChanged
    End Sub

    'Créé l'objet VSFilterTextBox pour la colonne spécifiée.
    Private Sub f_Add_Box(ByVal p_idx As Integer, ByVal p_Column As VSDataGridViewColumn, ByVal p_left As Integer)
        _TextBox(p_idx) = New VSFilterTextBox

        With _TextBox(p_idx)
            .ColumnName = p_Column.DataPropertyName
            .ColumnType = p_Column.ColumnType
            ' The 2-pixel offset and the width one pixel short of the column leave a visible gap
            ' between neighbouring boxes.
            .Left = p_left + 2
            .Top = 2
            .Width = p_Column.Width - 1
            .Height = Me.Height
            .BoxWidth = .Width
            If p_Column.RelationActive Then .SetRelation(p_Column.RelationName, p_Column.ColumnRelationName)

        End With
        AddHandler _TextBox(p_idx).KeyUp, AddressOf Me.f_OnTextBoxKeyUp
        AddHandler _TextBox(p_idx).Validated, AddressOf Me.f_OnTextBoxValidated
        Me.Controls.Add(_TextBox(p_idx))

        ' The same remove-then-add pattern runs for every box, so these grid handlers stay
        ' registered once no matter how many boxes exist.
        RemoveHandler _DataGridView.Scroll, AddressOf f_OnScroll
        RemoveHandler _DataGridView.ColumnWidthChanged, AddressOf f_OnColumnWidthChanged
        RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf f_OnColumnWidthChanged
        AddHandler _DataGridView.Scroll, AddressOf f_OnScroll
        AddHandler _DataGridView.ColumnWidthChanged, AddressOf f_OnColumnWidthChanged
        AddHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf f_OnColumnWidthChanged
    End Sub
    '
    '*****************************************************************************************

    '*****************************************************************************************
    'Gestion du filtre
    Private Function f_Validate(ByVal sender As Object) As Boolean
        Dim vsFTB As VSFilterTextBox
        Dim Result As Boolean = False
        If TypeOf sender Is VSFilterTextBox Then
            vsFTB = CType(sender, VSFilterTextBox)
            ' Only string-column boxes filter on key-up, and only they return True; other types
            ' wait for Validated or BuildFilter.
            If vsFTB.ColumnType = eFilterTextBoxColumnType.String Then
                vsFTB.Validate()
                Result = True
            End If
        End If

        Return Result
    End Function

    Private Sub f_Filtrer()
        Dim i As Integer
        Dim FT As Boolean

        ' State is reset before the rebuild, so a run that exits early or fails leaves an empty
        ' filter.
        _Filter = ""
        _SyntaxError = False
        _TextChanged = False
        If Not f_Existe_colonne() Then Exit Sub
        For i = 0 To _DataGridView.Columns.Count - 1
            ' Empty boxes are skipped; BuildFilter returning False marks a syntax error for that
            ' box.
            If TypeOf _DataGridView.Columns(i) Is VSDataGridViewColumn AndAlso _TextBox(i).BoxText.Length > 0 Then
                FT = _TextBox(i).BuildFilter()
                If FT Then
                    If _TextBox(i).Filter.Length > 0 Then
                        ' Boxes yielding "A = 1" and "B LIKE 'x%'" combine to "A = 1 AND B LIKE
                        ' 'x%'".
                        If _Filter.Length > 0 Then _Filter += " AND "
                        _Filter += _TextBox(i).Filter
                    End If
                Else
                    _SyntaxError = True
                End If
            End If
        Next
        ' One bad box cancels the whole filter, so the grid receives an empty string while
        ' SyntaxError reads True.
        If _SyntaxError Then _Filter = ""
        ' Handlers already see the new Filter and SyntaxError, before the grid receives the
        ' filter.
        RaiseEvent FilterChanged()
        _DataGridView.SetFilter(Filter)
    End Sub

    Public Overrides Sub Refresh()
        MyBase.Refresh()
        ' Disposes and recreates every box and resets _Filter, but does not push the empty filter
        ' to the grid.
        f_Init_Boxes()
    End Sub

#Region "Gestion des evènements"
    Private Sub f_OnTextBoxKeyUp(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Any key, including navigation keys, marks the text as changed.
        _TextChanged = True
        If _KeySensitive Then
            If f_Validate(sender) Then
                f_Filtrer()
            End If
        End If
    End Sub

    Private Sub f_OnTextBoxValidated(ByVal sender As Object, _
                                        ByVal e As System.EventArgs)

        If Not _SuspendUpdate AndAlso _TextChanged Then
            f_Filtrer()
        End If
    End Sub

    Private Sub f_OnDatagridResize(ByVal sender As Object, _
                                    ByVal e As System.EventArgs)
        ' Same width as the grid and directly above it; the height of 23 replaces the 24 set at
        ' construction, and the reset button is pinned to the rightmost 20 pixels.
        Me.Width = _DataGridView.Width
        Me.Height = 23
        Me.Top = _DataGridView.Top - Me.Height
        Me.Left = _DataGridView.Left
        btn_Raz.Width = 20
        btn_Raz.Height = 20
        btn_Raz.Top = 2
        btn_Raz.Left = Me.Width - 20
    End Sub

    Public Sub f_OnDataGridColumnMoved(ByVal Sender As Object, _
                                  ByVal e As DataGridViewColumnEventArgs)
    End Sub


    Public Sub f_OnScroll(ByVal Sender As Object, _
                            ByVal e As ScrollEventArgs)
        f_Positionne_TextBox()
    End Sub

    ''' <summary>
    ''' Two passes in display order: frozen visible columns are placed first after the row headers
    ''' and ignore scrolling, then scrollable columns continue from there shifted left by
    ''' HorizontalScrollingOffset. Example: row headers 40 wide, one frozen column 100 wide, offset
    ''' 30; the frozen box goes to 40, cur_left becomes 140 and the next scrollable box goes to 110.
    ''' </summary>
    Private Sub f_Positionne_TextBox()
        Dim First_Col_Left As Integer
        Dim cur_left As Integer = 0, frozen_width As Integer = 0
        Dim cur_col As VSDataGridViewColumn

        If _DataGridView.RowHeadersVisible Then cur_left += _DataGridView.RowHeadersWidth

        '**Repositionnement des textbox des colonnes fixes.
        For Each cur_col In _DataGridView.getColumnsByDisplayOrder
            If (cur_col.Visible AndAlso cur_col.Frozen) Then
                _TextBox(cur_col.Index).Left = cur_left
                _TextBox(cur_col.Index).Width = _DataGridView.Columns(cur_col.Index).Width - 1
                _TextBox(cur_col.Index).BoxWidth = _TextBox(cur_col.Index).Width
                cur_left += _DataGridView.Columns(cur_col.Index).Width
                First_Col_Left = (cur_left)
            End If
        Next

        '**Repositionnement des textbox des colonnes scrollables.
        For Each cur_col In _DataGridView.getColumnsByDisplayOrder
            ' A hidden column hides its box; for visible scrollable columns this is overridden
            ' below when the box slides under the frozen area.
            _TextBox(cur_col.Index).Visible = cur_col.Visible
            If (cur_col.Visible AndAlso cur_col.Frozen = False) Then
                _TextBox(cur_col.Index).Left = cur_left - _DataGridView.HorizontalScrollingOffset
                _TextBox(cur_col.Index).Width = _DataGridView.Columns(cur_col.Index).Width - 1
                _TextBox(cur_col.Index).BoxWidth = _TextBox(cur_col.Index).Width
                cur_left += _DataGridView.Columns(cur_col.Index).Width
                ' First_Col_Left is the right edge of the frozen area (0 with no frozen columns),
                ' so a box is hidden only when it is entirely behind it.
                If _TextBox(cur_col.Index).Right <= First_Col_Left Then _TextBox(cur_col.Index).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Also subscribed to ColumnDisplayIndexChanged, so a column reorder re-lays the boxes as well
    ''' as a width change.
    ''' </summary>
    Public Sub f_OnColumnWidthChanged(ByVal Sender As Object, _
                                        ByVal e As DataGridViewColumnEventArgs)
        Me.Width = _DataGridView.Width
        Me.Height = 23
        Me.Top = _DataGridView.Top - Me.Height
        Me.Left = _DataGridView.Left
        If Not f_Existe_colonne() Then Exit Sub
        f_Positionne_TextBox()
    End Sub

#End Region

#Region "Manipulations externes"
    ''' <summary>
    ''' Empties every box and pushes an empty filter to the grid directly, without calling
    ''' f_Filtrer; _TextChanged is left True, so the next Validated on a box runs a fresh filter.
    ''' </summary>
    Private Sub btn_Raz_Click(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) _
                                    Handles btn_Raz.Click
        Dim i As Integer
        For i = 0 To _TextBox.GetUpperBound(0)
            _TextBox(i).BoxText = ""
        Next
        _Filter = ""
        _SyntaxError = False
        _TextChanged = True
        RaiseEvent FilterChanged()
        If _DataGridView IsNot Nothing Then _DataGridView.SetFilter(Filter)
    End Sub
#End Region
End Class
