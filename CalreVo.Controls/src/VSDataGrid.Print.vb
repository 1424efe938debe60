Imports System.Drawing.Printing

Partial Public Class VSDataGrid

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
        Dim l_Value As String

        e.HasMorePages = False
        If p_Echelle <= 0 Then p_Echelle = 1.0F
        If Not f_Definir_Tables_Travail() Then Exit Sub

        _ePrint = e
        _flag_Printing = True
        l_State = e.Graphics.Save()
        Try
            e.Graphics.ScaleTransform(p_Echelle, p_Echelle)
            _PageBounds = New Rectangle(CInt(e.MarginBounds.X / p_Echelle), CInt(e.MarginBounds.Y / p_Echelle), _
                                        CInt(e.MarginBounds.Width / p_Echelle), CInt(e.MarginBounds.Height / p_Echelle))
            _LeftXPrint = CInt(p_Location.X / p_Echelle)
            _CurrentYPrint = CInt(p_Location.Y / p_Echelle)

            ' A new job starts with empty sums and no break value.
            If _RowNumPrint = 0 Then
                ReDim _ReportSum(_TableStyle.GridColumnStyles.Count)
                ReDim _BreakSum(_TableStyle.GridColumnStyles.Count)
                _BreakValue = ""
                _flag_Break_Detected = False
            End If

            f_PrintHeaders(p_flag_Page)

            While _RowNumPrint < _DataRows.Length
                If p_MaxLines > 0 AndAlso l_NbLines >= p_MaxLines Then Exit While
                If p_flag_Page AndAlso l_NbLines > 0 AndAlso _CurrentYPrint + Me.PreferredRowHeight > _PageBounds.Bottom Then
                    e.HasMorePages = True
                    Exit While
                End If

                If _flag_Break_Activated AndAlso _DataTable.Columns.Contains(_BreakMappingName) Then
                    l_Value = _DataRows(_RowNumPrint)(_BreakMappingName).ToString
                    If _flag_Break_Detected AndAlso l_Value <> _BreakValue AndAlso _BreakSumPrinted Then
                        _BreakSumValue = _BreakValue
                        f_PrintBreakSum()
                    End If
                    _BreakValue = l_Value
                    _flag_Break_Detected = True
                End If

                f_PrintRow(_DataRows(_RowNumPrint), _RowNumPrint)
                _RowNumPrint += 1
                l_NbLines += 1
            End While

            If _RowNumPrint >= _DataRows.Length Then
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
