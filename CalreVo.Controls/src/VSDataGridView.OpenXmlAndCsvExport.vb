' Writes the grid's rows to a spreadsheet file, either an xlsx workbook built with ClosedXML or a
' CSV file through VSCtlCSVStreamWriter. It also holds two OpenOffice helpers, one for
' number-format keys and one for colours, and thin selection wrappers. Each public export calls a
' start routine, which raises progress, sets the wait cursor, catches errors and saves or closes
' the output, and then a writer that walks rows and columns. Both writers keep only columns that
' f_Get_Export_Column accepts, so the sheet column counters and the grid indexes are kept apart.
' Progress goes out through ProcessingStep at 5, from 10 to 90 and at 95, and a handler can cancel
' at each step; _Phase_Tableur names the current step for error messages.
Imports System.Globalization
Imports System.IO

Partial Public Class VSDataGridView : Inherits System.Windows.Forms.DataGridView

#Region "Export Tableur"


#Region "Private Variables"

#End Region
#Region "OPEN OFFICE"
    ''' <summary>
    ''' Gets a number-format key from an OpenOffice document through late binding. It looks up the
    ''' format code for the document's CharLocale and registers the code if the lookup returns -1.
    ''' The result, including a final -1 when addNew throws, goes into the static cache, so a later
    ''' identical request does not retry.
    ''' </summary>
    Private Function f_OpenOffice_Get_FormatId(ByVal p_oDoc As Object,
                                         ByVal p_NumberFormat As String) As Integer
        ' Static locals keep the last document, format string and key across calls on this
        ' instance; asking again for the same string on the same document returns the stored key
        ' without calling queryKey on p_oDoc.
        Static l_DocLocale As Integer = -1
        Static _old_NumberFormat As String = ""
        Static _old_Doc As Object = Nothing

        If p_NumberFormat = _old_NumberFormat AndAlso p_oDoc Is _old_Doc Then Return l_DocLocale

        _old_NumberFormat = p_NumberFormat
        _old_Doc = p_oDoc

        ' queryKey returns -1 when the format string is not yet known to the document, which sends
        ' control to addNew.
        l_DocLocale = p_oDoc.getNumberFormats.queryKey(p_NumberFormat, p_oDoc.CharLocale, False)

        If l_DocLocale = -1 Then
            Try
                l_DocLocale = p_oDoc.getNumberFormats.addNew(p_NumberFormat, p_oDoc.CharLocale)
            Catch
                l_DocLocale = -1
            End Try

        End If
        Return l_DocLocale
    End Function
    ''' <summary>
    ''' Packs a colour into the integer OpenOffice expects, with red in the high byte. For example,
    ''' R=255, G=0, B=16 gives "ff", "00" and "10", so the hex text is "&amp;Hff0010", which is
    ''' 16711696. Alpha is ignored.
    ''' </summary>
    Public Shared Function f_OpenOffice_Color_to_Integer(ByVal Color As Color) As Integer
        Dim l_R, l_G, l_B As String
        Dim l_HexValue As String

        l_R = IIf(Color.R <> 0, Color.R.ToString("x"), "00")
        l_G = IIf(Color.G <> 0, Color.G.ToString("x"), "00")
        l_B = IIf(Color.B <> 0, Color.B.ToString("x"), "00")

        ' PadLeft turns one-digit components such as "a" into "0a", so each channel always takes
        ' exactly two hex digits.
        l_HexValue = "&H" & l_R.PadLeft(2, "0") & l_G.PadLeft(2, "0") & l_B.PadLeft(2, "0")
        Return CInt(l_HexValue)
    End Function
#End Region

#Region "Open XML"
    ''' <summary>
    ''' Runs the xlsx export to p_Path, and returns the result of f_OpenXml_Export.
    ''' </summary>
    Public Function ExportOpenXML(ByVal p_Path As String) As Boolean
        Return f_OpenXml_Export(eFormatExportTableur.OpenXml, p_Path)
    End Function

    ''' <summary>
    ''' Drives the xlsx export: start progress, workbook creation, sheet filling, write progress,
    ''' then save. A cancel at any progress step returns True without saving. Any exception shows a
    ''' critical message box that includes the last _Phase_Tableur value, and the function returns
    ''' False. Finally always restores the default cursor, including on the early returns inside
    ''' Try.
    ''' </summary>
    Private Function f_OpenXml_Export(ByVal p_TypeExport As eFormatExportTableur,
                                      ByVal p_Fichier As String) As Boolean
        Dim l_MsgBoxTitle As String = "VSDATAGRID - Export Open XML"
        Dim l_WorkBook As ClosedXML.Excel.XLWorkbook
        Dim l_WorkSheet As ClosedXML.Excel.IXLWorksheet
        Dim l_ErrMsg As String

        Dim l_Ret As Boolean = False
        Dim l_Errors As Boolean = False

        'Init
        _Phase_Tableur = "Init"

        'on affiche la barre de progression
        If Not f_Fire_StepEvent(5, _ExportStartStepMessage) Then
            l_Errors = True
            Return True 'Cancel
        End If
        Cursor.Current = Cursors.WaitCursor

        _Phase_Tableur = "Create Workbook"
        l_WorkBook = New ClosedXML.Excel.XLWorkbook

        Try
            _Phase_Tableur = "Add Sheet"
            ' All content goes on a single sheet named "Export".
            l_WorkSheet = l_WorkBook.Worksheets.Add("Export")
            Select Case p_TypeExport
                Case eFormatExportTableur.OpenXml
                    If Not f_OpenXml_Sheet(l_WorkSheet) Then
                        l_Errors = True
                        Return True 'Cancel
                    End If
            End Select

            'Save Document
            _Phase_Tableur = "Save File"
            If Not f_Fire_StepEvent(95, _ExportWriteStepMessage) Then
                l_Errors = True
                Return True 'Cancel
            End If
            ' The existing file is deleted first, so SaveAs writes to an empty path. A locked file
            ' raises here, and the catch then reports phase "Save File".
            If File.Exists(p_Fichier) Then File.Delete(p_Fichier)
            l_WorkBook.SaveAs(p_Fichier)
            l_Ret = True

        Catch ex As Exception
            l_ErrMsg = "Internal Error : Export OpenXML" & ControlChars.CrLf &
                "-->" & _Phase_Tableur & ControlChars.CrLf &
                ex.Message
            MsgBox(l_ErrMsg, MsgBoxStyle.Critical, l_MsgBoxTitle)
        Finally
            Cursor.Current = Cursors.Default

        End Try

        Return l_Ret
    End Function

    ''' <summary>
    ''' Lays out the sheet from the top down: the title rows, the group row, the column header row,
    ''' the data rows, and an optional sum row. l_LineTitleNumber tracks the header row. It starts
    ''' at 3, a title adds 2, a subtitle adds 1, each extra title line adds 1 and a group row adds
    ''' 1. With only a title it becomes 5, so the headers are on row 5 and the data starts on row 6.
    ''' Returns False only when a row progress step is cancelled.
    ''' </summary>
    Private Function f_OpenXml_Sheet(ByVal p_WorkSheet As ClosedXML.Excel.IXLWorksheet) As Boolean
        Dim l_cell As ClosedXML.Excel.IXLCell
        Dim l_range As ClosedXML.Excel.IXLRange
        Dim l_Rangetext As String
        Dim l_Row_Pointer As Integer = 1
        Dim l_Col_Pointer As Integer = 1 'When export as Text(SYLK) or CSV
        Dim l_value As Object
        Dim l_Group As VSDatagridViewHeaderGroup
        Dim l_GroupCell As VsDataGridViewColumnHeaderCell
        Dim i As Integer
        Dim j As Integer
        Dim l_Column As VSDataGridViewColumn
        Dim l_Export_row_Pointer As Integer
        Dim l_Export_Col_Pointer As Integer
        Dim l_LastDataRow As Integer
        Dim l_LastDataCol As Integer
        Dim l_StepMessage As String
        Dim l_StepPourcent As Integer
        Dim l_LineTitleNumber As Integer = 3

        _Phase_Tableur = "f_openxml_Sheet/Init"

        '-----------------------------------------
        'VARIABLES
        '-----------------------------------------

        l_LastDataRow = f_Get_RowCount()
        l_LastDataCol = GetVisibleColumnsCount()
        ' The first cell style is applied in row 1 at the middle exported column. For 5 exported
        ' columns that is Ceiling(5/2), which is column 3.
        l_Col_Pointer = CInt(Math.Ceiling(f_Get_Export_ColumnCount() / 2))

        '-----------------------------------------
        'En-tête
        '-----------------------------------------
        l_cell = p_WorkSheet.Cell(1, l_Col_Pointer)
        With l_cell
            .Style.Font.SetBold()
            .Style.Alignment.SetWrapText(False)
            .Style.Alignment.SetHorizontal(ClosedXML.Excel.XLAlignmentHorizontalValues.Center)
        End With

        _Phase_Tableur = "f_openxml_Sheet/Headers"
        'Titre & Ligne de titre
        If Not _Title.Equals("") Then
            l_LineTitleNumber += 1
            ' The title is merged across row 1 from column 1 to the count returned by
            ' GetVisibleColumnsCount, and then boxed with medium borders.
            p_WorkSheet.Range(f_Excel_GetRangeText(1, 1, 1, l_LastDataCol)).Merge()
            l_cell = p_WorkSheet.Cell(1, 1)
            l_cell.Value = _Title
            With l_cell.Style
                .Font.Bold = True 'Gras
                .Alignment.Horizontal = ClosedXML.Excel.XLAlignmentHorizontalValues.Center 'Centre 
                l_range = p_WorkSheet.Range(f_Excel_GetRangeText(1, 1, 1, l_LastDataCol))
                l_range.Style.Border.SetTopBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
                l_range.Style.Border.SetBottomBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
                l_range.Style.Border.SetLeftBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
                l_range.Style.Border.SetRightBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
            End With
            l_LineTitleNumber += 1
        End If

        If Not _SubTitle.Equals("") Then
            ' The subtitle always goes on row 3, whatever the title state.
            p_WorkSheet.Range(f_Excel_GetRangeText(3, 1, 3, l_LastDataCol)).Merge()
            l_cell = p_WorkSheet.Cell(3, 1)
            l_cell.Value = _SubTitle
            With l_cell.Style
                .Font.Bold = True 'Gras
                .Alignment.Horizontal = ClosedXML.Excel.XLAlignmentHorizontalValues.Center 'Centre 
            End With
            l_LineTitleNumber += 1
        End If

        'Données éventuelles
        For Each l_StepMessage In _lstTitleLine
            ' Each extra title line is written in column 2, one row above the current
            ' l_LineTitleNumber, and the counter moves down one row per line.
            l_cell = p_WorkSheet.Cell(l_LineTitleNumber - 1, 2)
            l_cell.Value = l_StepMessage
            l_cell.Style.Font.Bold = False
            l_LineTitleNumber += 1
        Next


        '-----------------------------------------
        'Contrôle en-tête
        '-----------------------------------------
        l_Row_Pointer = 0
        ' Group labels are shifted right by the number of row-header columns. l_Row_Pointer counts
        ' one position per exported visible member column, so a group label is repeated over each
        ' of its columns.
        l_Export_Col_Pointer = RowTemplate.HeaderCell.Columns.Count
        l_Export_row_Pointer = l_Export_Col_Pointer
        'Groupe exists?
        If GroupExiste() Then
            For Each l_Group In Groupes.Values
                For i = 0 To l_Group.ColumnsCount - 1
                    l_GroupCell = l_Group.getColumn(CShort(i))
                    'DataGridView Export Column
                    If l_GroupCell.OwningColumn.ExportVisible AndAlso l_GroupCell.OwningColumn.Visible Then
                        l_Row_Pointer += 1
                        p_WorkSheet.Cell(l_LineTitleNumber, l_Row_Pointer + l_Export_Col_Pointer).Value = l_Group.Libelle
                    End If
                Next
            Next
            l_LineTitleNumber += 1
        End If

        'Col Pointer
        l_Export_Col_Pointer = 0
        'DataGridView Export Column
        For i = 0 To Me.Columns.Count - 1
            l_Column = f_Get_Export_Column(i)
            If l_Column IsNot Nothing Then
                l_Export_Col_Pointer += 1
                ' Header text is taken by grid index i, while the sheet column is the running
                ' export counter, so skipped columns leave no gaps.
                p_WorkSheet.Cell(l_LineTitleNumber, l_Export_Col_Pointer).Value = Me.Columns(i).HeaderText
            End If
        Next
        ' This is the last data row on the sheet. For example, 10 rows under a header on row 5 end
        ' on row 15.
        l_Export_row_Pointer = l_LastDataRow + l_LineTitleNumber
        l_Col_Pointer = l_Export_Col_Pointer

        '-----------------------------------------
        'Mise en Forme En-Tête & Bordures
        '-----------------------------------------
        _Phase_Tableur = "f_openxml_Sheet/Style"
        If GroupExiste() Then
            ' With groups, the header styling spans two rows: the group row just above and the
            ' column header row.
            l_Rangetext = f_Excel_GetRangeText(l_LineTitleNumber - 1, 1, l_LineTitleNumber, l_Col_Pointer)
        Else
            l_Rangetext = f_Excel_GetRangeText(l_LineTitleNumber, 1, l_LineTitleNumber, l_Col_Pointer)
        End If
        l_range = p_WorkSheet.Range(l_Rangetext)
        With l_range
            .Style.Fill.SetBackgroundColor(ClosedXML.Excel.XLColor.FromColor(Me.ColumnHeadersDefaultCellStyle.BackColor))
            ' Header cells get the text format "@", so numeric-looking header text is not turned
            ' into numbers.
            .Style.NumberFormat.SetFormat("@") 'string
            .Style.Border.SetOutsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
            .Style.Border.SetInsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
        End With

        l_Export_Col_Pointer = 0
        'Format Columns
        For i = 0 To Me.Columns.Count - 1
            l_Column = f_Get_Export_Column(i)
            If l_Column IsNot Nothing Then
                l_Export_Col_Pointer += 1
                ' Each exported column gets its number format over the data rows only, from the
                ' row below the header down to the last data row.
                l_Rangetext = f_Excel_GetRangeText(l_LineTitleNumber + 1, l_Export_Col_Pointer, l_Export_row_Pointer, l_Export_Col_Pointer)
                l_range = p_WorkSheet.Range(l_Rangetext)
                l_range.Style.NumberFormat.SetFormat(f_Export_Get_Format(i, l_Column))
            End If
        Next

        '-----------------------------------------
        'Lignes suivantes
        '-----------------------------------------
        _Phase_Tableur = "f_openxml_Sheet/Rows"
        For i = 0 To l_LastDataRow - 1

            If (i Mod 100) = 0 Then
                ' Progress is reported every 100 rows and spans 10 to 90 percent. For example,
                ' with 1000 rows and i=500 it gives 10+Floor(0.5*80)=50, and the message shows
                ' "501" to Min(600,1000)=600.
                l_StepPourcent = CInt(10 + Math.Floor(i / l_LastDataRow * 80D))
                l_StepMessage = _ExportLinesStepMessage.Replace("#1", CStr(i + 1))
                l_StepMessage = l_StepMessage.Replace("#2", CStr(Math.Min(i + 100, l_LastDataRow)))
                If Not f_Fire_StepEvent(l_StepPourcent, l_StepMessage) Then
                    ' Returning False here makes f_OpenXml_Export stop before the save step.
                    Return False 'Cancel
                End If
            End If


            l_Export_Col_Pointer = 0
            For j = 0 To Me.Columns.Count - 1
                l_Column = f_Get_Export_Column(j)
                If l_Column IsNot Nothing Then
                    ' Exports the column to Open XML
                    l_Export_Col_Pointer += 1
                    ' The raw cell value is written with SetValue, so the display formatting comes
                    ' from the column number format set above, not from the grid.
                    l_value = Me(i)(j).Value
                    'Insertion de la ligne
                    p_WorkSheet.Cell(l_LineTitleNumber + i + 1, l_Export_Col_Pointer).SetValue(l_value)
                End If
            Next

        Next
        '-----------------------------------------
        'Bordures des données
        '-----------------------------------------
        _Phase_Tableur = "f_openxml_Sheet/Borders"
        ' Only an outside border is drawn around the data block. Inner cells keep no borders.
        l_Rangetext = f_Excel_GetRangeText(l_LineTitleNumber + 1, 1, l_Export_row_Pointer, l_Col_Pointer)
        l_range = p_WorkSheet.Range(l_Rangetext)
        l_range.Style.Border.SetOutsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)


        'Pied de page
        'Export des données de la ligne pied de page
        l_Export_Col_Pointer = 0

        Dim l_SumValue As Object
        ' The sum row is written only when sum export is on and a sum bar exists. It goes on the
        ' row just below the data.
        If Me._ExportSumValues AndAlso Not Me._DataGridViewSumBar Is Nothing Then
            For j = 0 To Me.Columns.Count - 1
                l_Column = f_Get_Export_Column(j)
                If l_Column IsNot Nothing Then
                    ' Exports the column to Open XML
                    l_Export_Col_Pointer += 1
                    If l_Column.SumVisible Then
                        ' The sum is read by the grid column Index, while the sheet position uses
                        ' the export counter.
                        l_SumValue = Me._DataGridViewSumBar.Value(l_Column.Index)
                        If l_Column.MaxValue IsNot Nothing Then
                            ' With a MaxValue the cell becomes text such as "12 / 20", instead of
                            ' a number.
                            l_SumValue = String.Concat(l_SumValue.ToString(), " / ", l_Column.MaxValue.ToString())
                        End If
                        p_WorkSheet.Cell(
                            l_Export_row_Pointer + 1, l_Export_Col_Pointer).SetValue(
                            l_SumValue)

                        p_WorkSheet.Cell(
                            l_Export_row_Pointer + 1, l_Export_Col_Pointer).Style.Alignment.Horizontal = ClosedXML.Excel.XLAlignmentHorizontalValues.Right
                    End If

                End If
            Next
            '-----------------------------------------
            'Mise en forme Ligne pied de page
            '-----------------------------------------
            l_Rangetext = f_Excel_GetRangeText(l_Export_row_Pointer + 1, 1, l_Export_row_Pointer + 1, l_Col_Pointer) 'En-tete
            l_range = p_WorkSheet.Range(l_Rangetext)

            With l_range
                ' The sum row gets the same fill, text format and medium borders as the header.
                .Style.Fill.SetBackgroundColor(ClosedXML.Excel.XLColor.FromColor(Me.ColumnHeadersDefaultCellStyle.BackColor))

                .Style.NumberFormat.SetFormat("@") 'string

                .Style.Border.SetOutsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
                .Style.Border.SetInsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
            End With
        End If

        'Autofit Columns
        l_Export_Col_Pointer = 0
        'DataGridView Export 
        For i = 0 To Me.Columns.Count - 1
            l_Column = f_Get_Export_Column(i)
            If l_Column IsNot Nothing Then
                _Phase_Tableur = "f_openxml_Sheet/Autofit Column " & CStr(i)
                l_Export_Col_Pointer += 1
                ' Widths are fitted after all rows, sums and titles are written, so
                ' AdjustToContents sees every value in the column. Phase text includes the grid
                ' index to locate a failure.
                p_WorkSheet.Cell(1, l_Export_Col_Pointer).WorksheetColumn.AdjustToContents()
            End If
        Next
        l_range = Nothing
        Return True

    End Function
