Imports System.Drawing.Printing

Partial Public Class VSDataGridView

    ''' <summary>
    ''' The row at p_intRow, as Rows(p_intRow): Me(i)(j) is the cell of row i, column j.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal p_intRow As Integer) As VSDataGridViewRow
        Get
            Return Rows(p_intRow)
        End Get
    End Property

    ''' <summary>
    ''' Records a change of the row range selection and raises SelectionChanged, unless a
    ''' selection call is already running and will raise it at its end.
    ''' </summary>
    Private Sub SelectionRangeChange()
        _blnSelectionChange = True
        If Not _blnSelectionEncours Then OnSelectionChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Prints the grid from p_Location with the print helpers: headers, rows from _RowNumPrint on,
    ''' break sums when the BreakMappingName value changes, and the report sums after the last row.
    ''' A full page (p_flag_Page) stops at the bottom margin and asks for another page; a frame
    ''' stops after p_MaxLines rows (0 = no limit). p_Echelle scales the drawing.
    ''' </summary>
    Private Sub f_PrintGrid(ByVal e As PrintPageEventArgs, ByVal p_Location As Point, ByVal p_MaxLines As Integer, _
                            ByVal p_flag_Page As Boolean, ByVal p_Echelle As Single)
        Dim l_State As Drawing2D.GraphicsState
        Dim l_NbLines As Integer = 0
        Dim l_BreakColumn As VSDataGridViewColumn = Nothing
        Dim l_Value As Object
        Dim l_Row As DataGridViewRow

        e.HasMorePages = False
        If p_Echelle <= 0 Then p_Echelle = 1.0F

        _ePrint = e
        _flag_Printing = True
        GetDisplayIndexTable()
        l_State = e.Graphics.Save()
        Try
            e.Graphics.ScaleTransform(p_Echelle, p_Echelle)
            _PageBounds = New Rectangle(CInt(e.MarginBounds.X / p_Echelle), CInt(e.MarginBounds.Y / p_Echelle), _
                                        CInt(e.MarginBounds.Width / p_Echelle), CInt(e.MarginBounds.Height / p_Echelle))
            _LeftXPrint = CInt(p_Location.X / p_Echelle)
            _CurrentYPrint = CInt(p_Location.Y / p_Echelle)

            ' A new job starts with empty sums and no break value.
            If _RowNumPrint = 0 Then
                ReDim _ReportSum(MyBase.Columns.Count)
                ReDim _BreakSum(MyBase.Columns.Count)
                _BreakValue = Nothing
                _flag_Break_Detected = False
            End If

            If _BreakMappingName.Length > 0 Then l_BreakColumn = f_getColumnbyDatacolumnName(_BreakMappingName)

            f_PrintHeaders(p_flag_Page)

            While _RowNumPrint < MyBase.Rows.Count
                l_Row = MyBase.Rows(_RowNumPrint)
                If l_Row.IsNewRow Then
                    _RowNumPrint += 1
                    Continue While
                End If
                If p_MaxLines > 0 AndAlso l_NbLines >= p_MaxLines Then Exit While
                If p_flag_Page AndAlso l_NbLines > 0 AndAlso _CurrentYPrint + l_Row.Height > _PageBounds.Bottom Then
                    e.HasMorePages = True
                    Exit While
                End If

                If l_BreakColumn IsNot Nothing Then
                    l_Value = l_Row.Cells(l_BreakColumn.Index).Value
                    If _flag_Break_Detected AndAlso Not f_Tool_ColumnEqual(l_Value, _BreakValue) AndAlso _BreakSumPrinted Then
                        _BreakSumValue = _BreakValue
                        f_PrintBreakSum()
                    End If
                    _BreakValue = l_Value
                    _flag_Break_Detected = True
                End If

                f_PrintRow(l_Row, _RowNumPrint)
                _RowNumPrint += 1
                l_NbLines += 1
            End While

            If _RowNumPrint >= MyBase.Rows.Count Then
                If _flag_Break_Detected AndAlso _BreakSumPrinted Then
                    _BreakSumValue = _BreakValue
                    f_PrintBreakSum()
                End If
                If _ReportSumPrinted Then f_PrintReportSum()
                ' The job is over; the next print starts from the first row again.
                _RowNumPrint = 0
            End If
        Finally
            e.Graphics.Restore(l_State)
            _flag_Printing = False
        End Try
    End Sub

End Class
