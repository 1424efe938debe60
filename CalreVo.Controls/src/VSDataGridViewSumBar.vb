' A strip of read-only total boxes that sits under a VSDataGridView, with one box per grid column,
' each box lined up with its column and showing a count or sum of the grid's data. Assigning
' DataGridView subscribes to the grid's Calculate and Reseted events and builds the boxes through
' f_Init_Boxes. The bar then hooks scroll, width, display-order and data-change events, so that
' f_Positionne_TextBox realigns the boxes and Calculate refreshes the totals. Calculate resolves
' the grid's data source to a DataTable plus a row filter and runs one aggregate for each box
' whose Tag holds a column name. The _TextBox array is indexed by column Index, not by display
' order, so every handler looks boxes up by col.Index.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.Drawing.Imaging

Public Class VSDataGridViewSumBar

#Region "Private Declarations"
  ''' <summary>
  ''' The grid whose columns and data drive the boxes; it is set only through the DataGridView
  ''' property, so its handlers move with it.
  ''' </summary>
  Private _DataGridView As VSDataGridView
  ''' <summary>
  ''' One box per grid column, indexed by column Index; an empty array has upper bound -1, so every
  ''' loop over it runs zero times.
  ''' </summary>
  Private _TextBox() As VSTextBox
  Private _SyntaxError As Boolean
  Private _SuspendUpdate As Boolean = False
  ''' <summary>
  ''' True only while OnEnabledChanged runs, so that Refresh can skip rebuilding the boxes.
  ''' </summary>
  Private _EnabledChanging As Boolean
  Private _SumBackColor As Color
  Private _SumForeColor As Color
  Private _SumErrorColor As Color
  Private Const _ct_Indicateur_erreur As String = " (?)"
  ''' <summary>
  ''' Extra row-filter expression that Calculate joins with AND to the grid's own filter; blank or
  ''' whitespace means no extra condition.
  ''' </summary>
  Private _Filter As String
#End Region

#Region "Constructeur"
  Public Sub New()
    Me.InitializeComponent()
    Me.InitializeProperties()
  End Sub
  Private Sub InitializeProperties()
    ' Set correct style flags for optimized Owner Drawing
    Me.SetStyle(ControlStyles.UserPaint Or _
                      ControlStyles.AllPaintingInWmPaint Or _
                      ControlStyles.DoubleBuffer, True)
    ' Fixed height of 23 pixels; f_OnDatagridResize and f_OnColumnWidthChanged set the same value
    ' again.
    Me.Height = 23
    ' Starts empty so that GetUpperBound(0) returns -1, and SumText, f_Clear and Calculate do
    ' nothing before a grid is attached.
    ReDim _TextBox(-1)
    _SyntaxError = False
    _SumBackColor = Color.LemonChiffon
    _SumForeColor = Color.Black
    _SumErrorColor = Color.LightSalmon
  End Sub
#End Region

#Region "Propriétés"
  <DefaultValue(GetType(String), "")> _
  Public Property Filter() As String
    Get
      Return _Filter
    End Get
    Set(ByVal Value As String)
      _Filter = Value
    End Set
  End Property

  <DefaultValue(GetType(VSDataGridView), Nothing)> _
  Public Property DataGridView() As VSDataGridView
    Get
      Return _DataGridView
    End Get
    Set(ByVal value As VSDataGridView)
      ' Handlers are removed from the previous grid first, so a replaced grid stops driving this
      ' bar and setting the same grid twice does not subscribe twice.
      If (_DataGridView IsNot Nothing) Then
        RemoveHandler _DataGridView.Calculate, AddressOf f_Calculate
        RemoveHandler _DataGridView.Reseted, AddressOf f_DatagridReset
      End If
      _DataGridView = value
      If (_DataGridView IsNot Nothing) Then
        AddHandler _DataGridView.Calculate, AddressOf f_Calculate
        AddHandler _DataGridView.Reseted, AddressOf f_DatagridReset

        ' Gives the grid a back reference to this bar.
        _DataGridView.DataGridViewSumBar = Me
       End If
      ' Setting Nothing only clears the boxes; a real grid first sizes the bar to the grid, then
      ' rebuilds the boxes.
      If (value Is Nothing) Then
        f_Clear()
      Else
        f_Init_Datagrid()
      End If
    End Set
  End Property

  ' Donne la possibilité de stocker un texte libre dans le colonnes du sumbar.
  ' à mettre à jour avant le Recalculate...
  Public ReadOnly Property SumText(Index As Integer) As String
    Get
      ' Out-of-range indexes, including any index while no boxes exist, return an empty string
      ' instead of throwing.
      If (Index >= 0) And (Index <= _TextBox.GetUpperBound(0)) Then
        Return _TextBox(Index).BoxText
      Else
        Return ""
      End If
    End Get
  End Property

  Public Sub SetSumText(ByVal index As Integer, ByVal Text As String)
    ' Indexes outside the box array and slots without a box are ignored silently.
    If (index >= 0) And (index <= _TextBox.GetUpperBound(0)) Then
      If (_TextBox(index) IsNot Nothing) Then
        _SuspendUpdate = True
        _TextBox(index).BoxText = Text
        _SuspendUpdate = False
      End If
    End If
  End Sub

  <DefaultValue(GetType(Color), "LemonChiffon")> _
  Public Property SumBackColor() As Color
    Get
      Return _SumBackColor
    End Get
    Set(ByVal Value As Color)
      _SumBackColor = Value
    End Set
  End Property

  <DefaultValue(GetType(Color), "Black")> _
  Public Property SumForeColor() As Color
    Get
      Return _SumForeColor
    End Get
    Set(ByVal Value As Color)
      _SumForeColor = Value
 End Set
  End Property

  <DefaultValue(GetType(Color), "LightSalmon")> _
  Public Property SumErrorBackColor() As Color
    Get
      Return _SumErrorColor
    End Get
    Set(ByVal Value As Color)
      _SumErrorColor = Value
    End Set
  End Property

#End Region

#Region "Subs privés"
  Private Sub f_Clear()
    Dim i As Integer

    ' Efface les textbox si ils existent déjà
    For i = 0 To _TextBox.GetUpperBound(0)
      If (_TextBox(i) IsNot Nothing) Then
        Me.Controls.Remove(_TextBox(i))
        _TextBox(i).Dispose()
        _TextBox(i) = Nothing
      End If
    Next
    ReDim _TextBox(-1)
  End Sub

  ''' <summary>
  ''' True only when a grid is attached and has at least one column; every path that touches columns
  ''' or boxes checks this first.
  ''' </summary>
  Private Function f_Existe_colonne() As Boolean
    If _DataGridView Is Nothing Then Return False
    If _DataGridView.ColumnCount = 0 Then Return False
    Return _DataGridView.ColumnCount > 0
  End Function

  Private Sub f_Init_Datagrid()
    ' Sizes and places the bar under the grid before the boxes are rebuilt; it reads
    ' _DataGridView, so it runs only when a grid is set.
    f_OnDatagridResize(Me, New System.EventArgs())
    f_Clear()
    If Not f_Existe_colonne() Then Exit Sub

    f_Init_Boxes()
  End Sub

  ' ----------------------------------------------------------------------
  ' Création des boîtes de saisie des sommes sur base des colonnes du datagrid.
  ' ----------------------------------------------------------------------
  Private Sub f_Init_Boxes()
    Dim Idx As Integer
    Dim PosX As Integer

    ' Old boxes are removed and disposed first, so repeated calls from Refresh and Reseted do not
    ' stack boxes.
    f_Clear()
    If Not f_Existe_colonne() Then Exit Sub

    ' One slot per column; PosX accumulates column widths, so widths 80 and 120 put the first two
    ' boxes at Left 2 and 82.
    ReDim _TextBox(_DataGridView.ColumnCount - 1)
    PosX = 0
    For idx = 0 To _DataGridView.ColumnCount - 1
      f_Add_Box(idx, _DataGridView.Columns(idx), PosX)
      PosX = PosX + _DataGridView.Columns(idx).Width
    Next

    ' The cumulative positions above ignore row headers, frozen columns and scrolling;
    ' f_Positionne_TextBox then sets the real positions.
    f_Positionne_TextBox()
    ' Removing before adding keeps exactly one subscription, however many times the boxes are
    ' rebuilt.
    RemoveHandler _DataGridView.Resize, AddressOf f_OnDatagridResize
    RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf f_OnDataGridColumnMoved
    AddHandler _DataGridView.Resize, AddressOf f_OnDatagridResize
    AddHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf f_OnDataGridColumnMoved
  End Sub

  Private Sub f_Add_Box(ByVal p_idx As Integer, ByVal p_Column As VSDataGridViewColumn, ByVal p_left As Integer)
    _TextBox(p_idx) = New VSTextBox
    With _TextBox(p_idx)
      ' Tag holds the column's data property name only when the column shows a sum; Calculate
      ' skips boxes whose Tag is empty.
      .Tag = IIf(p_Column.SumVisible, p_Column.DataPropertyName, "")
      .Visible = p_Column.SumVisible
      .Left = p_left + 2
      .Top = 2
      .Width = p_Column.Width - 1
      .BoxWidth = .Width
      .Height = Me.Height
      .BoxRoBackColor = _SumBackColor
      .BoxRoForeColor = _SumForeColor
      .ReadOnly = True

      ' Positionnement de l'unité à gauche de la valeur
      If (p_Column.SumLeftText.Length > 0) Then
        .LeftUnit = p_Column.SumLeftText
      Else
        .LeftUnit = p_Column.LeftUnit
      End If

      ' Ajout de la valeur maximale à droite de l'unité de droite ( si spéifiée )
      '  2ème version / Modif 15/02/2011
      If (p_Column.MaxValue Is Nothing) Then
        If (p_Column.SumRightText.Length > 0) Then
          .RightUnit = p_Column.SumRightText
        Else
          .RightUnit = p_Column.RightUnit
        End If
      Else
        Select Case p_Column.ColumnType
          Case eTextBoxColumnType.IntTimeSpan, eTextBoxColumnType.MinTimeSpan
            .RightUnit = " / " + TimeSpan.FromMinutes(p_Column.MaxValue).ToString("hh':'mm")
          Case eTextBoxColumnType.Integer
            .RightUnit = " / " & p_Column.MaxValue.ToString
          Case Else
            .RightUnit = " / " & p_Column.MaxValue.ToString
        End Select
      End If
      .DecimalDigits = p_Column.DecimalDigits
      .ThousandsVisible = p_Column.ThousandsVisible
      .ZeroValue = eTextBoxZero.ZeroYes
      ' Both time-span column types map to the minutes box type, which is why Calculate turns
      ' TimeSpan sums into TotalMinutes.
      Select Case (p_Column.ColumnType)
        Case eTextBoxColumnType.Integer
          .BoxDataType = eTextBoxDataType.Integer
        Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.IntTimeSpan
          .BoxDataType = eTextBoxDataType.MinTimeSpan
        Case Else
          .BoxDataType = eTextBoxDataType.Decimal
      End Select
      ' Maps the column's StringAlignment to the box alignment: Far becomes Right, Center stays
      ' Center, anything else becomes Left.
      Select Case p_Column.TextAlignment
        Case StringAlignment.Center
          .TextAlign = HorizontalAlignment.Center
        Case StringAlignment.Far
          .TextAlign = HorizontalAlignment.Right
        Case Else
          .TextAlign = HorizontalAlignment.Left
      End Select
      ' Boxes show "0" until Calculate runs.
      .BoxText = "0"

    End With
    Me.Controls.Add(_TextBox(p_idx))

    ' MAJ 02/07/2012
    RemoveHandler _DataGridView.Scroll, AddressOf f_OnScroll
    ' These grid subscriptions are renewed for each box added; removing before each add leaves one
    ' handler per event.
    RemoveHandler _DataGridView.ColumnWidthChanged, AddressOf f_OnColumnWidthChanged
    RemoveHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf f_OnColumnWidthChanged
    RemoveHandler _DataGridView.DataModified, AddressOf f_DataModified
    AddHandler _DataGridView.Scroll, AddressOf f_OnScroll
    AddHandler _DataGridView.ColumnWidthChanged, AddressOf f_OnColumnWidthChanged
    AddHandler _DataGridView.ColumnDisplayIndexChanged, AddressOf f_OnColumnWidthChanged
    AddHandler _DataGridView.DataModified, AddressOf f_DataModified
  End Sub

  ''' <summary>
  ''' Refresh also rebuilds every box from the grid's columns, which resets their text to "0";
  ''' Calculate must run again to show totals.
  ''' </summary>
  Public Overrides Sub Refresh()
    MyBase.Refresh()
    ' Mono refreshes a control whose Enabled changes (a modal window disables its owner): the totals stay.
    If _EnabledChanging Then Exit Sub

    f_Init_Boxes()
  End Sub

  Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
    ' The flag is raised before the base call, so any Refresh set off by the change keeps the
    ' current boxes; Finally clears it even if a handler throws.
    _EnabledChanging = True
    Try
      MyBase.OnEnabledChanged(e)
    Finally
      _EnabledChanging = False
    End Try
  End Sub

  Private Sub f_Calculate(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Call Calculate()
  End Sub

  Private Sub f_DatagridReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
    f_Init_Boxes()
  End Sub

  Public Sub Calculate()
    Dim idx As Integer
    Dim Table As DataTable
    Dim View As DataView
    Dim Requete, RowFilter, TableName As String
    Dim _Value As Object
    Dim Row As DataRow

    TableName = ""
    RowFilter = ""
    If Not f_Existe_colonne() Then Exit Sub

    ' MODIF 04/12/2006 - Test sur le Row Filter du DataTable.DefaultView
    If (TypeOf _DataGridView.Datasource Is DataView) Then
      View = _DataGridView.Datasource
      Table = View.Table
      RowFilter = View.RowFilter
      If Not String.IsNullOrWhiteSpace(_Filter) Then
        ' Joining example: view filter "Actif = 1" and _Filter "Qte > 0" give "Actif = 1 AND Qte >
        ' 0"; an empty view filter gives just "Qte > 0".
        RowFilter &= IIf(RowFilter.Trim.Length > 0, " AND ", "") & _Filter
      End If

    ElseIf (TypeOf _DataGridView.Datasource Is DataTable) Then
      Table = _DataGridView.Datasource
      RowFilter = ""
      If Not String.IsNullOrWhiteSpace(_Filter) Then
        RowFilter &= IIf(RowFilter.Trim.Length > 0, " AND ", "") & _Filter
      End If

    ElseIf (TypeOf _DataGridView.Datasource Is DataSet) Then
      TableName = _DataGridView.DataMember
      If TableName.Length <= 0 Then Exit Sub
      Table = CType(_DataGridView.Datasource, DataSet).Tables(TableName)
      RowFilter = ""
      If Not String.IsNullOrWhiteSpace(_Filter) Then
        RowFilter &= IIf(RowFilter.Trim.Length > 0, " AND ", "") & _Filter
      End If

    Else
      Exit Sub
    End If

    ' Box index equals column index, so Columns(idx) is the column the box was built for.
    For idx = 0 To _TextBox.GetUpperBound(0)
      If (_TextBox(idx) Is Nothing) Then Continue For
      If Not String.IsNullOrEmpty(_TextBox(idx).Tag) Then
        Try
          Select Case _DataGridView.Columns(idx).ColumnType
            Case eTextBoxColumnType.String, eTextBoxColumnType.Text
              Requete = "COUNT([" & _TextBox(idx).Tag & "])"
              ' Text columns count non-blank values: the filter gains " AND LEN(TRIM([col])) >0",
              ' or just that condition when there is no filter.
              _Value = Table.Compute(Requete, RowFilter & IIf(Not RowFilter.Trim.Length <= 0, " AND", "") & " LEN(TRIM([" & _TextBox(idx).Tag & "])) >0")

            Case eTextBoxColumnType.Boolean
              'MAJ 04/10/2008
              Requete = "COUNT([" & _TextBox(idx).Tag & "])"
              ' Boolean columns count true values row by row. Select applies the filter, the
              ' column's position in the table comes from the Tag, and each row whose value casts
              ' to True adds one.
              _Value = Table.Select(RowFilter)
              Dim Tag As Integer
              Dim NbVrai As Integer
              Tag = Table.Columns.IndexOf(_TextBox(idx).Tag)
              NbVrai = 0
              For Each Row In _Value
                If (CType(Row.ItemArray(Tag), Boolean)) Then NbVrai = NbVrai + 1
              Next
              _Value = NbVrai

            Case Else
              ' Other column types use SUM; Compute returns DBNull when no row matches, which is
              ' shown as 0 below.
              Requete = "SUM([" & _TextBox(idx).Tag & "])"
              _Value = Table.Compute(Requete, RowFilter)

          End Select

          If Not IsDBNull(_Value) Then
            ' TimeSpan sums become minutes to match the MinTimeSpan box type, so 2h15 gives 135.
            If (_Value.GetType = GetType(TimeSpan)) Then
              _Value = CType(_Value, TimeSpan).TotalMinutes
            Else
              _Value = _Value
            End If
            _TextBox(idx).SetValue(_Value)
          Else
            _TextBox(idx).SetValue(0)
          End If

          ' Modif 13/02/2012
          If (_DataGridView.Columns(idx).MaxValue IsNot Nothing) AndAlso (_DataGridView.Columns(idx).MaxValue < _Value) Then
            _TextBox(idx).BoxRoBackColor = _SumErrorColor
          Else
            _TextBox(idx).BoxRoBackColor = _SumBackColor
          End If
          _TextBox(idx).Refresh()

        Catch ex As System.Exception
        End Try
      End If
    Next
  End Sub

  Public Function Value(ByVal p_IdxColumn As Integer) As Object
    ' Returns the box value for a column index, or 0 when the index is past the array or the slot
    ' is empty.
    If (_TextBox.Length > p_IdxColumn) AndAlso (_TextBox(p_IdxColumn) Is Nothing = False) Then
      Return _TextBox(p_IdxColumn).Value
    Else
      Return 0
    End If
  End Function

  ''' <summary>
  ''' Keeps the bar as wide as the grid and directly below its bottom edge.
  ''' </summary>
  Private Sub f_OnDatagridResize(ByVal sender As Object, ByVal e As System.EventArgs)
    Me.Width = _DataGridView.Width
    Me.Height = 23
    Me.Top = _DataGridView.Top + _DataGridView.Height
    Me.Left = _DataGridView.Left
  End Sub

  '  06/04/2011
  '  Modif pour tenir compte du changement de la visibilité des colonnes dans le tableau.
  Public Sub f_OnDataGridColumnMoved(ByVal Sender As Object, ByVal e As DataGridViewColumnEventArgs)
    Dim BoxIdx As Integer = -1
    Dim idx As Integer = 0

    If Not f_Existe_colonne() Then Exit Sub

    ' After a column moves, the boxes are realigned, the bar is resized and the totals are
    ' recomputed.
    f_Positionne_TextBox()
    f_OnColumnWidthChanged(Me, New EventArgs)
    Call Calculate()
  End Sub

  Public Sub f_OnColumnLocationChanged(ByVal Sender As Object, ByVal e As VSGridColumnMovedEventArgs)
    If Not f_Existe_colonne() Then Exit Sub
    f_Positionne_TextBox()
  End Sub

  ''' <summary>
  ''' Same placement as f_OnDatagridResize, followed by a realignment; it also runs on display-order
  ''' changes.
  ''' </summary>
  Public Sub f_OnColumnWidthChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Me.Width = _DataGridView.Width
    Me.Height = 23
    Me.Top = _DataGridView.Top + _DataGridView.Height
    Me.Left = _DataGridView.Left

    If Not f_Existe_colonne() Then Exit Sub

    f_Positionne_TextBox()
  End Sub

  ''' <summary>
  ''' Any data change reported by the grid recomputes all totals.
  ''' </summary>
  Private Sub f_DataModified(ByRef Sender As Object, ByRef e As System.EventArgs)
    Call Calculate()
  End Sub

  Public Sub f_OnScroll(ByVal Sender As Object, ByVal e As ScrollEventArgs)
    f_Positionne_TextBox()
  End Sub

  Private Sub f_Positionne_TextBox()
    Dim _PosX As Integer
    Dim _LastPosX As Integer
    Dim col As VSDataGridViewColumn

    ' Positions start after the row headers when they are shown.
    If (_DataGridView.RowHeadersVisible) Then
      _PosX = _DataGridView.RowHeadersWidth
    Else
      _PosX = 0
    End If
    ' Positionnement des colonnes gelées
    For Each col In _DataGridView.getColumnsByDisplayOrder()
      If (col.Visible AndAlso col.Frozen) AndAlso (_TextBox.Length > col.Index) Then
        If (_TextBox(col.Index) Is Nothing) Then Continue For

        _TextBox(col.Index).Left = _PosX
        _TextBox(col.Index).Width = _DataGridView.Columns(col.Index).Width - 1
        _TextBox(col.Index).BoxWidth = _TextBox(col.Index).Width - 1
        _PosX += _DataGridView.Columns(col.Index).Width
        _LastPosX = _PosX
      End If
    Next col

    ' Positionnement des colonnes non gelées
    For Each col In _DataGridView.getColumnsByDisplayOrder()
      If (_TextBox.Length > col.Index) Then
        If (_TextBox(col.Index) Is Nothing) Then Continue For
        ' A box is visible only when its column is both Visible and SumVisible.
        _TextBox(col.Index).Visible = col.Visible And col.SumVisible
        If (col.Visible AndAlso Not col.Frozen) Then
          ' Unfrozen boxes shift left by the scroll offset. With 40 px of row headers, one frozen
          ' column of 100 px and an offset of 30, the first unfrozen box goes to 140 - 30 = 110.
          ' Any box whose right edge is at or before 140 sits wholly under the frozen area and is
          ' hidden.
          _TextBox(col.Index).Left = _PosX - _DataGridView.HorizontalScrollingOffset
          _TextBox(col.Index).Width = _DataGridView.Columns(col.Index).Width - 1
          _TextBox(col.Index).BoxWidth = _TextBox(col.Index).Width - 1
          _PosX += _DataGridView.Columns(col.Index).Width
          If (_TextBox(col.Index).Right <= _LastPosX) Then
            _TextBox(col.Index).Visible = False
          End If
        End If
      End If
    Next col
    ' Invalidate(True) repaints the bar together with its child boxes.
    Me.Invalidate(True)
  End Sub
#End Region

End Class
