' Fills a late-bound Excel worksheet with the grid's contents: optional title, subtitle and free
' title lines at the top, then a header row, the data rows, an optional sum row, borders and
' per-column number formats. The columns of the row-header cell are always written first, at sheet
' columns 1 upward; the remaining exportable columns follow in display order. m_StartRow is the
' row counter shared by every step: it grows with each block written above the header, and
' everything else (the group-label row, data rows, m_LastRow, the sum row) is positioned from it.
' GetDisplayIndexTable is called before any loop that reads _DisplayIndexTable.
Option Explicit On
Option Infer Off

Imports System.Globalization

Partial Public Class VSDataGridView
    Inherits DataGridView

#Region "Private"

#Region "Export To Excel"


    ''' <summary>
    ''' The sheet is typed Object, so every Range, Cells, Borders, Interior and Merge call is
    ''' resolved at run time. Excel constants are passed as raw numbers: 7 to 10 are the outer
    ''' edges, 11 and 12 the inside vertical and horizontal lines, -4138 a medium weight, -4108
    ''' center, -4152 right and -4131 left alignment.
    ''' </summary>
    Private Sub f_Excel_Sheet(ByVal p_ExcelSheet As Object)

        Dim m_Range As String
        Dim m_CurrentCell As Object
        Dim m_LastColumn As Integer


        Dim m_ColumnIndex As Integer
        Dim m_LastGroupColumn As Integer
        Dim m_CurrentGroupNum As String
        Dim m_LastRow As Integer
        Dim m_GroupeColumn As VSDatagridViewHeaderGroup
        Dim m_Color As Drawing.Color 'Color for Group
        ' Traced with a title, a subtitle and two title lines, m_StartRow goes 4, 5, 6, then 7 and
        ' 8, then 9. The lines land on rows 5 and 6, row 7 stays blank, group labels go on row 8
        ' and the header on row 9. With none of these, group labels go on row 3 and the header on
        ' row 4.
        Dim m_StartRow As Integer = 4
        Dim m_SeparateurDecimal As String = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim m_CellValue As Object
        Dim m_ValueType As Type
        ' Despite its name, m_DecimalSeparator holds the culture's group separator, while
        ' m_SeparateurDecimal holds the decimal separator. Both feed the NumberFormatLocal
        ' strings, which Excel reads in local notation.
        Dim m_DecimalSeparator As String = NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        Dim m_ColumnSpan As Integer
        Dim m_ValueStr As String
        Dim m_DateTime As Date
        Dim m_TimeSpan As TimeSpan
        Dim m_ColumnNum As Integer
        Dim m_CurrentColumn As VSDataGridViewColumn
        Dim m_j As Integer
        Dim m_i As Integer
        Dim m_ColumnCell As VSDataGridViewColumn
        Dim i As Integer
        ' With a comma group separator this gives "#,##0;-#,##0;0".
        Dim m_IntegerNumberFormat As String = "#" & m_DecimalSeparator & "##0;-#" & m_DecimalSeparator & "##0;0"


        GetDisplayIndexTable()

        ' This first count is used only to size the title and subtitle merges. It is replaced
        ' later by the number of columns actually exported.
        m_LastColumn = GetVisibleColumnsCount()


        If Not _Title.Equals("") Then
            m_StartRow += 1
            ' The title spans from column 2, not column 1, to m_LastColumn on row 1.
            p_ExcelSheet.Range(f_Excel_GetRangeText(1, 2, 1, m_LastColumn)).Merge
            m_CurrentCell = p_ExcelSheet.Cells(1, 2)
            m_CurrentCell.Value = _Title
            m_CurrentCell.Font.Bold = True
            m_CurrentCell.HorizontalAlignment = -4108  'Center Text


            Dim SsCellsTitre As Object
            SsCellsTitre = p_ExcelSheet.range(f_Excel_GetRangeText(1, 2, 1, m_LastColumn))

            'Bordures du Titre
            For k As Integer = 7 To 10
                ' Gives the four outer edges of the merged title a medium continuous border.
                SsCellsTitre.borders(k).linestyle = 1
                SsCellsTitre.borders(k).weight = -4138
            Next
        End If


        If Not _SubTitle.Equals("") Then
            p_ExcelSheet.Range(f_Excel_GetRangeText(3, 2, 3, m_LastColumn)).Merge
            m_CurrentCell = p_ExcelSheet.Cells(3, 2)
            m_CurrentCell.Value = _SubTitle
            m_CurrentCell.Font.Bold = True
            m_CurrentCell.HorizontalAlignment = -4108  'Center Text
            m_StartRow += 1
        End If

        Dim m_lblTitle As String


        For Each m_lblTitle In _lstTitleLine
            ' Each title line is written one row above the current m_StartRow, which is then
            ' advanced. The lines therefore stack downward from the first free row.
            m_CurrentCell = p_ExcelSheet.Cells(m_StartRow - 1, 2)
            m_CurrentCell.Value = m_lblTitle
            m_CurrentCell.Font.Bold = False
            m_StartRow += 1
        Next

        ' Leaves one blank row between the title lines and the group-label row.
        If _lstTitleLine.Count > 0 Then
            m_StartRow += 1
        End If

        ' The last data row: the header sits at m_StartRow and row i is written at m_StartRow + i
        ' + 1.
        m_LastRow = RowCount + m_StartRow


        m_ColumnIndex = 0
        ' Row-header columns take sheet columns 1..n and use the column Name, not HeaderText.
        For Each m_ColumnCell In RowTemplate.HeaderCell.Columns.Values

            If m_ColumnCell.ExportVisible() Then
                m_ColumnIndex += 1
                m_CurrentCell = p_ExcelSheet.Cells(m_StartRow, m_ColumnIndex)
                m_CurrentCell.value = m_ColumnCell.Name

            End If

        Next



        ' Remembered so that each data row can resume writing the other columns right after the
        ' row-header columns.
        m_LastGroupColumn = m_ColumnIndex


        ' Starts at -1 so the first grouped column always opens a new group. It is stored as text
        ' and compared through CDbl.
        m_CurrentGroupNum = CStr(-1)

        m_ColumnNum = 0
        m_Color = ColumnHeadersDefaultCellStyle.BackColor




        For m_j = 0 To Columns.Count - 1
            m_CurrentColumn = Columns(_DisplayIndexTable(m_j))

            If m_CurrentColumn.ExportVisible() Then
                If Not (RowTemplate.HeaderCell.Columns.ContainsValue(m_CurrentColumn)) Then

                    m_ColumnIndex += 1
                    m_CurrentCell = p_ExcelSheet.Cells(m_StartRow, m_ColumnIndex)
                    m_CurrentCell.value = m_CurrentColumn.HeaderText()

                    If (m_CurrentColumn.GetHeaderCell.Groupe() IsNot Nothing) Then

                        m_GroupeColumn = m_CurrentColumn.GetHeaderCell.Groupe
                        If (m_GroupeColumn.NumGroup() <> CDbl(m_CurrentGroupNum)) Then

                            m_CurrentGroupNum = CStr(m_GroupeColumn.NumGroup())
                            ' Example: a group first met at sheet column 5 with three visible
                            ' member columns merges columns 5 to 7 on the row above the header.
                            m_ColumnSpan = m_ColumnIndex
                            m_ColumnNum = m_ColumnSpan - 1


                            For m_i = 0 To m_GroupeColumn.ColumnsCount - 1
                                ' Member columns are counted by their header cell's Visible flag,
                                ' so the merge width follows that flag.
                                If DirectCast(m_GroupeColumn.getColumn(CShort(m_i)), DataGridViewHeaderCell).Visible Then
                                    m_ColumnNum += 1
                                End If
                            Next


                            ' A group label is written only when the group number changes.
                            ' Consecutive columns of the same group therefore share one merged
                            ' label.
                            p_ExcelSheet.range(f_Excel_GetRangeText(m_StartRow - 1, m_ColumnSpan, m_StartRow - 1, m_ColumnNum)).Merge
                            m_CurrentCell = p_ExcelSheet.Cells(m_StartRow - 1, m_ColumnSpan)
                            m_CurrentCell.Value = m_GroupeColumn.Libelle
                            m_CurrentCell.Font.Bold = False

                            Dim SsCellsGroupe As Object
                            SsCellsGroupe = p_ExcelSheet.range(f_Excel_GetRangeText(m_StartRow - 1, m_ColumnSpan, m_StartRow - 1, m_ColumnNum))

                            'Bordures du Groupe
                            For k As Integer = 7 To 10
                                SsCellsGroupe.borders(k).linestyle = 1
                                SsCellsGroupe.borders(k).weight = -4138
                            Next

                            'Couleur de l'interieur du groupe
                            SsCellsGroupe.Interior.color = RGB(m_Color.R, m_Color.G, m_Color.B)

                        End If

                    End If

                End If


            End If
        Next


        ' From here on, m_LastColumn is the count of exported columns, row-header columns
        ' included.
        m_LastColumn = m_ColumnIndex
        m_Range = f_Excel_GetRangeText(m_StartRow, 1, m_StartRow, m_LastColumn)
        m_CurrentCell = p_ExcelSheet.range(m_Range)
        m_Color = ColumnHeadersDefaultCellStyle.BackColor
        m_CurrentCell.Interior.color = RGB(m_Color.R, m_Color.G, m_Color.B)

        ' The header row is formatted as text so that header captions are not converted by Excel.
        m_CurrentCell.NumberFormat = "@"


        ' Runs to 11 so that the header also gets inside vertical lines between captions.
        For k As Integer = 7 To 11
            m_CurrentCell.borders(k).linestyle = 1
            m_CurrentCell.borders(k).weight = -4138
        Next


        For i = 0 To RowCount - 1

            m_ColumnIndex = 0
            For Each m_CurrentColumn In RowTemplate.HeaderCell.Columns.Values()

                If Not m_CurrentColumn.ExportVisible() Then Continue For
                m_ColumnIndex += 1
                ' Row-header values are read by the column's own Index and written as text, in the
                ' order of the Columns dictionary.
                m_CellValue = Me.Item(i)(m_CurrentColumn.Index()).Value
                p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).NumberFormat = "@"
                p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = m_CellValue

                ' Null values are replaced by DBNull before GetType, which avoids a null
                ' reference.
                m_ValueType = If(m_CellValue, DBNull.Value).GetType()
                If m_ValueType Is GetType(Date) Then
                    p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = String.Format(m_CellValue, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern)
                End If
            Next

            ' The other columns resume after the row-header block, whatever column the loop above
            ' stopped at.
            m_ColumnIndex = m_LastGroupColumn


            For m_i = 0 To Columns.Count - 1
                m_CurrentColumn = Columns(_DisplayIndexTable(m_i))

                If m_CurrentColumn.ExportVisible() Then
                    If Not (RowTemplate.HeaderCell.Columns.ContainsValue(m_CurrentColumn)) Then

                        m_ColumnIndex += 1
                        m_CellValue = Me.Item(i)(_DisplayIndexTable(m_i)).Value

                        If (TypeOf m_CurrentColumn Is VsDataGridViewTextBoxColumn) OrElse
                           (TypeOf m_CurrentColumn Is VsDataGridViewTreeViewColumn) OrElse
                            (TypeOf m_CurrentColumn Is VsDataGridViewComboBoxColumn) OrElse
                            (TypeOf m_CurrentColumn Is VsDataGridViewCheckBoxColumn) Then
                            'Aucun traitement spc
                            p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = m_CellValue
                        ElseIf (TypeOf m_CurrentColumn Is VsDataGridViewTextImageColumn) Then

                            ' For text-image columns the cell value is an integer index into the
                            ' column's List, and that item's text is exported.
                            p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = m_CurrentColumn.List.Item(CInt(m_CellValue)).ToString

                        ElseIf (TypeOf m_CurrentColumn Is VsDataGridViewDateTimeColumn) Then

                            ' The branch is chosen from the runtime type name of the value. Types
                            ' not listed keep their raw value.
                            Dim m_type As String = If(m_CellValue, DBNull.Value).GetType().FullName
                            Dim m_format As String

                            Select Case m_type

                                Case "System.Date"
                                    m_format = "dd'/'MM'/'yyyy"
                                    m_DateTime = CType(m_CellValue, Date)
                                    m_CellValue = m_DateTime.toString(m_format)

                                Case "System.DateTime"
                                    ' The slashes and colon are quoted, so the output uses them
                                    ' literally whatever the culture's date and time separators
                                    ' are.
                                    m_format = "dd'/'MM'/'yyyy HH'" & ":" & "'mm"
                                    m_DateTime = CType(m_CellValue, Date)
                                    m_CellValue = m_DateTime.toString(m_format)

                                Case "System.TimeSpan"
                                    ' Hours are counted in full, so 1500 minutes gives "25:00".
                                    m_TimeSpan = CType(m_CellValue, TimeSpan)
                                    m_CellValue = f_Format_Duration(m_TimeSpan)

                                Case "System.Int32", "System.Int64", "System.Int"

                                    ' Integers are treated as minutes: 90 becomes a 1:30 TimeSpan
                                    ' before being formatted.
                                    m_CellValue = f_Format_Duration(TimeSpan.FromMinutes(CType(m_CellValue, Integer)))

                            End Select

                            p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = m_CellValue

                        End If

                    End If
                End If
            Next

            ' Reports progress per row. With 4 rows it fires 0, 25, 50 and 75, so 100 is never
            ' reached here.
            f_Fire_StepEvent(CInt((i / RowCount) * 100), "")

        Next


        '*************** export sum bar ******************
        If _ExportSumValues Then

            ' The sum row is exported only when sum export is enabled and a sum bar exists.
            If _DataGridViewSumBar IsNot Nothing Then

                m_ColumnIndex = 0

                m_ColumnIndex = 0
                Dim m_format As String

                For m_i = 0 To Columns.Count - 1

                    m_CellValue = Nothing
                    m_ColumnCell = Columns(_DisplayIndexTable(m_i))
                    If m_ColumnCell.ExportVisible Then
                        m_ColumnIndex += 1
                        If m_ColumnCell.SumVisible Then
                            If Not (RowTemplate.HeaderCell.Columns.ContainsValue(m_ColumnCell)) Then


                                If m_ColumnCell.MaxValue IsNot Nothing Then
                                    ' When the column has a maximum, the text becomes "sum / max",
                                    ' for example "12 / 40".
                                    m_CellValue = _DataGridViewSumBar.Value(m_ColumnCell.Index) & " / " & m_ColumnCell.MaxValue
                                Else
                                    m_CellValue = _DataGridViewSumBar.Value(m_ColumnCell.Index)
                                End If

                                ' After the data loop, i equals RowCount (0 when there are no
                                ' rows), so the sum row lands at m_LastRow + 1.
                                p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).NumberFormat = "@"
                                p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = m_CellValue

                                If (TypeOf m_ColumnCell Is VsDataGridViewDateTimeColumn) AndAlso m_CellValue IsNot Nothing Then

                                    Select Case m_ColumnCell.ColumnType

                                        Case eTextBoxColumnType.Date
                                            m_format = "dd'/'MM'/'yyyy"
                                            m_DateTime = CType(m_CellValue, Date)
                                            m_CellValue = m_DateTime.toString(m_format)

                                        Case eTextBoxColumnType.DateTime
                                            m_format = "dd'/'MM'/'yyyy HH'" & ":" & "'mm"
                                            m_DateTime = CType(m_CellValue, Date)
                                            m_CellValue = m_DateTime.toString(m_format)

                                        Case eTextBoxColumnType.TimeSpan
                                            m_TimeSpan = CType(m_CellValue, TimeSpan)
                                            m_CellValue = f_Format_Duration(m_TimeSpan)

                                        Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.IntTimeSpan

                                            ' Minute-based sums are converted only when numeric,
                                            ' so a "sum / max" string is left as written.
                                            If IsNumeric(m_CellValue) Then
                                                m_CellValue = f_Format_Duration(TimeSpan.FromMinutes(CType(m_CellValue, Integer)))
                                            End If

                                    End Select

                                End If

                                p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).value = m_CellValue
                                ' Sum values are right-aligned.
                                p_ExcelSheet.Cells(m_StartRow + i + 1, m_ColumnIndex).HorizontalAlignment = -4152

                            End If

                        End If
                    End If
                Next

                ' The whole sum row gets the header background colour and the same medium edges
                ' and inside verticals.
                m_Range = f_Excel_GetRangeText(m_LastRow + 1, 1, m_LastRow + 1, m_LastColumn)
                m_CurrentCell = p_ExcelSheet.range(m_Range)
                m_Color = ColumnHeadersDefaultCellStyle.BackColor

                m_CurrentCell.Interior.color = RGB(m_Color.R, m_Color.G, m_Color.B)

                For k As Integer = 7 To 11
                    m_CurrentCell.borders(k).linestyle = 1
                    m_CurrentCell.borders(k).weight = -4138
                Next

            End If

        End If

        ' The data block runs from the row below the header to m_LastRow and gets medium outer
        ' edges.
        m_Range = f_Excel_GetRangeText(m_StartRow + 1, 1, m_LastRow, m_LastColumn)
        m_CurrentCell = p_ExcelSheet.range(m_Range)

        For k As Integer = 7 To 10
            m_CurrentCell.borders(k).linestyle = 1
            m_CurrentCell.borders(k).weight = -4138
        Next


        ' Inside lines are drawn only when the grid has a border style: thin verticals and
        ' hairline horizontals.
        If Me.BorderStyle <> DataGridViewCellBorderStyle.None Then
            m_CurrentCell.borders(11).linestyle = 1
            m_CurrentCell.borders(11).weight = 2

            m_CurrentCell.borders(12).linestyle = 1
            m_CurrentCell.borders(12).weight = 1
        End If


        m_ColumnIndex = 0

        For m_i = 0 To Columns.Count - 1
            m_CurrentColumn = Columns(_DisplayIndexTable(m_i))

            If m_CurrentColumn.ExportVisible Then

                m_ColumnIndex = m_ColumnIndex + 1
                If TypeOf (m_CurrentColumn) Is VSDataGridViewColumn Then

                    m_ColumnCell = CType(m_CurrentColumn, VSDataGridViewColumn)

                    m_Range = f_Excel_GetRangeText(m_StartRow + 1, m_ColumnIndex, m_LastRow, m_ColumnIndex)
                    m_CurrentCell = p_ExcelSheet.range(m_Range)

                    ' Number formats and alignment apply to the data rows only, one sheet column
                    ' at a time, in display order.
                    Select Case m_ColumnCell.ColumnType
                        Case eTextBoxColumnType.Integer
                            m_CurrentCell.NumberFormatlocal = m_IntegerNumberFormat
                        Case eTextBoxColumnType.Decimal
                            If m_ColumnCell.DecimalDigits > 0 Then
                                ' With "." as decimal and "," as group separator and 2 digits,
                                ' this gives "#,##0.00;-#,##0.00;0.00". With zero digits the
                                ' integer format is used.
                                Dim m_DecimalFormat As String = m_SeparateurDecimal & StrDup(m_ColumnCell.DecimalDigits, "0")
                                m_ValueStr = "#" & m_DecimalSeparator & "##0" & m_DecimalFormat & ";" & "-#" & m_DecimalSeparator & "##0" & m_DecimalFormat & ";0" & m_DecimalFormat
                                m_CurrentCell.NumberFormatlocal = m_ValueStr
                            Else
                                m_CurrentCell.NumberFormatlocal = m_IntegerNumberFormat
                            End If
                        Case eTextBoxColumnType.Date
                            ' Date columns are left-aligned, since their values were written as
                            ' text.
                            m_CurrentCell.HorizontalAlignment = -4131
                    End Select

                End If

                ' Autofit goes through row 1's cell, but EntireColumn sizes the whole sheet
                ' column, titles and sum row included.
                m_CurrentCell = p_ExcelSheet.Cells(1, m_ColumnIndex)
                m_CurrentCell.EntireColumn.AutoFit()

            End If

        Next

    End Sub

#End Region


#End Region

End Class