#End Region

    ''' <summary>
    ''' Builds an Excel number-format code from the column type, using invariant separators. Decimal
    ''' with 2 digits gives "#,##0.00;-#,##0.00;0.00". Pourcent with 2 digits gives "0.00%", and
    ''' with 0 digits "0%". Date uses the column's ExportFormat as it stands. Types not listed, such
    ''' as Boolean, return the empty string.
    ''' </summary>
    Private Shadows Function f_Export_Get_Format(ByVal p_Idx_Grid As Integer,
                                               ByVal p_TextColumn As VSDataGridViewColumn) As String
        Dim l_Ret As String = ""
        Dim l_NumberFormat_Dec As String
        Dim l_NumberFormat_Int As String
        Dim l_SepDec As String
        Dim l_SepMil As String
        Dim l_Format As String

        l_SepDec = NumberFormatInfo.InvariantInfo.NumberDecimalSeparator
        l_SepMil = NumberFormatInfo.InvariantInfo.NumberGroupSeparator
        ' Three sections: positive; negative; zero. Separators are the invariant ones, as format
        ' codes expect; this gives "#,##0;-#,##0;0".
        l_NumberFormat_Int = "#" & l_SepMil & "##0;-#" & l_SepMil & "##0;0"

        _Phase_Tableur = "Format Column " & p_Idx_Grid
        With p_TextColumn
            Select Case .ColumnType
                Case eTextBoxColumnType.String
                    l_Ret = "@" 'String
                Case eTextBoxColumnType.Integer
                    l_Ret = l_NumberFormat_Int
                Case eTextBoxColumnType.Decimal
                    If .DecimalDigits > 0 Then
                        l_NumberFormat_Dec = l_SepDec & StrDup(.DecimalDigits, "0")

                        l_Format = "#" & l_SepMil & "##0" & l_NumberFormat_Dec & ";-#" & l_SepMil _
                            & "##0" & l_NumberFormat_Dec & ";0" & l_NumberFormat_Dec

                        l_Ret = l_Format
                    Else
                        ' A Decimal column with no decimal digits falls back to the integer
                        ' format.
                        l_Ret = l_NumberFormat_Int
                    End If

                Case eTextBoxColumnType.Pourcent
                    If .DecimalDigits > 0 Then
                        '0,00%
                        l_Ret = "0" & l_SepDec & StrDup(.DecimalDigits, "0") & "%"
                    Else
                        l_Ret = "0%"
                    End If

                Case eTextBoxColumnType.Date
                    'Normé Mais différent du shortDate (format .Net)

                    l_Ret = .ExportFormat


                Case eTextBoxColumnType.MinTimeSpan
                    ' Brackets around hh let hour counts go past 24 instead of wrapping to days.
                    l_Ret = "[hh]:mm"
            End Select
        End With

        Return l_Ret
    End Function

    ''' <summary>
    ''' Creates a CSV writer on p_Path with the given separator and hands it to the start routine,
    ''' which owns closing it.
    ''' </summary>
    Public Function ExportCSV(ByVal p_Path As String,
                              ByVal p_Separator As String) As Boolean
        Return f_Export_CSV_Start(p_Path, New VSCtlCSVStreamWriter(p_Path, p_Separator))
    End Function
    Public Function ExportCSV(ByVal p_Path As String,
                              ByVal p_Separator As String,
                              ByVal p_DecimalPointIsComma As Boolean) As Boolean

        ' Same as the two-argument overload, but also passes the decimal flag to the writer.
        Return f_Export_CSV_Start(p_Path, New VSCtlCSVStreamWriter(p_Path, p_Separator, p_DecimalPointIsComma))

    End Function
    ''' <summary>
    ''' Runs the CSV export and makes sure the writer is closed on every path. A cancel at start
    ''' closes it directly. Success closes it and sets l_Ret, so Finally skips a second Close. A
    ''' cancel or exception inside Try leaves l_Ret False, so Finally closes it. Cancel returns True
    ''' and an exception returns False.
    ''' </summary>
    Private Function f_Export_CSV_Start(ByVal p_Path As String,
                                        ByRef p_oCSV As VSCtlCSVStreamWriter) As Boolean
        Dim l_Ret As Boolean = False
        Dim l_Cancel As Boolean = False

        Dim l_MsgBoxTitle As String = "VSDATAGRIDVIEW - Export Fichier CSV"
        Dim l_ErrMsg As String

        'on affiche la barre de progression
        If Not f_Fire_StepEvent(5, _ExportStartStepMessage) Then
            l_Cancel = True
            p_oCSV.Close()
            Return True 'Cancel
        End If
        Cursor.Current = Cursors.WaitCursor
        Try
            If Not f_Export_CSV(p_oCSV) Then
                l_Cancel = True
                Return True 'Cancel
            End If

            If Not f_Fire_StepEvent(95, _ExportWriteStepMessage) Then
                l_Cancel = True
                Return True 'Cancel
            End If

            p_oCSV.Close()
            l_Ret = True
        Catch ex As Exception
            l_ErrMsg = "Internal Error : Export CSV" & ControlChars.CrLf &
                ex.Message
            MsgBox(l_ErrMsg, MsgBoxStyle.Critical, l_MsgBoxTitle)
        Finally
            If Not l_Ret Then p_oCSV.Close()
            Cursor.Current = Cursors.Default
        End Try

        Return l_Ret
    End Function
    ''' <summary>
    ''' Writes the CSV content through p_oCSV. It writes the optional group line and header line,
    ''' then one line per row. The header line has no NewLine of its own, because each data row
    ''' begins with NewLine, which ends the previous line. A cell that throws is reported and
    ''' written empty, so the column count per line stays fixed.
    ''' </summary>
    Private Function f_Export_CSV(ByRef p_oCSV As VSCtlCSVStreamWriter) As Boolean
        Dim i As Integer
        Dim j As Integer

        Dim l_dateDataSource As Date
        Dim l_Int As Integer
        Dim l_TypeBis As Type
        Dim l_TsDsource As TimeSpan
        Dim l_TimeSpan As TimeSpan
        Dim l_StepMessage As String
        Dim l_StepPourcent As Integer
        Dim l_value As Object

        Dim l_LastDataRow As Integer
        Dim l_LastDataCol As Integer

        Dim oColumn As VSDataGridViewColumn
        Dim l_ColumnCount As Integer

        'Export Column Headers?
        If _ExportColumnHeaders Then
            'Groupe exists?
            If GroupExiste() Then
                ' Leading empty fields equal to the row-header column count line the group labels
                ' up with the data columns, as in the xlsx export.
                l_ColumnCount = RowTemplate.HeaderCell.Columns.Count
                For i = 0 To l_ColumnCount - 1
                    p_oCSV.AddValue(String.Empty)
                Next
                Dim gp As VSDatagridViewHeaderGroup
                Dim cell As VsDataGridViewColumnHeaderCell
                For Each gp In Me.Groupes.Values
                    For i = 0 To gp.ColumnsCount - 1
                        cell = gp.getColumn(CShort(i))
                        If cell.OwningColumn.ExportVisible AndAlso cell.OwningColumn.Visible Then

                            Try
                                p_oCSV.AddValue(gp.Libelle)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message)
                            End Try
                        End If
                    Next
                Next gp
                p_oCSV.NewLine()
            End If

            'Normal Header
            For i = 0 To Me.Columns.Count - 1
                oColumn = f_Get_Export_Column(i)
                If oColumn IsNot Nothing Then
                    Try
                        p_oCSV.AddValue(Me.Columns(i).HeaderText)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message)
                    End Try
                End If
            Next
        End If

        l_LastDataRow = f_Get_RowCount()
        l_LastDataCol = f_Get_Export_ColumnCount()

        For i = 0 To l_LastDataRow - 1

            If (i Mod 100) = 0 Then
                l_StepPourcent = CInt(10 + Math.Floor(i / l_LastDataRow * 80D))
                l_StepMessage = _ExportLinesStepMessage.Replace("#1", CStr(i + 1))
                l_StepMessage = l_StepMessage.Replace("#2", CStr(Math.Min(i + 100, l_LastDataRow)))
                If Not f_Fire_StepEvent(l_StepPourcent, l_StepMessage) Then
                    Return False 'Cancel
                End If
            End If

            p_oCSV.NewLine()
            l_Int = 0
            For j = 0 To Me.Columns.Count - 1
                oColumn = f_Get_Export_Column(j)
                If oColumn IsNot Nothing Then
                    l_value = Me(i)(j).Value
                    ' DBNull becomes an empty string before the type conversions below.
                    If IsDBNull(l_value) Then l_value = ""

                    Try
                        If oColumn.ColumnType = eTextBoxColumnType.Date Then
                            If IsDate(l_value) Then
                                l_dateDataSource = CDate(l_value)
                                ' A date equal to the column MinDate is written empty, as is any
                                ' value that is not a date.
                                If l_dateDataSource = oColumn.MinDate Then
                                    l_value = ""
                                Else
                                    l_value = l_dateDataSource
                                End If
                            Else
                                l_value = ""
                            End If

                        ElseIf oColumn.ColumnType = eTextBoxColumnType.MinTimeSpan OrElse oColumn.ColumnType = eTextBoxColumnType.IntTimeSpan Then
                            ' Duration columns accept Integer minutes or TimeSpan values, both
                            ' shown as hh:mm. Any other type is written with ToString.
                            l_TypeBis = l_value.GetType()
                            If l_TypeBis Is GetType(Integer) Then
                                l_value = CInt(l_value)
                                ' Integers are minutes: 95 gives "01:35". Hours are the total
                                ' hours, so 1500 minutes (1 day 1 hour) gives "25:00".
                                l_value = f_Format_Duration(TimeSpan.FromMinutes(CDbl(l_value)))
                            ElseIf l_TypeBis Is GetType(TimeSpan) Then
                                l_TsDsource = CType(l_value, TimeSpan)
                                l_value = f_Format_Duration(l_TsDsource)
                            Else
                                l_value = l_value.ToString()
                            End If

                        ElseIf oColumn.ColumnType = eTextBoxColumnType.Pourcent Then
                            ' ce traitement particuler à été mis pour dans le cardex coté pal 
                            ' pour le calcul de colissage
                            ' pour rendre l'export csv handicapant le clients qu'on soit obligès justement d'importer d'excel
                            If Integer.TryParse(CStr(l_value), l_Int) Then
                                l_value = l_Int / 100
                            End If

                        ElseIf oColumn.ColumnType = eTextBoxColumnType.Boolean AndAlso Not "".Equals(l_value) Then
                            l_value = CType(l_value, Boolean).ToString()
                        End If

                        p_oCSV.AddValue(l_value)
                    Catch ex As Exception
                        ' A failing cell shows its message, is written empty, and the loop goes
                        ' on with the next column.
                        MessageBox.Show(ex.Message)
                        p_oCSV.AddValue(String.Empty)
                    End Try
                End If
            Next
        Next

        Return True
    End Function
    ''' <summary>
    ''' Formats a signed duration as total hours and minutes. The sign is taken before Duration()
    ''' makes the value positive, so -90 minutes gives "-01:30". Hours of 100 or more print with all
    ''' their digits.
    ''' </summary>
    Private Shared Function f_Format_Duration(ByVal p_Ts As TimeSpan) As String
        Dim l_Abs As TimeSpan = p_Ts.Duration()
        Return If(p_Ts < TimeSpan.Zero, "-", "") & CLng(Math.Floor(l_Abs.TotalHours)).ToString("00") &
            ":" & l_Abs.Minutes.ToString("00")
    End Function
    ''' <summary>
    ''' Counts the columns that f_Get_Export_Column accepts, that is, columns with a width above
    ''' zero and ExportVisible set.
    ''' </summary>
    Friend Function f_Get_Export_ColumnCount() As Integer
        Dim oCol As VSDataGridViewColumn
        Dim l_Ret As Integer = 0
        Dim i As Integer

        For i = 0 To Me.Columns.Count - 1
            oCol = f_Get_Export_Column(i)
            If oCol IsNot Nothing Then
                l_Ret += 1
            End If
        Next
        Return l_Ret
    End Function

    ''' <summary>
    ''' Raises ProcessingStep and returns False when a handler sets Cancel. The static text keeps
    ''' the last non-empty message on this instance, so a call without text repeats the previous
    ''' message with the new percentage.
    ''' </summary>
    Private Function f_Fire_StepEvent(ByVal p_StepPourcent As Integer,
                                      Optional ByVal p_StepText As String = "") As Boolean
        Static l_StepText As String = ""
        Dim l_Arg As VSProcessingStepEventArgs
        If p_StepText.Length > 0 Then l_StepText = p_StepText
        l_Arg = New VSProcessingStepEventArgs(p_StepPourcent, l_StepText)

        RaiseEvent ProcessingStep(Me, l_Arg)
        Return Not l_Arg.Cancel
    End Function
    ''' <summary>
    ''' Returns the grid column at p_Idx only if it has a width and is marked for export. Otherwise
    ''' it returns Nothing, which every export loop uses to skip the column.
    ''' </summary>
    Private Function f_Get_Export_Column(ByVal p_Idx As Integer) As VSDataGridViewColumn
        Dim l_Col As VSDataGridViewColumn = f_Get_DataGrid_Column(p_Idx)
        If l_Col IsNot Nothing AndAlso l_Col.ExportVisible Then
            Return l_Col
        End If
        Return Nothing
    End Function
    Private Function f_Get_DataGrid_Column(ByVal p_Idx As Integer) As VSDataGridViewColumn

        Dim l_Column As VSDataGridViewColumn = Nothing
        ' CType throws InvalidCastException when a column with a width is not a
        ' VSDataGridViewColumn.
        If Me.Columns(p_Idx).Width > 0 Then l_Column = CType(Me.Columns(p_Idx), VSDataGridViewColumn)
        Return l_Column
    End Function
#End Region
    Private Sub FlushSelectionChanged()
    End Sub
    ''' <summary>
    ''' Hides the base ClearSelection. It clears every selection through EffaceSelection with Tout,
    ''' then calls Update, so the grid repaints at once instead of waiting for the next paint
    ''' message.
    ''' </summary>
    Public Shadows Sub ClearSelection()
        EffaceSelection(eDataGridViewTypeSelection.Tout, True)
        Me.Update()
    End Sub
    ''' <summary>
    ''' Inverts the current selection, then repaints immediately with Update.
    ''' </summary>
    Public Sub InvertSelection()
        InverseSelection()
        Me.Update()
    End Sub
    Protected Shadows Sub ClearSelection(ByVal p_intRow As Integer, ByVal p_intColumns As Integer, ByVal p_blnException As Boolean)
        p_blnException = False
    End Sub


End Class
