' Shows a row of filter text boxes directly above a VSDataGrid, one for each
' VSDataGridTextBoxColumn of the grid's first table style, placed to line up with the columns.
' Setting DataGrid unhooks the old grid, then builds the boxes and hooks the grid's resize and
' column-move events. Each box hooks its column's width and location events. Typing or leaving a
' box rebuilds Filter by joining each box's own filter with AND, refreshes the grid columns and
' raises FilterChanged. Column moves reorder the box array so that index i keeps matching column
' i, and the width and location handlers then re-lay the boxes.
Option Explicit On

Imports System.Windows.Forms
Imports System.ComponentModel

Public Class VSDataGridFilterBar
	Inherits UserControl

	Private _DataGrid As VSDataGrid
	''' <summary>
	''' Indexed like GridColumnStyles. Entries for columns that are not VSDataGridTextBoxColumn stay
	''' Nothing.
	''' </summary>
	Private _TextBox() As VSFilterTextBox
	Private _Filter As String
	Private _SyntaxError As Boolean
	''' <summary>
	''' True while SetFilterText assigns text, so the Validated handler does not rebuild the filter.
	''' </summary>
	Private _SuspendUpdate As Boolean = False
	''' <summary>
	''' Set by a key release and cleared whenever the filter is rebuilt. Validated rebuilds only
	''' when this is True.
	''' </summary>
	Private _TextChanged As Boolean = False
	Private _KeySensitive As Boolean = False
	''' <summary>
	''' True only during OnEnabledChanged, so Refresh can skip rebuilding the boxes.
	''' </summary>
	Private _EnabledChanging As Boolean
	Private Const _ct_Indicateur_erreur As String = " (?)"

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		InitializeProperties()
	End Sub

	Private Sub InitializeProperties()
		Me.SetStyle(ControlStyles.DoubleBuffer _
		Or ControlStyles.UserPaint _
		Or ControlStyles.AllPaintingInWmPaint, True)
		Me.Height = 24
		' An empty array has upper bound -1, so every loop over the boxes runs zero times.
		ReDim _TextBox(-1)
		_Filter = ""
		_SyntaxError = False
	End Sub

	<DefaultValue(GetType(VSDataGrid), Nothing)> _
	Public Property DataGrid() As VSDataGrid
		Get
			Return _DataGrid
		End Get
		Set(ByVal Value As VSDataGrid)
			' The old grid's handlers are removed before switching, so a replaced grid no longer
			' moves or resizes this bar.
			If Not _DataGrid Is Nothing Then
				RemoveHandler _DataGrid.Resize, AddressOf f_OnDatagridResize
				RemoveHandler _DataGrid.ColumnMoved, AddressOf f_OnDataGridColumnMoved
				If _DataGrid.TableStyles.Count > 0 Then
					For Each l_Col As DataGridColumnStyle In _DataGrid.TableStyles(0).GridColumnStyles
						RemoveHandler l_Col.WidthChanged, AddressOf f_OnColumnWidthChanged
						If TypeOf l_Col Is VSDataGridTextBoxColumn Then RemoveHandler CType(l_Col, VSDataGridTextBoxColumn).LocationChanged, AddressOf f_OnColumnLocationChanged
					Next
				End If
			End If
			_DataGrid = Value
			If Value Is Nothing Then
				f_Clear()
			Else
				f_Init_Datagrid()
			End If
		End Set
	End Property

	Public ReadOnly Property Filter() As String
		Get
			Return _Filter
		End Get
	End Property

	Default Public ReadOnly Property FilterText(ByVal Index As Integer) As String
		Get
			' Returns "" for an index out of range or for a column that has no box.
			If Index >= 0 AndAlso Index <= _TextBox.GetUpperBound(0) AndAlso Not _TextBox(Index) Is Nothing Then
				Return _TextBox(Index).BoxText
			End If
			Return ""
		End Get
	End Property

	''' <summary>
	''' Sets the text without filtering and clears _TextChanged, so the grid keeps its current
	''' filter until BuildFilter is called.
	''' </summary>
	Public Sub SetFilterText(ByVal index As Integer, ByVal Text As String)
		If index >= 0 AndAlso index <= _TextBox.GetUpperBound(0) AndAlso Not _TextBox(index) Is Nothing Then
			_SuspendUpdate = True
			_TextBox(index).BoxText = Text
			_SuspendUpdate = False
			_TextChanged = False
		End If
	End Sub

 Public Sub BuildFilter()
		f_Filtrer()
	End Sub

	<DefaultValue(GetType(Color), "Gold")> _
	Public Property BtnBackColor() As Color
		Get
			Return btn_Raz.BackColor
		End Get
		Set(ByVal Value As Color)
			btn_Raz.BackColor = Value
		End Set
	End Property

	<DefaultValue(True)> _
	Public Property BtnVisible() As Boolean
		Get
			Return btn_Raz.Visible
		End Get
		Set(ByVal Value As Boolean)
			btn_Raz.Visible = Value
		End Set
	End Property

	<DefaultValue(False)> _
	Public Property KeySensitive() As Boolean
		Get
			Return _KeySensitive
		End Get
		Set(ByVal Value As Boolean)
			_KeySensitive = Value
		End Set
	End Property

	Public ReadOnly Property SyntaxError() As Boolean
		Get
			Return _SyntaxError
		End Get
	End Property

	Private Sub f_Clear()
		Dim i As Integer
		For i = 0 To _TextBox.GetUpperBound(0)
			' Nothing entries belong to columns without a box and are skipped.
			If _TextBox(i) Is Nothing Then GoTo NextBox
			RemoveHandler _TextBox(i).KeyUp, AddressOf f_OnTextBoxKeyUp
			RemoveHandler _TextBox(i).Validated, AddressOf f_OnTextBoxValidated
			Me.Controls.Remove(_TextBox(i))
			_TextBox(i).Dispose()
			_TextBox(i) = Nothing
