' Draws a grid text column whose cell text is coloured by comparing it with the cells directly
' above and below in the same column. Paint stores the lowercased neighbour values and a clone of
' the fore brush it receives, then calls the base Paint. f_DrawCell reads those fields, so it
' relies on the last Paint call having been made for the same row. A whole-cell match with a
' neighbour is drawn in red. Otherwise the cell is drawn word by word, and words shared with a
' neighbour are drawn in green.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing


Public Class VSDataGridColorTextBoxColumn
	Inherits VSDataGridTextBoxColumn

	''' <summary>
	''' Lowercased text of the rows above and below, set by Paint. A neighbour is "" when the row
	''' has no row on that side.
	''' </summary>
	Dim _OverCellValue, _BelowCellValue As String
	''' <summary>
	''' Clone of the fore brush given to the last Paint. If e.ForeBrush has a different colour,
	''' f_DrawCell draws plain text and skips the highlighting.
	''' </summary>
	Dim _ForeBrush As Brush
	''' <summary>
	''' Owned brushes: red for a cell equal to a neighbour, green for a shared word. Both are
	''' released in Dispose.
	''' </summary>
	Dim _EqualBrush As Brush = New SolidBrush(Color.Red)
	Dim _WordBrush As Brush = New SolidBrush(Color.Green)

	Sub New(ByVal Table As Integer, ByVal Column As Integer)
		MyBase.New(Table, Column)
	End Sub

	Sub New(ByVal p_ColumnIndex As Integer)
		MyBase.New(p_ColumnIndex)
	End Sub

	Public Overloads Sub Dispose()
		If _ForeBrush Is Nothing = False Then _ForeBrush.Dispose()
		_EqualBrush.Dispose()
		_WordBrush.Dispose()
	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' The managed brushes are released only on an explicit dispose, before the base class
		' cleans up.
		If disposing Then Me.Dispose()
		MyBase.Dispose(disposing)
	End Sub

	Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backbrush As Brush, ByVal forebrush As Brush, ByVal alignToRight As Boolean)
		' The previous clone is released before it is replaced, so only one clone is alive between
		' Paint calls.
		If _ForeBrush Is Nothing = False Then _ForeBrush.Dispose()
		_ForeBrush = CType(forebrush.Clone(), Brush)
		If rowNum = 0 Then
			_OverCellValue = ""
		Else
			_OverCellValue = GetColumnValueAtRow(source, rowNum - 1).ToString.ToLower
		End If
		' The CType requires the owning grid to be a VSDataGrid. The last row gets no row below.
		If rowNum = CType(Me.DataGridTableStyle.DataGrid, VSDataGrid).f_Get_RowCount - 1 Then
			_BelowCellValue = ""
		Else
			_BelowCellValue = GetColumnValueAtRow(source, rowNum + 1).ToString.ToLower
		End If
		' The neighbour fields must be set before the base Paint runs.
		MyBase.Paint(g, bounds, source, rowNum, backbrush, forebrush, alignToRight)
	End Sub

	Friend Overrides Sub f_DrawCell(ByVal g As Graphics, ByVal e As VSFormatCellEventArgs, ByVal p_CellBounds As Rectangle, ByVal p_CellValue As Object)
		Dim i2 As Integer
		Dim pen1, pen2 As Pen
		Dim pi_str, pi_cell As String
		Dim pi_Words, pi_Tmps As String()
		Dim lst_AllTokens, lst_PreviousTokens As List(Of String)
		Dim selected As Boolean
		Dim deltaText As Single

		' The background is filled first, so a hidden or skipped value still leaves a cleared
		' cell.
		g.FillRectangle(e.BackBrush, p_CellBounds)
		If _ValueVisible Then
			If e.ValueVisible = False Then Exit Sub
			If _DBNullVisible AndAlso IsDBNull(p_CellValue) Then
				g.DrawString("<DBNull>", e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
				Exit Sub
			End If
			pi_str = p_CellValue.ToString
			' The pens exist only to read the colours of the two brushes. They are released on
			' both branches.
			pen1 = New Pen(e.ForeBrush)
			pen2 = New Pen(_ForeBrush)
			If pen1.Color.Equals(pen2.Color) = False Then
				pen1.Dispose()
				pen2.Dispose()
				g.DrawString(pi_str, e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
				Exit Sub
			End If
			pen1.Dispose()
			pen2.Dispose()
			' The comparison ignores case. For example, "Paris" under a neighbour "paris" is drawn
			' entirely in red.
			If String.Compare(pi_str, _BelowCellValue, True) = 0 OrElse _
					 String.Compare(pi_str, _OverCellValue, True) = 0 Then
				g.DrawString(pi_str, e.TextFont, _EqualBrush, p_CellBounds, _StringFormat)
				Exit Sub
			End If
			'quelque chose en commun dans cette case?
			lst_AllTokens = New List(Of String)
			lst_PreviousTokens = New List(Of String)
			selected = False
			' A space is put before each "-" so a hyphenated part becomes its own token and keeps
			' its dash. For example, "Jean-Paul Roy" gives "Jean", "-Paul", "Roy". Tokens of one
			' character or less after trimming are dropped.
			pi_Words = pi_str.Replace("-", " -").Split(CChar(" "))
			For Each s1 As String In pi_Words
				If s1.Trim.Length > 1 Then
					lst_AllTokens.Add(s1)
				End If
			Next
			' The neighbour values were already lowercased in Paint, which is why each cell token
			' is lowercased before Contains.
			pi_Tmps = _BelowCellValue.Replace("-", " -").Split(CChar(" "))
			For Each s1 As String In pi_Tmps
				If s1.Trim.Length > 1 Then
					lst_PreviousTokens.Add(s1)
				End If
			Next
			pi_Tmps = _OverCellValue.Replace("-", " -").Split(CChar(" "))
			For Each s1 As String In pi_Tmps
				If s1.Trim.Length > 1 Then
					lst_PreviousTokens.Add(s1)
				End If
			Next
			For Each s1 As String In lst_AllTokens
				If lst_PreviousTokens.Contains(s1.ToLower) Then
					selected = True
					Exit For
				End If
			Next
			If Not selected Then
				g.DrawString(pi_str, e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
				Exit Sub
			End If
			pi_cell = ""
			' Each piece is drawn at X plus the measured width of the previous piece. Pieces after
			' the first get back their leading space unless they start with "-". For "Jean -Paul",
			' "-Paul" is drawn at X + width("Jean").
			For i2 = 0 To pi_Words.Length - 1
				If i2 = 0 Then
					pi_cell = pi_Words(i2)
				Else
					deltaText = g.MeasureString(pi_cell, e.TextFont).Width
					' p_CellBounds is a ByVal structure, so moving X here does not affect the
					' caller.
					p_CellBounds.X += CInt(Math.Floor(deltaText))
					If pi_Words(i2).StartsWith("-") Then
						pi_cell = pi_Words(i2)
					Else
						pi_cell = " " & pi_Words(i2)
					End If
				End If
				' One-character words never turn green, because the neighbour list only holds
				' longer tokens.
				If lst_PreviousTokens.Contains(pi_Words(i2).ToLower) Then
					g.DrawString(pi_cell, e.TextFont, _WordBrush, p_CellBounds, _StringFormat)
				Else
					g.DrawString(pi_cell, e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
				End If
			Next
		End If
	End Sub

End Class
