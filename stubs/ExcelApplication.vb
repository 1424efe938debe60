' Stand-in for Microsoft Excel's automation server ("Excel.Application", reached late-bound through
' CreateObject by the grid exports of CalreVo.Controls), which is not here. It holds in memory the
' workbooks it is asked to create, with the values and formats written to their cells, so that an
' export's result can be read back (ExcelApplication.Instances, then Workbooks(1).Worksheets(1)
' .Cells(row, column).Value). SaveAs writes the first sheet's values as tab-separated text lines.
' Only the members the exports call are present, with Excel's names (late binding ignores case).

Imports System.IO
Imports System.Runtime.InteropServices

Namespace Stubs

    <ProgId("Excel.Application")>
    Public Class ExcelApplication

        ''' <summary>Every application created, in order of creation</summary>
        Public Shared ReadOnly Instances As New List(Of ExcelApplication)

        Private ReadOnly _Workbooks As New ExcelWorkbooks()

        Public Sub New()
            Instances.Add(Me)
        End Sub

        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        ''' <summary>xlNormal (-4143) until the caller sets another state</summary>
        Public Property WindowState As Integer = -4143

        Public ReadOnly Property Workbooks As ExcelWorkbooks
            Get
                Return _Workbooks
            End Get
        End Property

        ''' <summary>
        ''' Empty here, unlike Excel, where Quit closes the application and its workbooks.
        ''' </summary>
        Public Sub Quit()
        End Sub

    End Class

    Public Class ExcelWorkbooks

        Private ReadOnly _Items As New List(Of ExcelWorkbook)

        Public Function Add() As ExcelWorkbook
            Dim wb As New ExcelWorkbook()
            _Items.Add(wb)
            Return wb
        End Function

        ''' <summary>One-based, as in Excel</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As ExcelWorkbook
            Get
                Return _Items(index - 1)
            End Get
        End Property

    End Class

    Public Class ExcelWorkbook

        Private ReadOnly _Sheets As New List(Of ExcelWorksheet)

        Public Sub New()
            ' A new workbook holds one sheet.
            _Sheets.Add(New ExcelWorksheet("Feuil1"))
        End Sub

        ''' <summary>One-based, as in Excel</summary>
        Public ReadOnly Property Worksheets(ByVal index As Integer) As ExcelWorksheet
            Get
                Return _Sheets(index - 1)
            End Get
        End Property

        ''' <summary>
        ''' Writes the first sheet as tab-separated text, whatever the file's extension. Excel
        ''' instead saves the whole workbook in its workbook format.
        ''' </summary>
        Public Sub SaveAs(ByVal fileName As String)
            File.WriteAllLines(fileName, _Sheets(0).TextLines())
        End Sub

        ''' <summary>
        ''' Empty and saveChanges is ignored, unlike Excel, which closes the workbook and saves it
        ''' when saveChanges is True.
        ''' </summary>
        Public Sub Close(Optional ByVal saveChanges As Object = Nothing)
        End Sub

    End Class

    ''' <summary>What one cell holds</summary>
    Public Class ExcelCellData
        Public Value As Object
        Public NumberFormat As String = "General"
        Public HorizontalAlignment As Integer = 1
        Public WrapText As Boolean
        Public Bold As Boolean
        Public InteriorColor As Object
    End Class

    Public Class ExcelWorksheet

        Private ReadOnly _Cells As New Dictionary(Of String, ExcelCellData)
        Private ReadOnly _Borders As New Dictionary(Of String, ExcelBorder)

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Property Name As String
        Public ReadOnly MergedAreas As New List(Of String)
        Public ReadOnly Names As New Dictionary(Of String, String)
        Public ReadOnly ColumnWidths As New Dictionary(Of Integer, Double)

        Public Function Cells(ByVal row As Integer, ByVal column As Integer) As ExcelRange
            Return New ExcelRange(Me, row, column, row, column)
        End Function

        ''' <summary>Address such as "B3:F3" or "A1"</summary>
        Public Function Range(ByVal address As String) As ExcelRange
            Dim parts() As String = address.Replace("$", "").Split(":"c)
            Dim r1, c1, r2, c2 As Integer
            ParseCell(parts(0), r1, c1)
            ParseCell(parts(parts.Length - 1), r2, c2)
            Return New ExcelRange(Me, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        Private Shared Sub ParseCell(ByVal text As String, ByRef row As Integer, ByRef column As Integer)
            Dim i As Integer = 0
            column = 0
            While i < text.Length AndAlso Char.IsLetter(text(i))
                column = column * 26 + (AscW(Char.ToUpperInvariant(text(i))) - 64)
                i += 1
            End While
            row = Integer.Parse(text.Substring(i))
        End Sub

        Friend Function Cell(ByVal row As Integer, ByVal column As Integer) As ExcelCellData
            Dim key As String = row & "," & column
            Dim data As ExcelCellData = Nothing
            If Not _Cells.TryGetValue(key, data) Then
                data = New ExcelCellData()
                _Cells(key) = data
            End If
            Return data
        End Function

        Friend Function Border(ByVal address As String, ByVal index As Integer) As ExcelBorder
            Dim key As String = address & "|" & index
            Dim b As ExcelBorder = Nothing
            If Not _Borders.TryGetValue(key, b) Then
                b = New ExcelBorder()
                _Borders(key) = b
            End If
            Return b
        End Function

        ''' <summary>Cells holding a value, as (row, column)</summary>
        Friend Iterator Function UsedCells() As IEnumerable(Of KeyValuePair(Of Point, ExcelCellData))
            For Each kv As KeyValuePair(Of String, ExcelCellData) In _Cells
                If kv.Value.Value IsNot Nothing Then
                    Dim rc() As String = kv.Key.Split(","c)
                    Yield New KeyValuePair(Of Point, ExcelCellData)(New Point(CInt(rc(1)), CInt(rc(0))), kv.Value)
                End If
            Next
        End Function

        Friend Function TextLines() As List(Of String)
            Dim lastRow As Integer = 0, lastColumn As Integer = 0
            For Each kv As KeyValuePair(Of Point, ExcelCellData) In UsedCells()
                lastRow = Math.Max(lastRow, kv.Key.Y)
                lastColumn = Math.Max(lastColumn, kv.Key.X)
            Next
            Dim lines As New List(Of String)
            For r As Integer = 1 To lastRow
                Dim fields As New List(Of String)
                For c As Integer = 1 To lastColumn
                    Dim v As Object = Cells(r, c).Value
                    fields.Add(If(v Is Nothing, "", Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                Next
                lines.Add(String.Join(vbTab, fields))
            Next
            Return lines
        End Function

    End Class

    Public Class ExcelRange

        Private ReadOnly _Sheet As ExcelWorksheet
        Private ReadOnly _Row1, _Column1, _Row2, _Column2 As Integer

        Friend Sub New(ByVal sheet As ExcelWorksheet, ByVal row1 As Integer, ByVal column1 As Integer, ByVal row2 As Integer, ByVal column2 As Integer)
            _Sheet = sheet
            _Row1 = row1
            _Column1 = column1
            _Row2 = row2
            _Column2 = column2
        End Sub

        Public ReadOnly Property Address As String
            Get
                ' Gives relative addresses such as "B3:F3", unlike Excel's Address, which by
                ' default returns absolute ones such as "$B$3:$F$3". Names and Borders keys use
                ' this text.
                Dim a As String = ColumnLetters(_Column1) & _Row1
                If _Row2 <> _Row1 OrElse _Column2 <> _Column1 Then a &= ":" & ColumnLetters(_Column2) & _Row2
                Return a
            End Get
        End Property

        Private Shared Function ColumnLetters(ByVal column As Integer) As String
            Dim s As String = ""
            While column > 0
                s = ChrW(65 + (column - 1) Mod 26) & s
                column = (column - 1) \ 26
            End While
            Return s
        End Function

        ''' <summary>Applies a change to every cell of the range</summary>
        Private Sub ForEachCell(ByVal change As Action(Of ExcelCellData))
            For r As Integer = _Row1 To _Row2
                For c As Integer = _Column1 To _Column2
                    change(_Sheet.Cell(r, c))
                Next
            Next
        End Sub

        ''' <summary>Top-left cell, which a read of the range returns</summary>
        Private ReadOnly Property First As ExcelCellData
            Get
                Return _Sheet.Cell(_Row1, _Column1)
            End Get
        End Property

        Public Property Value As Object
            Get
                ' Returns only the top-left cell's value, unlike Excel, which returns a
                ' two-dimensional array for a range of several cells.
                Return First.Value
            End Get
            Set(ByVal v As Object)
                ForEachCell(Sub(d) d.Value = v)
            End Set
        End Property

        Public Property NumberFormat As String
            Get
                Return First.NumberFormat
            End Get
            Set(ByVal v As String)
                ForEachCell(Sub(d) d.NumberFormat = v)
            End Set
        End Property

        ''' <summary>The same format, given in the user's language</summary>
        Public Property NumberFormatLocal As String
            Get
                ' No translation here. Excel converts between NumberFormatLocal and NumberFormat
                ' using the user's language.
                Return NumberFormat
            End Get
            Set(ByVal v As String)
                NumberFormat = v
            End Set
        End Property

        Public Property HorizontalAlignment As Integer
            Get
                Return First.HorizontalAlignment
            End Get
            Set(ByVal v As Integer)
                ForEachCell(Sub(d) d.HorizontalAlignment = v)
            End Set
        End Property

        Public Property WrapText As Boolean
            Get
                Return First.WrapText
            End Get
            Set(ByVal v As Boolean)
                ForEachCell(Sub(d) d.WrapText = v)
            End Set
        End Property

        ''' <summary>Names the range in the sheet</summary>
        Public WriteOnly Property Name As String
            Set(ByVal v As String)
                _Sheet.Names(v) = Address
            End Set
        End Property

        Public ReadOnly Property Font As ExcelFont
            Get
                Return New ExcelFont(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As ExcelInterior
            Get
                Return New ExcelInterior(Me)
            End Get
        End Property

        ''' <summary>7 to 10: left, top, bottom, right edges; 11, 12: inside vertical, horizontal</summary>
        Public Function Borders(ByVal index As Integer) As ExcelBorder
            Return _Sheet.Border(Address, index)
        End Function

        Public Sub Merge()
            ' Only records the address and keeps every cell's value, unlike Excel, which keeps
            ' only the top-left cell's value in a merged area.
            _Sheet.MergedAreas.Add(Address)
        End Sub

        Public ReadOnly Property EntireColumn As ExcelRange
            Get
                Return New ExcelRange(_Sheet, 1, _Column1, 1048576, _Column2)
            End Get
        End Property

        ''' <summary>Sets each column's width to its longest text, in characters</summary>
        Public Sub AutoFit()
            ' Width here is the character count of the longest value. Excel instead measures the
            ' displayed text in its font.
            For c As Integer = _Column1 To _Column2
                Dim width As Double = 0
                For Each kv As KeyValuePair(Of Point, ExcelCellData) In _Sheet.UsedCells()
                    If kv.Key.X = c AndAlso kv.Key.Y >= _Row1 AndAlso kv.Key.Y <= _Row2 Then
                        width = Math.Max(width, Convert.ToString(kv.Value.Value).Length)
                    End If
                Next
                _Sheet.ColumnWidths(c) = width
            Next
        End Sub

        Friend Sub SetBold(ByVal bold As Boolean)
            ForEachCell(Sub(d) d.Bold = bold)
        End Sub

        Friend Sub SetInteriorColor(ByVal color As Object)
            ForEachCell(Sub(d) d.InteriorColor = color)
        End Sub

        Friend ReadOnly Property FirstCell As ExcelCellData
            Get
                Return First
            End Get
        End Property

    End Class

    Public Class ExcelFont
        Private ReadOnly _Range As ExcelRange
        Friend Sub New(ByVal range As ExcelRange)
            _Range = range
        End Sub
        Public Property Bold As Boolean
            Get
                Return _Range.FirstCell.Bold
            End Get
            Set(ByVal v As Boolean)
                _Range.SetBold(v)
            End Set
        End Property
    End Class

    Public Class ExcelInterior
        Private ReadOnly _Range As ExcelRange
        Friend Sub New(ByVal range As ExcelRange)
            _Range = range
        End Sub
        ''' <summary>RGB value with red in the low byte</summary>
        Public Property Color As Object
            Get
                Return _Range.FirstCell.InteriorColor
            End Get
            Set(ByVal v As Object)
                _Range.SetInteriorColor(v)
            End Set
        End Property
    End Class

    Public Class ExcelBorder
        Public Property LineStyle As Integer
        Public Property Weight As Integer
    End Class

End Namespace