NextBox:
		Next
		ReDim _TextBox(-1)
		_Filter = ""
		_SyntaxError = False
		_TextChanged = False
	End Sub

	Private Function f_Existe_colonne() As Boolean
		If _DataGrid Is Nothing Then Return False
		If _DataGrid.TableStyles.Count = 0 Then Return False
		Return _DataGrid.TableStyles(0).GridColumnStyles.Count > 0
	End Function

	Private Sub f_Init_Datagrid()

		' The bar is placed against the grid before any box exists. This needs _DataGrid to be
		' set.
		f_OnDatagridResize(Me, New System.EventArgs)

		f_Clear()
		If f_Existe_colonne() = False Then Exit Sub

		f_Init_Boxes()

	End Sub

	Private Sub f_Init_Boxes()
		Dim i, xpos As Integer
		Dim ts As DataGridTableStyle
		Dim cs As DataGridColumnStyle

		f_Clear()
		If f_Existe_colonne() = False Then Exit Sub

		ts = _DataGrid.TableStyles(0)
		' One slot per column, so box indexes match column indexes.
		ReDim _TextBox(ts.GridColumnStyles.Count - 1)

		xpos = 0
		For i = 0 To ts.GridColumnStyles.Count - 1
			cs = ts.GridColumnStyles(i)
			If TypeOf cs Is VSDataGridTextBoxColumn Then
				f_Add_Box(i, CType(cs, VSDataGridTextBoxColumn), xpos)
			End If
			' The widths of every column are added, including columns without a box, so later
			' boxes stay aligned.
			xpos += cs.Width
		Next

		_Filter = ""
		_SyntaxError = False
		_TextChanged = False

		' Removing before adding keeps a single subscription when the boxes are rebuilt again, for
		' example by Refresh.
		RemoveHandler _DataGrid.Resize, AddressOf f_OnDatagridResize
		RemoveHandler _DataGrid.ColumnMoved, AddressOf f_OnDataGridColumnMoved
		AddHandler _DataGrid.Resize, AddressOf f_OnDatagridResize
		AddHandler _DataGrid.ColumnMoved, AddressOf f_OnDataGridColumnMoved

	End Sub

	Private Sub f_Add_Box(ByVal p_idx As Integer, ByVal p_Column As VSDataGridTextBoxColumn, ByVal p_left As Integer)
		Me._TextBox(p_idx) = New VSFilterTextBox

		With _TextBox(p_idx)
			.ColumnName = p_Column.MappingName
			.ColumnType = p_Column.ColumnType
			' Each box is inset 2 pixels from the column's left edge and made 1 pixel narrower
			' than the column.
			.Left = p_left + 2
			.Top = 2
			.Width = p_Column.Width - 1
			.BoxWidth = .Width
			.Height = Me.Height
			.Autoscaling = False
			.Visible = p_Column.FilterVisible AndAlso p_Column.ValueVisible
			' This is an exact type test, so only that class, not subclasses, passes its relation
			' to the box.
			If p_Column.GetType Is GetType(VSDataGridJoinTextBoxColumn) Then
				Me._TextBox(p_idx).SetRelation(CType(p_Column, VSDataGridJoinTextBoxColumn).RelationName, _
					CType(p_Column, VSDataGridJoinTextBoxColumn).ParentField.ColumnName)
			End If
			AddHandler Me._TextBox(p_idx).KeyUp, AddressOf f_OnTextBoxKeyUp
			AddHandler Me._TextBox(p_idx).Validated, AddressOf f_OnTextBoxValidated
		End With

		Me.Controls.Add(_TextBox(p_idx))

		' Same remove-then-add pattern as for the grid, so repeated builds do not stack handlers.
		RemoveHandler p_Column.LocationChanged, AddressOf f_OnColumnLocationChanged
		RemoveHandler p_Column.WidthChanged, AddressOf f_OnColumnWidthChanged
		AddHandler p_Column.LocationChanged, AddressOf f_OnColumnLocationChanged
		AddHandler p_Column.WidthChanged, AddressOf f_OnColumnWidthChanged

	End Sub

	Private Function f_Validate(ByVal sender As Object) As Boolean
		Dim b As Boolean = False

		' Only string-column boxes are validated and return True. Because of this, KeySensitive
		' filtering as the user types applies to string columns only.
		If TypeOf sender Is VSFilterTextBox Then
			With CType(sender, VSFilterTextBox)
				If .ColumnType = eFilterTextBoxColumnType.String Then
					.Validate()
					b = True
				End If
			End With
		End If
		Return b
	End Function

	''' <summary>
	''' For example, boxes whose filters are F1 and F2 give "F1 AND F2". A box whose BuildFilter
	''' fails sets _SyntaxError, and the whole filter then becomes "". Boxes with empty text or an
	''' empty built filter add nothing.
	''' </summary>
	Private Sub f_Filtrer()
		Dim i As Integer
		Dim ts As DataGridTableStyle
		Dim cs As DataGridColumnStyle

		_Filter = ""
		_SyntaxError = False
		_TextChanged = False

		If f_Existe_colonne() = False Then Exit Sub

		ts = _DataGrid.TableStyles(0)

		For i = 0 To ts.GridColumnStyles.Count - 1

			cs = ts.GridColumnStyles(i)

			If TypeOf cs Is VSDataGridTextBoxColumn _
			AndAlso _TextBox(i).BoxText.Length > 0 Then
				If _TextBox(i).BuildFilter() Then
					If _TextBox(i).Filter.Length > 0 Then
						If _Filter.Length > 0 Then _Filter &= " AND "
						_Filter &= _TextBox(i).Filter
					End If
				Else
					_SyntaxError = True
				End If
			End If

		Next

		If _SyntaxError Then _Filter = ""

		' Columns are refreshed before FilterChanged, so handlers see the grid already redrawn.
		DataGrid.Refresh_Columns()

		RaiseEvent FilterChanged()

	End Sub

	Public Overrides Sub Refresh()
		MyBase.Refresh()
		' Mono refreshes a control whose Enabled changes (a modal window, even of another thread, disables its owner): the boxes stay.
		If _EnabledChanging Then Exit Sub
		' Rebuilding disposes the old boxes and resets Filter, so the typed filter texts are lost.
		f_Init_Boxes()
	End Sub

	Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
		_EnabledChanging = True
		' Finally resets the flag even if a handler throws, so later Refresh calls still rebuild.
		Try
			MyBase.OnEnabledChanged(e)
		Finally
			_EnabledChanging = False
		End Try
	End Sub

	Private Sub f_OnTextBoxKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		_TextChanged = True
		If _KeySensitive AndAlso f_Validate(sender) Then
			f_Filtrer()
		End If
	End Sub

	Private Sub f_OnTextBoxValidated(ByVal sender As Object, ByVal e As System.EventArgs)
		If _SuspendUpdate Then Exit Sub
		' Leaving a box rebuilds the filter only if a key was released since the last rebuild.
		If _TextChanged Then f_Filtrer()
	End Sub

	Private Sub f_OnDatagridResize(ByVal sender As Object, ByVal e As System.EventArgs)
		' The bar takes the grid's width and sits just above it, with the 20-pixel reset button at
		' its right edge.
		Me.Width = _DataGrid.Width
		Me.Height = 23
		Me.Top = _DataGrid.Top - Me.Height
		Me.Left = _DataGrid.Left
		btn_Raz.Width = 20
		btn_Raz.Height = 20
		btn_Raz.Top = 2
		btn_Raz.Left = Me.Width - 20

	End Sub

	''' <summary>
	''' Rebuilds the array with the moved box at its new index. For example, [A,B,C,D] with
	''' ColumnIndex 0 and NewIndex 2 gives [B,C,A,D]. With ColumnIndex 3 and NewIndex 1 it gives
	''' [A,D,B,C]. The boxes are then re-laid from the new column order.
	''' </summary>
	Public Sub f_OnDataGridColumnMoved(ByVal Sender As Object, ByVal e As VSGridColumnMovedEventArgs)
		Dim ColorArray() As VSFilterTextBox
		Dim i, j As Integer
		Dim ts As DataGridTableStyle

		j = -1
		If f_Existe_colonne() = False Then Exit Sub
		ts = _DataGrid.TableStyles(0)
		ReDim ColorArray(ts.GridColumnStyles.Count - 1)

		For i = 0 To _TextBox.GetUpperBound(0)
			If i = e.NewIndex AndAlso e.NewIndex < e.ColumnIndex Then
				j += 1
				ColorArray(j) = Me._TextBox(e.ColumnIndex)
			End If
			If i <> e.ColumnIndex Then
				j += 1
				ColorArray(j) = Me._TextBox(i)
			End If
			If i = e.NewIndex AndAlso e.ColumnIndex < e.NewIndex Then
				j += 1
				ColorArray(j) = Me._TextBox(e.ColumnIndex)
			End If
		Next
		Me._TextBox = ColorArray
		f_OnColumnWidthChanged(Me, New System.EventArgs)
	End Sub

	''' <summary>
	''' e.Left is the moved column's new left edge. Boxes to its left are placed by subtracting the
	''' widths going backwards, and boxes to its right by adding them. Sender.Width is late-bound,
	''' since this file does not set Option Strict.
	''' </summary>
	Public Sub f_OnColumnLocationChanged(ByVal Sender As Object, ByVal e As VSGridColumnMovedEventArgs)
		Dim i, xpos As Integer
		Dim Textbox As VSFilterTextBox
		Dim ts As DataGridTableStyle
		Dim cs As DataGridColumnStyle

		If f_Existe_colonne() = False Then Exit Sub
		ts = _DataGrid.TableStyles(0)

		With _TextBox(e.ColumnIndex)
			.Left = e.Left + 2
			.Width = CInt(Sender.Width - 1)
			.BoxWidth = .Width
		End With

		xpos = e.Left
		For i = e.ColumnIndex - 1 To 0 Step -1
			cs = ts.GridColumnStyles(i)
			xpos -= cs.Width
			If TypeOf cs Is VSDataGridTextBoxColumn Then
				Textbox = _TextBox(i)
				Textbox.Left = xpos + 2
				Textbox.Width = cs.Width - 1
				Textbox.BoxWidth = Textbox.Width
			End If
		Next

		xpos = CInt(e.Left + Sender.Width)

		For i = e.ColumnIndex + 1 To ts.GridColumnStyles.Count - 1
			cs = ts.GridColumnStyles(i)
			If TypeOf cs Is VSDataGridTextBoxColumn Then
				Textbox = _TextBox(i)
				Textbox.Left = xpos + 2
				Textbox.Width = cs.Width - 1
				Textbox.BoxWidth = Textbox.Width
			End If
			xpos += cs.Width
		Next

	End Sub

	Public Sub f_OnColumnWidthChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim i, xpos As Integer
		Dim ts As DataGridTableStyle
		Dim cs As DataGridColumnStyle

		Me.Width = _DataGrid.Width
		Me.Height = 23
		Me.Top = _DataGrid.Top - Me.Height
		Me.Left = _DataGrid.Left

		If f_Existe_colonne() = False Then Exit Sub

		ts = _DataGrid.TableStyles(0)

		' The start is the Left of the first VSDataGridTextBoxColumn less the widths before it.
		xpos = 0
		For i = 0 To ts.GridColumnStyles.Count - 1
			cs = ts.GridColumnStyles(i)
			If TypeOf cs Is VSDataGridTextBoxColumn Then
				' For example, if the first box column is at index 2 with Left 100, and the
				' earlier widths are 30 and 50, xpos becomes 20, the x of column 0.
				xpos = CType(cs, VSDataGridTextBoxColumn).Left - xpos
				Exit For
			End If
			xpos += cs.Width
		Next

		For i = 0 To ts.GridColumnStyles.Count - 1
			cs = ts.GridColumnStyles(i)

			If TypeOf cs Is VSDataGridTextBoxColumn Then
				With _TextBox(i)
					.Left = xpos + 2
					.Width = cs.Width - 1
					.BoxWidth = .Width
					.Height = Me.Height
				End With
			End If

			xpos += cs.Width
		Next

	End Sub

	Private Sub btn_Raz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn_Raz.Click
		Dim i As Integer

		' Clearing the texts and setting _TextChanged lets the next Validated rebuild from the
		' now-empty boxes.
		For i = 0 To _TextBox.GetUpperBound(0)
			If Not _TextBox(i) Is Nothing Then _TextBox(i).BoxText = ""
		Next
		_Filter = ""
		_SyntaxError = False
		_TextChanged = True
		DataGrid.Refresh_Columns()
		RaiseEvent FilterChanged()
	End Sub

	Public Event FilterChanged()

End Class
