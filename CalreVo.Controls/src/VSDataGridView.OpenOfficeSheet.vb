' Fills an OpenOffice Calc sheet, through late-bound UNO calls, with this grid's exported columns
' and rows. It writes a centred title and optional subtitle, then any extra title lines, then the
' header row. Next it sets a number format on each exported column and writes the cell values row
' by row, raising a progress event every 100 rows. Last come an optional sum row, borders and
' optimal column widths. Columns for which f_Get_Export_Column returns Nothing are skipped, so a
' running index packs the exported columns into adjacent sheet columns, and _Phase_Tableur records
' the current step.
#Region " Option "

Option Explicit On

#End Region

Partial Public Class VSDataGridView
    Inherits DataGridView

#Region " Private Methods "

#Region " OpenOffice "

    ''' <summary>
    ''' Returns False only when the progress handler cancels; the sheet is then left partly filled.
    ''' Otherwise it returns True.
    ''' </summary>
    Private Function f_OpenOffice_Sheet(ByVal p_ooServiceManager As Object, ByVal p_ooBook As Object, ByVal p_ooSheet As Object) As Boolean

        Dim ooCell As Object
        Dim ooColumns As Object = Nothing
        Dim ooColumn As Object = Nothing
        Dim oColumn As VSDataGridViewColumn

        ' Header_Line_Height ends up as the 0-based row after the last title line, which is also
        ' the 1-based number of the header row. With no subtitle and no title lines it stays 3, so
        ' the headers go on sheet row 3.
        Dim aiColumnIndex As Integer = 1
        Dim Header_Line_Height As Integer = 3

        Dim lCultureCurrentName As String
        Dim lCultureCurrent As System.Globalization.CultureInfo
        Dim lDecimalSeparator As String
        Dim lNumberGroupSeparator As String

        _Phase_Tableur = "f_OpenOffice_Sheet/Init"

        ooColumns = p_ooSheet.GetColumns()

        lCultureCurrentName = System.Globalization.CultureInfo.CurrentCulture.Name
        ' Passing False for useUserOverride ignores the user's own regional settings, so the
        ' separators are the culture's defaults.
        lCultureCurrent = New System.Globalization.CultureInfo(lCultureCurrentName, False)
        lDecimalSeparator = lCultureCurrent.NumberFormat.NumberDecimalSeparator
        lNumberGroupSeparator = lCultureCurrent.NumberFormat.NumberGroupSeparator

        Dim asFormat As String
        ' The format has three sections: positive, negative and zero. With a "," group separator
        ' it reads "#,##0;-#,##0;0".
        asFormat = "#" & lNumberGroupSeparator & "##0;-#" & lNumberGroupSeparator & "##0;0"
        ' f_OpenOffice_Get_FormatId turns a format string into the key that the NumberFormat
        ' properties below take; "@" is the text format.
        Dim aiFormatInteger As Integer = f_OpenOffice_Get_FormatId(p_ooBook, asFormat)
        Dim aiFormatText As Integer = f_OpenOffice_Get_FormatId(p_ooBook, "@")

        Dim ooBorderHorizontal As Object
        Dim ooBorderHeader As Object
        ' Widths are in 1/100 mm. The 40 width (0.4 mm) is for lines inside a range and the 60
        ' width (0.6 mm) for its outline.
        ooBorderHorizontal = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.BorderLine")
        ooBorderHeader = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.BorderLine")
        With ooBorderHorizontal
            .Color = 0
            .InnerLineWidth = CType(0, Short) ' unit: 1/100 mm
            .OuterLineWidth = CType(40, Short) ' unit: 1/100 mm
            .LineDistance = CType(0, Short)
        End With
        With ooBorderHeader
            .Color = 0
            .InnerLineWidth = CType(0, Short) ' unit: 1/100 mm
            .OuterLineWidth = CType(60, Short) ' unit: 1/100 mm
            .LineDistance = CType(0, Short)
        End With

        Dim ooTableBorder_Cell As Object
        Dim ooTableBorder_Header As Object
        ' Data ranges get a thick outline with thin inner lines.
        ooTableBorder_Cell = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.TableBorder")
        With ooTableBorder_Cell
            .TopLine = ooBorderHeader
            .IsTopLineValid = True
            .BottomLine = ooBorderHeader
            .IsBottomLineValid = True
            .LeftLine = ooBorderHeader
            .IsLeftLineValid = True
            .RightLine = ooBorderHeader
            .IsRightLineValid = True
            .HorizontalLine = ooBorderHorizontal
            .IsHorizontalLineValid = True
            .VerticalLine = ooBorderHorizontal
            .IsVerticalLineValid = True
        End With
        ' The header and sum ranges are a single row, so only the outline and vertical separators
        ' are set, all thick.
        ooTableBorder_Header = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.TableBorder")
        With ooTableBorder_Header
            .TopLine = ooBorderHeader
            .IsTopLineValid = True
            .BottomLine = ooBorderHeader
            .IsBottomLineValid = True
            .LeftLine = ooBorderHeader
            .IsLeftLineValid = True
            .RightLine = ooBorderHeader
            .IsRightLineValid = True
            .VerticalLine = ooBorderHeader
            .IsVerticalLineValid = True
        End With

        ' Center title
        aiColumnIndex = CType(Math.Ceiling(f_Get_Export_ColumnCount() / 2), Integer)

        ' Ceiling keeps the title in the middle column. With 5 exported columns it gives 3, which
        ' is 0-based column 2; with 4 it gives 2.
        ooCell = p_ooSheet.GetCellByPosition(aiColumnIndex - 1, 0)
        With ooCell
            .NumberFormat = aiFormatText
            .String = _Title
            .CharWeight = 150 'com.sun.star.awt.FontWeight.BOLD
            .HoriJustify = OpenOffice_CellHoriJustify.CENTER
            .IsTextWrapped = False
        End With

        ' The subtitle takes row 1 and pushes the header down one row.
        If Not _SubTitle.Equals(String.Empty) Then

            aiColumnIndex = CType(Math.Ceiling(f_Get_Export_ColumnCount() / 2), Integer)

            ooCell = p_ooSheet.GetCellByPosition(aiColumnIndex - 1, 1)
            With ooCell
                .String = _SubTitle
                .CharWeight = 150 'com.sun.star.awt.FontWeight.BOLD
                .HoriJustify = OpenOffice_CellHoriJustify.CENTER
                .IsTextWrapped = False
            End With

            Header_Line_Height += 1

        End If

        For Each sLine As String In _lstTitleLine

            ' Each title line goes in the third column (index 2), starting at 0-based row
            ' Header_Line_Height - 1. With a subtitle and two lines these are rows 3 and 4, and
            ' Header_Line_Height becomes 6.
            ooCell = p_ooSheet.GetCellByPosition(2, Header_Line_Height - 1)
            With ooCell
                .String = sLine
                .CharWeight = 150 'com.sun.star.awt.FontWeight.BOLD
            End With

            Header_Line_Height += 1

        Next

        ' Add an extra line if headers lines present
        If _lstTitleLine.Count > 0 Then
            Header_Line_Height += 1
        End If

        ' Process
        Dim aiStepValue As Integer
        Dim aiRowLast As Integer
        Dim asPhase As String

        Dim aiRowExportCount As Integer = Me.f_Get_RowCount
        ' aiRowExportLast is the 1-based row of the last data row, because data starts just under
        ' the header row Header_Line_Height.
        Dim aiRowExportLast As Integer = aiRowExportCount + Header_Line_Height

        _Phase_Tableur = "f_OpenOffice_Sheet/Headers"

        ' Starting at -1 and incrementing before use gives 0-based sheet columns 0, 1, 2… for the
        ' exported columns only.
        aiColumnIndex = -1

        For iColumn As Integer = 0 To Me.Columns.Count - 1

            oColumn = Me.f_Get_Export_Column(iColumn)
            If oColumn Is Nothing Then Continue For

            aiColumnIndex += 1

            ' Header
            ooCell = p_ooSheet.GetCellByPosition(aiColumnIndex, Header_Line_Height - 1)
            With ooCell
                .NumberFormat = aiFormatText
                .String = Columns(iColumn).HeaderText
            End With

        Next

        ' Despite its name, this holds the count of exported columns, which is the 1-based number
        ' of the last one. It is used as the right edge of every range below.
        aiRowLast = aiColumnIndex + 1

        _Phase_Tableur = "f_OpenOffice_Sheet/Style"

        ' Header style
        Dim asRangeAddress As String = Me.f_Excel_GetRangeText(Header_Line_Height, 1, Header_Line_Height, aiRowLast)
        Dim ooStyle As Object = p_ooSheet.getCellRangeByName(asRangeAddress)
        With ooStyle
            .CellBackColor = f_OpenOffice_Color_to_Integer(ColumnHeadersDefaultCellStyle.BackColor)
            .NumberFormat = aiFormatText
            .TableBorder = ooTableBorder_Header
        End With

        ' Columns style
        aiColumnIndex = -1

        For iColumn As Integer = 0 To Me.Columns.Count - 1

            oColumn = Me.f_Get_Export_Column(iColumn)
            If oColumn Is Nothing Then Continue For

            _Phase_Tableur = "f_OpenOffice_Sheet/Format Column " & iColumn.ToString
            aiColumnIndex += 1

            ' The range spans from the first data row to the last data row in this one sheet
            ' column, so every cell gets the format before any value is written.
            asRangeAddress = Me.f_Excel_GetRangeText(Header_Line_Height + 1, aiColumnIndex + 1, aiRowExportLast, aiColumnIndex + 1)
            ooStyle = p_ooSheet.getCellRangeByName(asRangeAddress)

            Select Case oColumn.ColumnType

                Case eTextBoxColumnType.String
                    ooStyle.NumberFormat = aiFormatText

                Case eTextBoxColumnType.Integer

                    ooStyle.NumberFormat = aiFormatInteger

                Case eTextBoxColumnType.Decimal
                    Dim asDecimalDigit As String

                    If oColumn.DecimalDigits > 0 Then

                        ' StrDup repeats "0" once per decimal digit. With 2 digits and "." as
                        ' separator the full format becomes "#,##0.00;-#,##0.00;0.00".
                        asDecimalDigit = lDecimalSeparator & StrDup(oColumn.DecimalDigits, "0")
                        asFormat = "#" & lNumberGroupSeparator & "##0" & asDecimalDigit & _
                        ";-#" & lNumberGroupSeparator & "##0" & asDecimalDigit & _
                        ";0" & asDecimalDigit
                        ooStyle.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, asFormat)

                    Else

                        ' No digit
                        ooStyle.NumberFormat = aiFormatInteger

                    End If

                Case eTextBoxColumnType.Pourcent

                    If oColumn.DecimalDigits > 0 Then

                        ' For example, 1 digit gives "0.0%". The values written below are divided
                        ' by 100 so this format shows them correctly.
                        asFormat = "0" & lDecimalSeparator & StrDup(oColumn.DecimalDigits, "0") & "%"

                    Else

                        ' No digit
                        asFormat = "0%"

                    End If

                    ooStyle.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, asFormat)

                Case eTextBoxColumnType.Date

                    ooStyle.HoriJustify = OpenOffice_CellHoriJustify.LEFT

                    ' Only when ExportFormat is set are real dates written, so only then does the
                    ' column get a date format. Otherwise the cells hold preformatted text.
                    If Not String.IsNullOrEmpty(oColumn.ExportFormat) Then

                        ooStyle.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, _
                                    oColumn.ExportFormat)
                    Else
                        ' Default date format
                        ooStyle.NumberFormat = aiFormatText

                    End If

                Case eTextBoxColumnType.MinTimeSpan

                    ' The square brackets make the hours run past 24 instead of wrapping. This
                    ' fits the day fractions written below.
                    asFormat = "[HH]:MM"
                    ooStyle.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, asFormat)

            End Select

        Next

        _Phase_Tableur = "f_OpenOffice_Sheet/Rows"

        For iRow As Integer = 0 To aiRowExportCount - 1

            If iRow Mod 100 = 0 Then

                ' The progress value runs from 10 to 89 across the rows. For example, with 250
                ' rows, at iRow 200 it is 10 + Floor(64) = 74, and the message reads rows 201 to
                ' 250, since Math.Min caps the range end at the row count.
                aiStepValue = CType(10 + (Math.Floor(iRow / aiRowExportCount * 80)), Integer)

                asPhase = _ExportLinesStepMessage.Replace("#1", (iRow + 1).ToString)
                asPhase = asPhase.Replace("#2", Math.Min(iRow + 100, aiRowExportCount).ToString)

                If Not Me.f_Fire_StepEvent(aiStepValue, asPhase) Then
                    Return False
                End If

            End If

            aiColumnIndex = -1

            For iColumn As Integer = 0 To Me.Columns.Count - 1

                oColumn = Me.f_Get_Export_Column(iColumn)
                If oColumn Is Nothing Then Continue For

                aiColumnIndex += 1

                _Phase_Tableur = "f_OpenOffice_Sheet/Row " & iRow.ToString & " Column " & iColumn.ToString

                ' oColumn.Index addresses the grid column, while aiColumnIndex addresses the sheet
                ' column. The two differ once a column has been skipped.
                Dim oValue As Object = Me(iRow)(oColumn.Index).Value

                ' Data row iRow goes to 0-based sheet row Header_Line_Height + iRow, directly
                ' under the header.
                ooCell = p_ooSheet.GetCellByPosition(aiColumnIndex, Header_Line_Height + iRow)

                If IsDBNull(oValue) Then

                    ooCell.String = String.Empty

                Else
                    If oColumn.ColumnType = eTextBoxColumnType.Date Then

                        If IsDate(oValue) Then

                            Dim lDate As Date = CType(oValue, Date)

                            ' A date equal to the column's MinDate is treated as "no date" and
                            ' left blank.
                            If lDate = oColumn.MinDate Then

                                ' Empty
                                ooCell.String = String.Empty

                            Else

                                If Not String.IsNullOrEmpty(oColumn.ExportFormat) Then
                                    ' Has a format
                                    ooCell.Value = lDate

                                Else

                                    ' With no ExportFormat, the text matches the grid's own
                                    ' display format, and the column's "@" format keeps it as
                                    ' text.
                                    oValue = Format(lDate, DirectCast(oColumn, DataGridViewColumn).DefaultCellStyle.Format)
                                    ooCell.String = CType(oValue, String)

                                End If

                            End If

                        Else

                            ooCell.String = String.Empty

                        End If

                    ElseIf oColumn.ColumnType = eTextBoxColumnType.MinTimeSpan Then

                        Dim iValueInteger As Integer

                        ' Text that does not parse as an integer leaves the cell empty. For
                        ' example, 90 minutes becomes 0.0625 days, shown as 01:30.
                        If Integer.TryParse(CType(oValue, String), iValueInteger) Then

                            ' Tranform minutes to days until bug correction in OpenOffice XML lib
                            ooCell.value = iValueInteger / 1440

                        End If

                    ElseIf oColumn.ColumnType = eTextBoxColumnType.Boolean Then

                        ooCell.Value = CType(oValue, Boolean)

                    ElseIf oColumn.ColumnType = eTextBoxColumnType.Pourcent Then

                        Dim dValuePourcent As Double

                        ' A percentage is divided by 100 so the % format shows it
                        ' back: 15 becomes 0.15, shown as 15%. Other text leaves the cell
                        ' untouched.
                        If Double.TryParse(CType(oValue, String), dValuePourcent) Then

                            ooCell.Value = dValuePourcent / 100

                        End If

                    ElseIf oColumn.ColumnType = eTextBoxColumnType.String Then

                        ooCell.String = CType(oValue, String)

                    Else

                        ' Number - Use value instead of string to avoid Format bugs
                        ooCell.Value = oValue

                    End If

                End If

            Next

        Next

        ' Sum row
        If _ExportSumValues AndAlso Me._DataGridViewSumBar IsNot Nothing Then

            ' This index starts at 0 and is increased after each exported column, which places the
            ' same columns as the -1-based loops.
            aiColumnIndex = 0

            For iColumn As Integer = 0 To Me.Columns.Count - 1

                oColumn = Me.f_Get_Export_Column(iColumn)
                If oColumn Is Nothing Then Continue For

                If oColumn.SumVisible Then

                    ' Sum
                    Dim o As Object = Me._DataGridViewSumBar.Value(oColumn.Index)

                    ' 0-based row aiRowExportLast is the row just below the last data row, which
                    ' is 1-based row aiRowExportLast + 1 in the style range below.
                    ooCell = p_ooSheet.GetCellByPosition(aiColumnIndex, aiRowExportLast)

                    If oColumn.MaxValue IsNot Nothing Then
                        ' When a maximum is set, the cell shows "sum / max", for example "42 /
                        ' 100". It is always written as right-aligned text.
                        o = o.ToString & " / " & oColumn.MaxValue.ToString
                    End If
                    ooCell.String = o.ToString
                    ooCell.HoriJustify = OpenOffice_CellHoriJustify.RIGHT

                End If
                aiColumnIndex += 1

            Next

            ' The sum row is styled like the header: header background colour, text format and
            ' thick borders.
            asRangeAddress = Me.f_Excel_GetRangeText(aiRowExportLast + 1, 1, aiRowExportLast + 1, aiRowLast)
            ooStyle = p_ooSheet.getCellRangeByName(asRangeAddress)
            With ooStyle
                .CellBackColor = f_OpenOffice_Color_to_Integer(ColumnHeadersDefaultCellStyle.BackColor)
                .NumberFormat = aiFormatText
                .TableBorder = ooTableBorder_Header
            End With

        End If

        ' Borders
        _Phase_Tableur = "f_OpenOffice_Sheet/Borders"

        ' The cell borders cover only the data rows. The sum row keeps the header borders it was
        ' given above.
        asRangeAddress = Me.f_Excel_GetRangeText(Header_Line_Height + 1, 1, aiRowExportLast, aiRowLast)
        ooStyle = p_ooSheet.getCellRangeByName(asRangeAddress)
        ooStyle.TableBorder = ooTableBorder_Cell

        ' Column AutoFit
        aiColumnIndex = -1

        For iColumn As Integer = 0 To Me.Columns.Count - 1

            oColumn = Me.f_Get_Export_Column(iColumn)
            If oColumn Is Nothing Then Continue For

            aiColumnIndex += 1

            _Phase_Tableur = "f_OpenOffice_Sheet/Autofit Column " & iColumn.ToString

            ' ooColumns is indexed by 0-based sheet column, so it must use the packed index, not
            ' iColumn.
            ooColumn = ooColumns.getByIndex(aiColumnIndex)
            ooColumn.OptimalWidth = True

        Next

        ' Clean Memory
        ooStyle = Nothing
        ooCell = Nothing
        ooColumn = Nothing

        Return True ' Not canceled

    End Function

#End Region

#End Region

End Class
