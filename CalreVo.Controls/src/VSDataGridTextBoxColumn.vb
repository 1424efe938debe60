' Draws, prints and formats read-only DataGrid text cells by column kind: strings, integers,
' decimals or percents, dates, minute counts and booleans shown as icons. The kind comes from
' ColumnType, which the DataColumnType setter can also derive from a .NET type. Paint and
' PrintCell each build a VSFormatCellEventArgs, raise CellFormat so handlers can change brushes,
' font, image or visibility, then hand the cell to f_DrawCell. f_DrawCell picks a formatter that
' builds a cached number or date pattern once, on first use, in f_Init_BoxFormat. Paint also
' records the column's left edge and raises LocationChanged whenever that edge moves between
' paints.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Resources

Public Class VSDataGridTextBoxColumn
    Inherits DataGridTextBoxColumn

#Region " Declarations "
    Public Event CellFormat As VSFormatCellEventHandler
    Public Event LocationChanged As VSGridColumnMovedEventHandler

    ''' <summary>
    ''' Table number passed through to the event args only; the single-argument constructor leaves
    ''' it at 0.
    ''' </summary>
    Private _Table As Integer = 0
    Private _ColumnIndex As Integer
    Private _ImageList As ImageList
    ''' <summary>
    ''' Three boolean images: index 0 for false, 1 for true, 2 for true on the current row; a slot
    ''' left Nothing is simply not drawn.
    ''' </summary>
    Private _BoolImage(2) As Image
    ''' <summary>
    ''' Set once by f_LoadBoolIcons, so the icon set matches the grid line style at the first
    ''' boolean cell drawn and is not reloaded after that.
    ''' </summary>
    Private _ImageLoaded As Boolean = False
    Private _ColumnType As eTextBoxColumnType
    Private _DataColumnType As System.Type = Nothing
    ''' <summary>
    ''' Shared by TextAlignment, LineAlignment and every DrawString in f_DrawCell, so changing
    ''' either property affects all later cells of this column.
    ''' </summary>
    Protected _StringFormat As StringFormat
    Private _LeftUnit As String = ""
    Private _RightUnit As String = ""
    ''' <summary>
    ''' Format pattern cached by f_Init_BoxFormat; it is rebuilt only after ThousandsVisible,
    ''' LeftUnit or RightUnit clear _FormatLoaded.
    ''' </summary>
    Private _BoxFormat As String = ""
    Private _ExportFormat As String = ""
    Private _ExportVisible As Boolean = True
    Private _FormatLoaded As Boolean = False
    Private _ZeroValue As eTextBoxZero
    Private _ThousandsVisible As Boolean = False
    Protected _DBNullVisible As Boolean = False
    Protected _ValueVisible As Boolean = True
    Private _FilterVisible As Boolean = True
    Private _SumVisible As Boolean = False
    Private _SumLeftText As String = ""
    Private _SumRightText As String = ""
    Private _DecimalDigits As Integer
    Private _Autosize As Boolean = False
    Private _MinWidth As Integer = 0
    ''' <summary>
    ''' X position of the cell bounds at the last Paint, compared on the next Paint to detect that
    ''' the column moved.
    ''' </summary>
    Private _Left As Integer = 0
    ''' <summary>
    ''' Sentinel date: a cell equal to this value is drawn blank by f_Format_Date.
    ''' </summary>
    Private _MinDate As DateTime
#End Region

#Region " Constructor "
    Public Sub New(ByVal Table As Integer, ByVal Column As Integer)
        ' Chains to the single-argument constructor first, so all defaults are in place before the
        ' table number is stored.
        Me.New(Column)
        _Table = Table
    End Sub

    Public Sub New(ByVal p_ColumnIndex As Integer)
        ' Columns start read-only, and Edit only opens the editor when ReadOnly has been turned
        ' off.
        MyBase.ReadOnly = True
        _ColumnIndex = p_ColumnIndex
        _ColumnType = eTextBoxColumnType.String
        _ImageList = Nothing
        _StringFormat = New StringFormat()
        With _StringFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        ' By default a zero integer, decimal or minute value is drawn as an empty cell.
        _ZeroValue = eTextBoxZero.ZeroYesHide
        _DecimalDigits = 2
        _Left = 0
        _MinDate = DateTime.MinValue
    End Sub
#End Region

#Region " Properties "
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal Value As ImageList)
            _ImageList = Value
        End Set
    End Property

    Public Property ColumnType() As eTextBoxColumnType
        Get
            Return _ColumnType
        End Get
        Set(ByVal Value As eTextBoxColumnType)
            _ColumnType = Value
        End Set
    End Property

    Friend Property ColumnIndex() As Integer
        Get
            Return _ColumnIndex
        End Get
        Set(ByVal Value As Integer)
            _ColumnIndex = Value
        End Set
    End Property

    Public Property DataColumnType() As System.Type
        Get
            Return _DataColumnType
        End Get
        Set(ByVal Value As System.Type)
            _DataColumnType = Value
            ' Maps the data type onto a display kind: Byte, Int16, Int32 and Int64 become Integer;
            ' Decimal and Double become Decimal; Boolean and DateTime map to themselves; any other
            ' type, Nothing included, falls back to String.
            If Value Is System.Type.GetType("System.Boolean") Then
                _ColumnType = eTextBoxColumnType.Boolean
            ElseIf Value Is System.Type.GetType("System.Byte") Then
                _ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Int16") Then
                _ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Int32") Then
                _ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Int64") Then
                _ColumnType = eTextBoxColumnType.Integer
            ElseIf Value Is System.Type.GetType("System.Decimal") Then
                _ColumnType = eTextBoxColumnType.Decimal
            ElseIf Value Is System.Type.GetType("System.Double") Then
                _ColumnType = eTextBoxColumnType.Decimal
            ElseIf Value Is System.Type.GetType("System.DateTime") Then
                _ColumnType = eTextBoxColumnType.Date
            Else
                _ColumnType = eTextBoxColumnType.String
            End If
        End Set
    End Property

    Public Property DecimalDigits() As Integer
        Get
            Return _DecimalDigits
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 0 to 10 are not clamped but reset to 0, so setting 12 gives no
            ' decimal places.
            If Value >= 0 And Value <= 10 Then
                _DecimalDigits = Value
            Else
                _DecimalDigits = 0
            End If
        End Set
    End Property

    Public Property ZeroValue() As eTextBoxZero
        Get
            Return _ZeroValue
        End Get
        Set(ByVal Value As eTextBoxZero)
            _ZeroValue = Value
        End Set
    End Property

    Public Property ThousandsVisible() As Boolean
        Get
            Return _ThousandsVisible
        End Get
        Set(ByVal Value As Boolean)
            _ThousandsVisible = Value
            _FormatLoaded = False
        End Set
    End Property

    Public Property DBNullVisible() As Boolean
        Get
            Return _DBNullVisible
        End Get
        Set(ByVal Value As Boolean)
            _DBNullVisible = Value
        End Set
    End Property

    Public Property FilterVisible() As Boolean
        Get
            Return _FilterVisible
        End Get
        Set(ByVal Value As Boolean)
            _FilterVisible = Value
        End Set
    End Property

    Public Property SumVisible() As Boolean
        Get
            Return _SumVisible
        End Get
        Set(ByVal Value As Boolean)
            _SumVisible = Value
        End Set
    End Property

    Public Property SumLeftText() As String
        Get
            Return _SumLeftText
        End Get
        Set(ByVal Value As String)
            _SumLeftText = Value
        End Set
    End Property

    Public Property SumRightText() As String
        Get
            Return _SumRightText
        End Get
        Set(ByVal Value As String)
            _SumRightText = Value
        End Set
    End Property

    Public Property LeftUnit() As String
        Get
            Return _LeftUnit
        End Get
        Set(ByVal Value As String)
            _LeftUnit = Value
            _FormatLoaded = False
        End Set
    End Property

    Public Property RightUnit() As String
        Get
            Return _RightUnit
        End Get
        Set(ByVal Value As String)
            _RightUnit = Value
            _FormatLoaded = False
        End Set
    End Property

    Public Property TextAlignment() As StringAlignment
        Get
            Return _StringFormat.Alignment
        End Get
        Set(ByVal Value As StringAlignment)
            _StringFormat.Alignment = Value
        End Set
    End Property

    Public Property LineAlignment() As StringAlignment
        Get
            Return _StringFormat.LineAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _StringFormat.LineAlignment = Value
        End Set
    End Property

    Public Property Autosize() As Boolean
        Get
            Return _Autosize
        End Get
        Set(ByVal Value As Boolean)
            _Autosize = Value
        End Set
    End Property

    Public Property MinWidth() As Integer
        Get
            Return _MinWidth
        End Get
        Set(ByVal Value As Integer)
            _MinWidth = Value
        End Set
    End Property

    Public ReadOnly Property Left() As Integer
        Get
            Return _Left
        End Get
    End Property

    Public Property MinDate() As DateTime
        Get
            Return _MinDate
        End Get
        Set(ByVal value As DateTime)
            _MinDate = value
        End Set
    End Property

    Public Property ValueVisible() As Boolean
        Get
            Return _ValueVisible
        End Get
        Set(ByVal Value As Boolean)
            _ValueVisible = Value
        End Set
    End Property

    Public Property ExportFormat() As String
        Get
            Return _ExportFormat
        End Get
        Set(ByVal Value As String)
            _ExportFormat = Value
        End Set
    End Property

    Public Property ExportVisible() As Boolean
        Get
            Return _ExportVisible
        End Get
        Set(ByVal Value As Boolean)
            _ExportVisible = Value
        End Set
    End Property
#End Region

    Private Sub f_LoadBoolIcons()
        Dim bm1 As Icon
        Dim bm2 As Icon
        Dim bm3 As Icon
        Dim rm As ResourceManager

        ' Images are looked up by name in the assembly's embedded resource set; a missing name
        ' leaves its slot Nothing.
        rm = New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
        ' With solid grid lines the borderless check images are used and slot 0 stays empty, so
        ' false cells show nothing; otherwise boxed images fill all three slots.
        If DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
            _BoolImage(0) = Nothing
            bm1 = rm.GetObject("Check16_NoBox")
            If bm1 Is Nothing Then
                _BoolImage(1) = Nothing
            Else
                _BoolImage(1) = bm1.ToBitmap()
            End If
            bm2 = rm.GetObject("ReverseCheck16_NoBox")
            If bm2 Is Nothing Then
                _BoolImage(2) = Nothing
            Else
                _BoolImage(2) = bm2.ToBitmap()
            End If
        Else
            bm1 = rm.GetObject("NoCheck")
            If bm1 Is Nothing Then
                _BoolImage(0) = Nothing
            Else
                _BoolImage(0) = bm1.ToBitmap()
            End If
            bm2 = rm.GetObject("Check")
            If bm2 Is Nothing Then
                _BoolImage(1) = Nothing
            Else
                _BoolImage(1) = bm2.ToBitmap()
            End If
            bm3 = rm.GetObject("ReverseCheck")
            If bm3 Is Nothing Then
                _BoolImage(2) = Nothing
            Else
                _BoolImage(2) = bm3.ToBitmap()
            End If
        End If
        _ImageLoaded = True
    End Sub

    Private Sub f_Init_BoxFormat()
        ' Marked loaded before building, so the formatters call this once and then reuse
        ' _BoxFormat.
        _FormatLoaded = True
        ' A non-empty Format inherited from DataGridTextBoxColumn wins over everything built
        ' below, including the units.
        If Format.Length > 0 Then
            _BoxFormat = Format
        Else
            Select Case _ColumnType
                Case eTextBoxColumnType.Integer
                    If _ThousandsVisible Then
                        _BoxFormat = New String("#,0".ToCharArray())
                    Else
                        _BoxFormat = New String("0".ToCharArray())
                    End If
                    ' Units are wrapped in double quotes so the format treats them as literal
                    ' text, e.g. RightUnit "kg" gives the pattern 0 "kg" and 12 prints as 12 kg.
                    If _LeftUnit.Length > 0 Then _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                    If _RightUnit.Length > 0 Then _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                Case eTextBoxColumnType.Decimal, eTextBoxColumnType.Pourcent
                    If _ThousandsVisible Then
                        ' The pattern is padded with zeros to the requested places: with
                        ' DecimalDigits 2, "#,0." is padded to six characters, giving "#,0.00",
                        ' and 1234.567 prints as 1,234.57; without thousands, "0." is padded to
                        ' four, giving "0.00".
                        _BoxFormat = New String("#,0.".ToCharArray()).PadRight(_DecimalDigits + 4, "0"c)
                    Else
                        _BoxFormat = New String("0.".ToCharArray()).PadRight(_DecimalDigits + 2, "0"c)
                    End If
                    If _LeftUnit.Length > 0 Then _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                    If _RightUnit.Length > 0 Then _BoxFormat = _BoxFormat & " """ & _RightUnit & """"
                Case eTextBoxColumnType.Date
                    ' "d" is the current culture's short date pattern.
                    _BoxFormat = "d"
                Case Else
                    ' String, Text, Boolean and MinTimeSpan columns get an empty pattern; for
                    ' MinTimeSpan this selects the hours:minutes fallback in f_Format_MinTimeSpan.
                    _BoxFormat = ""
            End Select
        End If
    End Sub

    Private Function f_Format_Integer(ByVal [Value] As String) As String
        Dim IntegerValue As Long
        Dim ThisCell As String

        If Not _FormatLoaded Then f_Init_BoxFormat()
        ' Non-numeric text, such as an empty string from a DBNull cell, is drawn as blank rather
        ' than raising a conversion error.
        If IsNumeric([Value]) Then
            ' CLng rounds to even, so "2.5" shows as 2 and "3.5" as 4.
            IntegerValue = CLng([Value])
            ' Zero is hidden only in ZeroYesHide mode; other modes format it with the pattern like
            ' any other number.
            If IntegerValue = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                ThisCell = ""
            Else
                ThisCell = IntegerValue.ToString(_BoxFormat)
            End If
        Else
            ThisCell = ""
        End If
        Return ThisCell
    End Function

    Private Function f_Format_Decimal(ByVal [Value] As String) As String
        Dim DecValue As Decimal
        Dim ThisCell As String

        If Not _FormatLoaded Then f_Init_BoxFormat()
        If IsNumeric([Value]) Then
            DecValue = CDec([Value])
            ' Same zero rule as integers; the comparison is exact, so 0.001 is still shown, as
            ' 0.00 with two decimal places.
            If DecValue = 0D AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                ThisCell = ""
            Else
                ThisCell = DecValue.ToString(_BoxFormat)
            End If
        Else
            ThisCell = ""
        End If
        Return ThisCell
    End Function

    Private Function f_Format_Date(ByVal [Value] As String) As String
        Dim DateValue As Date
        Dim ThisCell As String

        If Not _FormatLoaded Then f_Init_BoxFormat()
        If IsDate([Value]) Then
            DateValue = CDate([Value])
            ' Blank when the date equals MinDate, which defaults to DateTime.MinValue; text that
            ' is not a date is also blank.
            If DateValue = _MinDate Then
                ThisCell = ""
            Else
                ThisCell = DateValue.ToString(_BoxFormat)
            End If
        Else
            ThisCell = ""
        End If
        Return ThisCell
    End Function

    Private Function f_Format_MinTimeSpan(ByVal [Value] As String) As String
        Dim MinValue As Decimal
        Dim ThisCell As String

        If Not _FormatLoaded Then f_Init_BoxFormat()
        If IsNumeric([Value]) Then
            MinValue = CDec([Value])
            If MinValue = 0D AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                ThisCell = ""
            Else
                ' The cell value is a count of minutes turned into a TimeSpan.
                Dim dtTime As TimeSpan = System.TimeSpan.FromMinutes(CDbl(MinValue))
                If _BoxFormat.Trim().Length > 0 Then
                    ' A pattern taken from Format is used as a composite format string with the
                    ' TimeSpan as argument 0.
                    ThisCell = String.Format(_BoxFormat, dtTime)
                Else
                    ' Whole hours are not wrapped at 24: 135 minutes gives 2.25 hours, floored to
                    ' 2, plus minutes 15, so "2:15"; 1500 minutes gives "25:00".
                    ThisCell = Math.Floor(dtTime.TotalHours).ToString() & ":" & dtTime.Minutes.ToString().PadLeft(2, "0"c)
                End If
            End If
        Else
            ThisCell = ""
        End If
        Return ThisCell
    End Function

    Friend Overridable Sub f_DrawCell(ByVal g As Graphics, ByVal e As VSFormatCellEventArgs, ByVal p_CellBounds As Rectangle, ByVal p_CellValue As Object)
        Dim Img As Rectangle
        Dim Selector As Integer

        ' The background is filled first, so hidden or DBNull cells still clear what was drawn
        ' there before.
        g.FillRectangle(e.BackBrush, p_CellBounds)
        ' Two visibility switches: the column-wide ValueVisible and the per-cell e.ValueVisible
        ' that CellFormat handlers can clear; if either is off, only the background is drawn.
        If _ValueVisible Then
            If Not e.ValueVisible Then Exit Sub
            ' With DBNullVisible off, DBNull falls through to the formatters, where its empty text
            ' yields a blank cell.
            If _DBNullVisible AndAlso IsDBNull(p_CellValue) Then
                g.DrawString("<DBNull>", e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
            Else
                Select Case _ColumnType
                    Case eTextBoxColumnType.String, eTextBoxColumnType.Text
                        g.DrawString(p_CellValue.ToString(), e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
                    Case eTextBoxColumnType.Integer
                        g.DrawString(f_Format_Integer(p_CellValue.ToString()), e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
                    Case eTextBoxColumnType.Decimal, eTextBoxColumnType.Pourcent
                        g.DrawString(f_Format_Decimal(p_CellValue.ToString()), e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
                    Case eTextBoxColumnType.Date
                        g.DrawString(f_Format_Date(p_CellValue.ToString()), e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
                    Case eTextBoxColumnType.MinTimeSpan
                        g.DrawString(f_Format_MinTimeSpan(p_CellValue.ToString()), e.TextFont, e.ForeBrush, p_CellBounds, _StringFormat)
                    Case eTextBoxColumnType.Boolean
                        If Not _ImageLoaded Then f_LoadBoolIcons()
                        ' A 16 by 16 image, centred horizontally and aligned to the top of the
                        ' cell.
                        Img = New Rectangle(p_CellBounds.X + (p_CellBounds.Width - 16) \ 2, p_CellBounds.Y, 16, 16)
                        If IsDBNull(p_CellValue) Then Exit Sub
                        If TypeOf (p_CellValue) Is String Then
                            ' Strings "true" and "false" in any case map directly; other text and
                            ' non-string values go through Val and Abs, so -1 selects 1.
                            Select Case CStr(p_CellValue).ToLower()
                                Case "false"
                                    Selector = 0
                                Case "true"
                                    Selector = 1
                                Case Else
                                    Selector = CInt(Math.Abs(Val(p_CellValue)))
                            End Select
                        Else
                            Selector = CInt(Math.Abs(Val(p_CellValue)))
                        End If
                        ' A true value on the current row switches to the reverse-check image in
                        ' slot 2.
                        If (Selector = 1) And (e.RowState = eDataGridRowState.Current) Then Selector = 2
                        If _BoolImage(Selector) IsNot Nothing Then g.DrawImage(_BoolImage(Selector), Img)
                End Select
            End If
        End If
    End Sub

    Public Sub PrintHeader(ByVal g As Drawing.Graphics, ByRef p_HeaderBounds As Rectangle, ByVal p_HeaderFont As Font)
        Dim foreBrush As New SolidBrush(Color.Black)
        Dim headerFormat As New StringFormat
        Dim headerTextValue As Object = HeaderText

        ' The bounds are passed ByRef so the caller gets the height used for the header and can
        ' step down by it. The grid's font height is read directly: on Mono the column's FontHeight is -1.
        p_HeaderBounds.Height = DataGridTableStyle.DataGrid.Font.Height
        With headerFormat
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        ' HeaderText is drawn centred both ways with black text, ignoring the column's own
        ' alignment.
        g.DrawString(headerTextValue.ToString(), p_HeaderFont, foreBrush, p_HeaderBounds, headerFormat)
        foreBrush.Dispose()
        headerFormat.Dispose()
    End Sub

    Public Sub PrintCell(ByVal g As Drawing.Graphics, ByRef p_CellBounds As Rectangle, ByVal p_CellValue As Object, ByVal p_RowNum As Integer)
        Dim e As VSFormatCellEventArgs
        ' Printing uses fixed white background and black text brushes, which CellFormat handlers
        ' can replace through the event args.
        Dim backBrush As New SolidBrush(Color.White)
        Dim foreBrush As New SolidBrush(Color.Black)
        Dim Image1 As Image
        Dim Image2 As Rectangle

        e = New VSFormatCellEventArgs(_Table, _ColumnIndex, p_RowNum, DataGridTableStyle.DataGrid.Font, backBrush, foreBrush)
        RaiseEvent CellFormat(Me, e)
        ' The ByRef height becomes the height of the font chosen by the handlers, measured on the
        ' print Graphics, so the caller can step down by it.
        p_CellBounds.Height = CInt(e.TextFont.GetHeight(g))
        ' When an image list is set, only the image is printed at the left edge at its own width,
        ' and the cell value is not drawn; otherwise the normal cell drawing runs.
        If _ImageList IsNot Nothing AndAlso Not IsDBNull(e.ImageIndex) Then
            If e.ImageIndex > -1 AndAlso e.ImageIndex < _ImageList.Images.Count Then
                Image1 = _ImageList.Images(e.ImageIndex)
                Image2 = New Rectangle(p_CellBounds.X, p_CellBounds.Y, Image1.Size.Width, p_CellBounds.Height)
                g.DrawImage(Image1, Image2)
            End If
        Else
            f_DrawCell(g, e, p_CellBounds, p_CellValue)
        End If
        ' A font supplied by a CellFormat handler belongs to this call and is disposed here; the
        ' grid's own font is left alone.
        If e.TextFont IsNot DataGridTableStyle.DataGrid.Font Then e.TextFont.Dispose()
        backBrush.Dispose()
        foreBrush.Dispose()
    End Sub

    Protected Overloads Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)

        ' Editing is skipped entirely while the column is read-only, the constructor's default.
        If Not MyBase.ReadOnly Then MyBase.Edit(Source, Rownum, Bounds, [ReadOnly], InstantText, CellIsVisible)

    End Sub

    ''' <summary>
    ''' Does nothing here; it is Overridable so derived columns can supply their own refresh.
    ''' </summary>
    Friend Overridable Sub Refresh()
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Drawing.Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backbrush As System.Drawing.Brush, ByVal forebrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim e As VSFormatCellEventArgs
        Dim args2 As VSGridColumnMovedEventArgs
        Dim Image1 As Image
        Dim Image2 As Rectangle

        e = New VSFormatCellEventArgs(_Table, _ColumnIndex, rowNum, DataGridTableStyle.DataGrid.Font, backbrush, forebrush)
        RaiseEvent CellFormat(Me, e)
        ' Compares the current X with the last painted X; a change raises LocationChanged with the
        ' new X, e.g. after a column before this one is resized. The first paint at X = 0 raises
        ' nothing, since _Left starts at 0.
        If _Left <> bounds.X Then
            _Left = bounds.X
            args2 = New VSGridColumnMovedEventArgs(_ColumnIndex, _ColumnIndex, bounds.X)
            RaiseEvent LocationChanged(Me, args2)
        Else
            _Left = bounds.X
        End If
        If _ImageList IsNot Nothing AndAlso Not IsDBNull(e.ImageIndex) Then
            If e.ImageIndex > -1 AndAlso e.ImageIndex < _ImageList.Images.Count Then
                Image1 = _ImageList.Images(e.ImageIndex)
                Image2 = New Rectangle(bounds.X, bounds.Y, Image1.Size.Width, bounds.Height)
                ' The image area gets the grid's brush when the handler asked for base drawing,
                ' otherwise the handler's brush.
                If e.UseBaseClassDrawing Then
                    g.FillRectangle(backbrush, Image2)
                Else
                    g.FillRectangle(e.BackBrush, Image2)
                End If
                g.DrawImage(Image1, Image2)
                ' The image area is removed from the bounds, and the remaining area is then filled
                ' with the handler's background; no cell text is drawn in this branch.
                bounds.X = bounds.X + Image2.Width
                bounds.Width = bounds.Width - Image2.Width
            End If
            g.FillRectangle(e.BackBrush, bounds)
        Else
            If e.UseBaseClassDrawing Then
                ' Base drawing leaves the cell to DataGridTextBoxColumn, bypassing the formatters
                ' and the boolean icons.
                MyBase.Paint(g, bounds, source, rowNum, backbrush, forebrush, alignToRight)
            Else
                ' Custom drawing reads the row value from the CurrencyManager and uses the
                ' formatting and visibility rules of f_DrawCell.
                f_DrawCell(g, e, bounds, GetColumnValueAtRow(source, rowNum))
            End If
        End If
        ' Same font ownership rule as in PrintCell: a handler-supplied font is disposed after each
        ' paint.
        If e.TextFont IsNot DataGridTableStyle.DataGrid.Font Then e.TextFont.Dispose()
    End Sub

End Class
