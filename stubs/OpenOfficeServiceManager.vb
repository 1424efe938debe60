' Stand-in for OpenOffice / LibreOffice Calc reached through its automation bridge
' ("com.sun.star.ServiceManager", created late-bound through CreateObject by the grid exports of
' CalreVo.Controls), which is not here. The desktop it creates opens new spreadsheet documents in
' memory ("private:factory/scalc"); the cells, formats and borders written to them are kept so an
' export's result can be read back (OpenOfficeServiceManager.Documents, then getSheets().getByIndex(0)
' .getCellByPosition(column, row).String / .Value). As the bridge does, a Date given as a cell value
' becomes its serial day number. Only the members the exports call are present, with UNO's names
' (late binding ignores case).

Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Stubs

    ''' <summary>
    ''' Imitates the office automation bridge for the grid exports. createInstance gives a desktop,
    ''' and the desktop makes an in-memory Calc document and adds it to the shared Documents list.
    ''' Each document's single sheet keeps the values, formats and borders written to it, so a test
    ''' can read them back.
    ''' </summary>
    <ProgId("com.sun.star.ServiceManager")>
    Public Class OpenOfficeServiceManager

        ''' <summary>Every document loaded through a desktop of any service manager, in order</summary>
        Public Shared ReadOnly Documents As New List(Of OpenOfficeSpreadsheetDocument)

        Public Function createInstance(ByVal serviceName As String) As Object
            ' Any other service name gives Nothing here, whereas the real service manager creates
            ' many other services.
            If serviceName = "com.sun.star.frame.Desktop" Then Return New OpenOfficeDesktop()
            Return Nothing
        End Function

        Public Function Bridge_GetStruct(ByVal typeName As String) As Object
            Select Case typeName
                Case "com.sun.star.beans.PropertyValue"
                    Return New OpenOfficePropertyValue()
                Case "com.sun.star.table.BorderLine"
                    Return New OpenOfficeBorderLine()
                Case "com.sun.star.table.TableBorder"
                    Return New OpenOfficeTableBorder()
            End Select
            ' Unknown names throw here, whereas the real bridge builds any UNO struct by name.
            Throw New ArgumentException("Unknown struct " & typeName)
        End Function

    End Class

    Public Class OpenOfficePropertyValue
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class OpenOfficeBorderLine
        Public Property Color As Integer
        Public Property InnerLineWidth As Short
        Public Property OuterLineWidth As Short
        Public Property LineDistance As Short
    End Class

    Public Class OpenOfficeTableBorder
        Public Property TopLine As OpenOfficeBorderLine
        Public Property IsTopLineValid As Boolean
        Public Property BottomLine As OpenOfficeBorderLine
        Public Property IsBottomLineValid As Boolean
        Public Property LeftLine As OpenOfficeBorderLine
        Public Property IsLeftLineValid As Boolean
        Public Property RightLine As OpenOfficeBorderLine
        Public Property IsRightLineValid As Boolean
        Public Property HorizontalLine As OpenOfficeBorderLine
        Public Property IsHorizontalLineValid As Boolean
        Public Property VerticalLine As OpenOfficeBorderLine
        Public Property IsVerticalLineValid As Boolean
    End Class

    Public Class OpenOfficeDesktop

        Public Function loadComponentFromURL(ByVal url As String, ByVal targetFrameName As String, ByVal searchFlags As Integer, ByVal arguments() As Object) As Object
            ' Only a new Calc document can be made here, whereas the real desktop also loads files
            ' and other document types from a URL.
            If url <> "private:factory/scalc" Then Throw New ArgumentException("Cannot load " & url)
            Dim hidden As Boolean = False
            If arguments IsNot Nothing Then
                For Each p As OpenOfficePropertyValue In arguments
                    If p.Name = "Hidden" Then hidden = CBool(p.Value)
                Next
            End If
            Dim doc As New OpenOfficeSpreadsheetDocument(Not hidden)
            OpenOfficeServiceManager.Documents.Add(doc)
            Return doc
        End Function

        Public Sub Terminate()
        End Sub

    End Class

    Public Class OpenOfficeSpreadsheetDocument

        Private ReadOnly _Sheets As New OpenOfficeSheets()
        Private ReadOnly _NumberFormats As New OpenOfficeNumberFormats()
        Private ReadOnly _Window As New OpenOfficeWindow()

        Friend Sub New(ByVal visible As Boolean)
            _Window.Visible = visible
        End Sub

        Public ReadOnly Property IsVisible As Boolean
            Get
                Return _Window.Visible
            End Get
        End Property

        Public ReadOnly Property CharLocale As OpenOfficeLocale
            Get
                Return New OpenOfficeLocale(CultureInfo.CurrentCulture)
            End Get
        End Property

        Public Function getSheets() As OpenOfficeSheets
            Return _Sheets
        End Function

        Public Function getNumberFormats() As OpenOfficeNumberFormats
            Return _NumberFormats
        End Function

        Public Sub LockControllers()
        End Sub

        Public Sub UnlockControllers()
        End Sub

        Public Function getCurrentController() As OpenOfficeController
            Return New OpenOfficeController(_Window)
        End Function

        ''' <summary>
        ''' This is empty here, so the document stays in Documents and can still be read; the real
        ''' call closes it.
        ''' </summary>
        Public Sub close(Optional ByVal deliverOwnership As Boolean = False)
        End Sub

    End Class

    Public Class OpenOfficeLocale
        Friend Sub New(ByVal culture As CultureInfo)
            Dim parts() As String = culture.Name.Split("-"c)
            Language = parts(0)
            Country = If(parts.Length > 1, parts(1), "")
        End Sub
        Public Property Language As String
        Public Property Country As String
    End Class

    Public Class OpenOfficeController
        Private ReadOnly _Window As OpenOfficeWindow
        Friend Sub New(ByVal window As OpenOfficeWindow)
            _Window = window
        End Sub
        Public Function getFrame() As OpenOfficeController
            Return Me
        End Function
        Public Function getContainerWindow() As OpenOfficeWindow
            Return _Window
        End Function
    End Class

    Public Class OpenOfficeWindow
        Friend Visible As Boolean
        Public Sub setVisible(ByVal visible As Boolean)
            Me.Visible = visible
        End Sub
    End Class

    ''' <summary>Number format codes known to the document; the key is the index in the list</summary>
    Public Class OpenOfficeNumberFormats
        Private ReadOnly _Codes As New List(Of String)
        Public Function queryKey(ByVal formatCode As String, ByVal locale As Object, ByVal scan As Boolean) As Integer
            ' Only codes added through addNew are found here. A real document also holds built-in
            ' formats, so its keys are not these list indexes.
            Return _Codes.IndexOf(formatCode)
        End Function
        Public Function addNew(ByVal formatCode As String, ByVal locale As Object) As Integer
            If _Codes.Contains(formatCode) Then Throw New ArgumentException("Format exists: " & formatCode)
            _Codes.Add(formatCode)
            Return _Codes.Count - 1
        End Function
    End Class

    Public Class OpenOfficeSheets
        Private ReadOnly _Items As New List(Of OpenOfficeSheet)
        Friend Sub New()
            ' A new calc document holds one sheet.
            _Items.Add(New OpenOfficeSheet("Sheet1"))
        End Sub
        Public Function getByIndex(ByVal index As Integer) As OpenOfficeSheet
            Return _Items(index)
        End Function
    End Class

    ''' <summary>What one cell holds: a number, or a text</summary>
    Public Class OpenOfficeCell
        Private _Value As Double
        Private _String As String = ""

        Public Property Value As Object
            Get
                Return _Value
            End Get
            Set(ByVal v As Object)
                If TypeOf v Is Date Then
                    _Value = CDate(v).ToOADate()
                Else
                    _Value = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                End If
                ' The text of a number is its invariant-culture form here, whereas Calc gives the
                ' text as displayed under the cell's number format.
                _String = _Value.ToString(CultureInfo.InvariantCulture)
            End Set
        End Property

        Public Property [String] As String
            Get
                Return _String
            End Get
            Set(ByVal v As String)
                _String = If(v, "")
                _Value = 0
            End Set
        End Property

        Public Property NumberFormat As Integer
        Public Property CharWeight As Single = 100
        Public Property HoriJustify As Integer
        Public Property IsTextWrapped As Boolean
        Public Property CellBackColor As Integer = -1
        Public Property TableBorder As OpenOfficeTableBorder
    End Class

    Public Class OpenOfficeSheet

        Private ReadOnly _Cells As New Dictionary(Of String, OpenOfficeCell)
        Private ReadOnly _Columns As New OpenOfficeTableColumns()

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Property Name As String

        Public Function getColumns() As OpenOfficeTableColumns
            Return _Columns
        End Function

        ''' <summary>Zero-based column and row</summary>
        Public Function getCellByPosition(ByVal column As Integer, ByVal row As Integer) As OpenOfficeCell
            Dim key As String = column & "," & row
            Dim cell As OpenOfficeCell = Nothing
            If Not _Cells.TryGetValue(key, cell) Then
                cell = New OpenOfficeCell()
                _Cells(key) = cell
            End If
            Return cell
        End Function

        ''' <summary>Address such as "A3:F3"</summary>
        Public Function getCellRangeByName(ByVal rangeName As String) As OpenOfficeCellRange
            Dim parts() As String = rangeName.Replace("$", "").Split(":"c)
            Dim r1, c1, r2, c2 As Integer
            ParseCell(parts(0), r1, c1)
            ParseCell(parts(parts.Length - 1), r2, c2)
            Return New OpenOfficeCellRange(Me, Math.Min(c1, c2), Math.Min(r1, r2), Math.Max(c1, c2), Math.Max(r1, r2))
        End Function

        ''' <summary>"B3" gives row 2, column 1 (zero-based)</summary>
        Private Shared Sub ParseCell(ByVal text As String, ByRef row As Integer, ByRef column As Integer)
            Dim i As Integer = 0
            column = 0
            While i < text.Length AndAlso Char.IsLetter(text(i))
                column = column * 26 + (AscW(Char.ToUpperInvariant(text(i))) - 64)
                i += 1
            End While
            column -= 1
            row = Integer.Parse(text.Substring(i)) - 1
        End Sub

    End Class

    ''' <summary>A block of cells; each property set is applied to every cell of the block</summary>
    Public Class OpenOfficeCellRange

        Private ReadOnly _Sheet As OpenOfficeSheet
        Private ReadOnly _Column1, _Row1, _Column2, _Row2 As Integer

        Friend Sub New(ByVal sheet As OpenOfficeSheet, ByVal column1 As Integer, ByVal row1 As Integer, ByVal column2 As Integer, ByVal row2 As Integer)
            _Sheet = sheet
            _Column1 = column1
            _Row1 = row1
            _Column2 = column2
            _Row2 = row2
        End Sub

        Private Sub ForEachCell(ByVal change As Action(Of OpenOfficeCell))
            For r As Integer = _Row1 To _Row2
                For c As Integer = _Column1 To _Column2
                    change(_Sheet.getCellByPosition(c, r))
                Next
            Next
        End Sub

        Private ReadOnly Property First As OpenOfficeCell
            Get
                Return _Sheet.getCellByPosition(_Column1, _Row1)
            End Get
        End Property

        Public Property CellBackColor As Integer
            Get
                Return First.CellBackColor
            End Get
            Set(ByVal v As Integer)
                ForEachCell(Sub(cell) cell.CellBackColor = v)
            End Set
        End Property

        Public Property NumberFormat As Integer
            Get
                Return First.NumberFormat
            End Get
            Set(ByVal v As Integer)
                ForEachCell(Sub(cell) cell.NumberFormat = v)
            End Set
        End Property

        Public Property HoriJustify As Integer
            Get
                Return First.HoriJustify
            End Get
            Set(ByVal v As Integer)
                ForEachCell(Sub(cell) cell.HoriJustify = v)
            End Set
        End Property

        Public Property TableBorder As OpenOfficeTableBorder
            Get
                Return First.TableBorder
            End Get
            Set(ByVal v As OpenOfficeTableBorder)
                ' Every cell stores the whole border struct here, whereas Calc applies the outer
                ' lines to the edges of the range and the inner lines between its cells.
                ForEachCell(Sub(cell) cell.TableBorder = v)
            End Set
        End Property

    End Class

    Public Class OpenOfficeTableColumns
        Private ReadOnly _Items As New Dictionary(Of Integer, OpenOfficeTableColumn)
        Public Function getByIndex(ByVal index As Integer) As OpenOfficeTableColumn
            Dim col As OpenOfficeTableColumn = Nothing
            If Not _Items.TryGetValue(index, col) Then
                col = New OpenOfficeTableColumn()
                _Items(index) = col
            End If
            Return col
        End Function
    End Class

    Public Class OpenOfficeTableColumn
        Public Property OptimalWidth As Boolean
    End Class

End Namespace
