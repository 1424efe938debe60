''' <summary>
''' Custom row header cell that, besides the normal header, paints the values of a sorted set of
''' grid columns side by side inside the header and sizes itself to fit them. Columns are registered
''' with AddColumn under a Short order key. GetPreferredSize and Paint walk them in key order with
''' the same layout (start at 15 px, then advance by each width plus 3), so the two must be changed
''' together. Mouse moves set a hover flag that Paint turns into a gradient, and clicks pass
''' selection changes to the owning VSDataGridView. Paint raises the grid's OnCellHeaderFormating
''' once for the header itself and once per column, so handlers can recolor each part.
''' </summary>
Public Class VSDataGridViewRowHeaderCell
  Inherits System.Windows.Forms.DataGridViewRowHeaderCell

  ''' <summary>
  ''' The key is the left-to-right display order; the values are the columns whose cell values are
  ''' drawn inside the header.
  ''' </summary>
  Private _oListColumn As New SortedList(Of Short, VSDataGridViewColumn)
  ''' <summary>
  ''' True while the pointer hovers over this header; Paint reads it to use the gradient fill
  ''' instead of the selected or custom background.
  ''' </summary>
  Private _blnHighLight As Boolean = False

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByRef p_Clone As VSDataGridViewRowHeaderCell)
    MyBase.New()
    ' Assigns the same list instance, not a copy, so the clone and the source each see the other's
    ' AddColumn, RemoveHeaders and Dispose changes.
    _oListColumn = p_Clone.List
  End Sub

  Public Sub Dispose()
    ' Only empties the column list; headers cloned from this one share the list and lose their
    ' columns too.
    _oListColumn.Clear()
  End Sub

  Public ReadOnly Property VsDataGridView() As VSDataGridView
    Get
      ' Narrowing from the base DataGridView is implicit; every member used below needs the owning
      ' grid to be a VSDataGridView.
      Return Me.DataGridView
    End Get
  End Property

  Public ReadOnly Property OwningRow() As VSDataGridViewRow
    Get
      ' Hides the base property with the narrower row type, so Paint can check Selected, Index and
      ' Copied on a VSDataGridViewRow.
      Return MyBase.OwningRow
    End Get
  End Property

  Public ReadOnly Property Columns() As SortedList(Of Short, VSDataGridViewColumn)
    Get
      Return _oListColumn
    End Get
  End Property


  Protected Overrides Sub OnClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    MyBase.OnClick(e)

    ' Ctrl is tested first, so a Ctrl+Shift click toggles the row instead of extending a range.
    If My.Computer.Keyboard.CtrlKeyDown Then ' Toggle mode
      If Me.OwningRow.Selected Then
        Me.VsDataGridView.RowSelectionRemove(Me.OwningRow.Index)
      Else
        Me.VsDataGridView.RowSelectionAdd(Me.OwningRow.Index)
      End If
    ElseIf My.Computer.Keyboard.ShiftKeyDown Then ' Reset and range selection
      Me.VsDataGridView.RowSelectionRange(Me.OwningRow.Index, False)
    Else ' Reset
      Me.VsDataGridView.RowSelectionChange(Me.OwningRow.Index)
    End If
  End Sub

  Protected Overrides Sub OnDoubleClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    MyBase.OnDoubleClick(e)
  End Sub

  Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
    MyBase.OnMouseMove(e)
    ' RowIndex is -1 for a shared row, so only unshared rows are highlighted; the flag check
    ' avoids invalidating the row again while it is already highlighted.
    If Not _blnHighLight AndAlso Me.RowIndex > -1 Then
      _blnHighLight = True
      ' Repainting the row makes Paint draw the hover gradient.
      Me.VsDataGridView.InvalidateRow(Me.RowIndex)
    End If
  End Sub

  Protected Overrides Function MouseLeaveUnsharesRow(ByVal rowIndex As Integer) As Boolean
    ' Clears the hover flag when the pointer leaves; these overrides use the grid's unshare
    ' queries only as hooks and still return the base answer.
    _blnHighLight = False
    Return MyBase.MouseLeaveUnsharesRow(rowIndex)
  End Function

  Protected Overrides Function MouseMoveUnsharesRow(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) As Boolean
    _blnHighLight = False
    Return MyBase.MouseMoveUnsharesRow(e)
  End Function

  Protected Overrides Function MouseEnterUnsharesRow(ByVal rowIndex As Integer) As Boolean
    _blnHighLight = False
    Return MyBase.MouseEnterUnsharesRow(rowIndex)
  End Function

  Public ReadOnly Property List() As SortedList(Of Short, VSDataGridViewColumn)
    Get
      Return _oListColumn
    End Get
  End Property

  Public Overrides Function Clone() As Object
    Return New VSDataGridViewRowHeaderCell(Me)
  End Function

  Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, _
                                                ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
                                                ByVal rowIndex As Integer, _
                                                ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size
    ' Height always comes from the base; width is replaced only when columns exist. Example:
    ' columns 40 and 60 wide give 15 + 43 + 63 = 121.
    Dim p_Size As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
    Dim intLeft As Integer = 15
    If _oListColumn.Count > 0 Then
      For Each p_Col As VSDataGridViewColumn In _oListColumn.Values()
        intLeft += (p_Col.Width + 3)
      Next
      p_Size.Width = intLeft
    End If
    Return p_Size
  End Function

  Protected Overrides Function GetSize(ByVal rowIndex As Integer) As System.Drawing.Size
    Return MyBase.GetSize(rowIndex)
  End Function

  Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, _
                                ByVal clipBounds As System.Drawing.Rectangle, _
                                ByVal cellBounds As System.Drawing.Rectangle, _
                                ByVal rowIndex As Integer, _
                                ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
                                ByVal value As Object, _
                                ByVal formattedValue As Object, _
                                ByVal errorText As String, _
                                ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
                                ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
                                ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

    ' Working copy, so formatting handlers and the fills below affect only this paint and not the
    ' style the grid passed in.
    Dim p_CellStyle As New DataGridViewCellStyle(cellStyle)
    Dim intLeft As Integer
    Dim p_Rect As Rectangle

    If _blnHighLight Then
      Dim colorTo As Color = Color.FromArgb(227, 247, 255)   ' blanc moyen
      Dim colorFrom As Color = Color.FromArgb(183, 231, 251)     ' bleu clair
      ' An angle of 90 degrees runs the gradient top to bottom over the whole header.
      Using p_Linear As New Drawing2D.LinearGradientBrush(cellBounds, colorTo, colorFrom, 90.0F)
        graphics.FillRectangle(p_Linear, cellBounds)
      End Using
      ' Removing Background keeps the base Paint from painting over this fill; each custom fill
      ' below does the same.
      paintParts = paintParts And Not System.Windows.Forms.DataGridViewPaintParts.Background
    End If

    ' State highlighted
    If Me.OwningRow.Selected And Not _blnHighLight Then

      ' Selection gray is skipped while hovering, so the hover gradient takes precedence.
      p_CellStyle.BackColor = Color.Gray
      graphics.FillRectangle(Brushes.Gray, cellBounds)
      paintParts = paintParts And Not System.Windows.Forms.DataGridViewPaintParts.Background

    End If

    With Me.VsDataGridView
      ' Event to change color od cell
      Dim p_Cell As VsDataGridViewCell = Nothing
      ' Column index -1 and an empty value mark the event as being for the header itself; handlers
      ' may change p_CellStyle.
      Dim p_Arg As New VSDataGridViewCellFormatEventArg(p_Cell, -1, rowIndex, String.Empty, p_CellStyle, advancedBorderStyle, cellState)
      .OnCellHeaderFormating(p_Arg)

      ' Change color of cell
      If Not Me.OwningRow.Selected And Not _blnHighLight Then
        ' The fill is drawn only when a handler moved the back color away from the row default,
        ' and never over the selected or hover fill.
        If Not p_CellStyle.BackColor = Me.OwningRow.DefaultCellStyle.BackColor Then
          Dim p_Brush As New SolidBrush(p_CellStyle.BackColor)
          graphics.FillRectangle(p_Brush, cellBounds)
          paintParts = paintParts And Not System.Windows.Forms.DataGridViewPaintParts.Background
          p_Brush.Dispose()
        End If
      End If

      ' Draw normal forms
      MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, p_CellStyle, advancedBorderStyle, paintParts)

      ' Draw columns
      intLeft = 15
      ' Moving the rectangle 20 px up places the titles in the band just above this row.
      p_Rect = cellBounds
      p_Rect.Y -= 20
      If _oListColumn.Count > 0 Then
        Dim intIndex As Integer = 0
        Dim p_CellTemp As DataGridViewCellStyle
        ' Runs in order-key order; intLeft must advance exactly as in GetPreferredSize so the
        ' drawing matches the reserved width.
        For Each p_Col As VSDataGridViewColumn In _oListColumn.Values

          ' Avoid change
          p_CellTemp = New DataGridViewCellStyle(p_CellStyle)

          ' Event to change color od cell
          p_Cell = Nothing
          ' intIndex is the position in display order, not the grid column index; the value passed
          ' is this row's cell in that column.
          p_Arg = New VSDataGridViewCellFormatEventArg(p_Cell, intIndex, rowIndex, Me.DataGridView.Rows(rowIndex).Cells(p_Col.Index).Value, p_CellTemp, advancedBorderStyle, cellState)
          .OnCellHeaderFormating(p_Arg)

          ' Change color of cell
          If Not p_CellTemp.BackColor = p_CellStyle.BackColor Then
            Dim p_Brush As New SolidBrush(p_CellTemp.BackColor)
            Dim intWidth As Integer = p_Col.Width + 2
            ' Fix number out of bounds
            If (cellBounds.X + intLeft + 1 + p_Col.Width + 2) > cellBounds.Width Then
              ' Clamps the band to the header width. Example: X 0, width 100, intLeft 60, column
              ' 50 gives 0 + 60 + 1 + 52 = 113 > 100, so intWidth = 100 - 63 = 37 and the
              ' rectangle spans 61 to 100.
              intWidth = cellBounds.Width - (cellBounds.X + intLeft + 3)
            End If
            Dim p_Rec As New Rectangle(cellBounds.X + intLeft + 1, cellBounds.Y, intWidth + 2, cellBounds.Height)
            graphics.FillRectangle(p_Brush, p_Rec)
            p_Brush.Dispose()
          End If

          ' Cell
          Me.f_DrawCell(graphics, clipBounds, cellBounds, rowIndex, p_Col, intLeft, p_CellTemp)

          ' Top title
          If Me.VsDataGridView.FirstDisplayedScrollingRowIndex = Me.OwningRow.Index Then
            Me.f_DrawTitle(graphics, clipBounds, p_Rect, rowIndex, p_Col, intLeft)
          End If

          intLeft += (p_Col.Width + 3)
          intIndex += 1
        Next
      End If

      ' Top line
      If Me.VsDataGridView.FirstDisplayedScrollingRowIndex = Me.OwningRow.Index Then
        Me.f_DrawTitleTopLine(graphics, cellBounds)
      End If

      ' Draw copied
      If Me.OwningRow.Copied Then
        Using p_Pen As New Pen(Brushes.Blue, 2)
          graphics.DrawLine(p_Pen, New Point(cellBounds.Right - 2, cellBounds.Top), New Point(cellBounds.Right - 2, cellBounds.Bottom))
        End Using
      End If

    End With

  End Sub

  Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, _
                                                ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
                                                ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, _
                                                ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
    Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
  End Function

  Public Sub AddColumn(ByRef p_Col As VSDataGridViewColumn, ByVal p_Order As Short)
    ' SortedList.Add throws ArgumentException if the order key is already used, so each column
    ' needs a distinct key.
    _oListColumn.Add(p_Order, p_Col)
  End Sub

  Public Sub RemoveHeaders()
    _oListColumn.Clear()
  End Sub

  ''' <summary>
  ''' Draws a light gray separator at the column's left edge and then the cell value as text; any
  ''' exception is caught and ignored, so the remaining columns still paint.
  ''' </summary>
  Private Sub f_DrawCell(ByVal graphics As System.Drawing.Graphics, _
                         ByVal clipBounds As System.Drawing.Rectangle, _
                         ByVal cellBounds As System.Drawing.Rectangle, _
                         ByVal rowIndex As Integer, _
                         ByRef p_Col As VSDataGridViewColumn, _
                         ByVal p_Left As Integer, _
                         ByRef p_CellStyle As DataGridViewCellStyle)

    Dim p_Brush As New SolidBrush(p_CellStyle.ForeColor)

    Try
      Dim p_Size As SizeF
      Using p_Font As New Font("Ms Sans Serif", 8)
        p_Size = graphics.MeasureString(CStr(Me.DataGridView.Rows(rowIndex).Cells(p_Col.Index).Value), p_Font)
      End Using
      graphics.DrawLine(Pens.LightGray, New Point(cellBounds.X + p_Left, cellBounds.Y), New Point(cellBounds.X + p_Left, cellBounds.Bottom))
      ' Vertical centering uses the height measured with the fixed 8 pt font. Example: a 22 px
      ' cell with 13 px text adds (22 - 13) / 2 = 4.5 to Y, and CInt rounds it to the nearest
      ' integer, ties to even.
      graphics.DrawString(CStr(Me.DataGridView.Rows(rowIndex).Cells(p_Col.Index).Value), p_CellStyle.Font, p_Brush, New Point(cellBounds.X + p_Left, CInt(cellBounds.Y + (cellBounds.Height - p_Size.Height) / 2)))
    Catch ex As Exception

    Finally
      p_Brush.Dispose()
    End Try
  End Sub

  ''' <summary>
  ''' Centers the column name in the band from cellBounds.Y to cellBounds.Y + 20; when the grid has
  ''' groups, the band instead starts at Y - ColumnHeadersHeight + 50.
  ''' </summary>
  Private Sub f_DrawTitle(ByVal graphics As System.Drawing.Graphics, _
                          ByVal clipBounds As System.Drawing.Rectangle, _
                          ByVal cellBounds As System.Drawing.Rectangle, _
                          ByVal rowIndex As Integer, _
                          ByRef p_Col As VSDataGridViewColumn, _
                          ByVal p_Left As Integer)
    Dim intTop As Integer
    Try
      Using p_Font As New Font("Ms Sans Serif", 8)
      Dim p_Size As SizeF = graphics.MeasureString(p_Col.Name, p_Font)


      ' Example without groups, Y 80, text height 13: 80 - 100 = -20, then CInt((-20 - 13) / 2) =
      ' -16, so the top is 80 + 20 - 16 = 84, centered in 80 to 100.
      If Me.VsDataGridView.GroupExiste Then
        intTop = cellBounds.Y - Me.VsDataGridView.ColumnHeadersHeight + 50
      Else
        intTop = cellBounds.Y
      End If
      '' Top of title
      intTop -= (cellBounds.Y + 20)
      '' Center of title
      intTop = CInt((intTop - p_Size.Height) / 2)
      '' absolut top
      intTop = cellBounds.Y + 20 + intTop

      If Me.VsDataGridView.GroupExiste Then
        ' The separator spans the same band as the title.
        graphics.DrawLine(Pens.LightGray, New Point(cellBounds.X + p_Left, cellBounds.Y - Me.VsDataGridView.ColumnHeadersHeight + 50), New Point(cellBounds.X + p_Left, cellBounds.Y + 20))
      Else
        graphics.DrawLine(Pens.LightGray, New Point(cellBounds.X + p_Left, cellBounds.Y), New Point(cellBounds.X + p_Left, cellBounds.Y + 20))
      End If


      graphics.DrawString(p_Col.Name, p_Font, Brushes.Black, New Point(cellBounds.X + p_Left + 1, intTop))
      End Using
    Catch ex As Exception

    End Try

  End Sub

  Private Sub f_DrawTitleTopLine(ByVal graphics As System.Drawing.Graphics, _
                                 ByVal cellBounds As System.Drawing.Rectangle)
    ' With groups, draws a gray horizontal line across the header, ColumnHeadersHeight - 30 above
    ' the row top; without groups nothing is drawn.
    If Me.VsDataGridView.GroupExiste Then
      graphics.DrawLine(Pens.Gray, cellBounds.X, cellBounds.Y - Me.VsDataGridView.ColumnHeadersHeight + 30, cellBounds.Right, cellBounds.Y - Me.VsDataGridView.ColumnHeadersHeight + 30)
    End If
  End Sub

End Class
