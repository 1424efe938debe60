' Provides keyboard type-ahead row search, row range selection helpers, and the routines that draw
' the grid onto a print page, plus a second block of public properties for selection lists and
' overall sizes. The printing routines share state on the instance: the print event object _ePrint
' whose Graphics is drawn on, the vertical cursor _CurrentYPrint, the left and right edges
' _LeftXPrint and _RightXPrint, _PageBounds, and _DisplayIndexTable, which maps a display position
' to a column index. f_PrintHeaders must run first on each page because it sets _RightXPrint,
' which f_PrintLine needs. f_PrintRow then draws each row and adds to _ReportSum and _BreakSum,
' f_PrintBreakSum prints and resets the break totals, and f_PrintReportSum prints the report
' totals without resetting them. Every routine lays out the row-header columns first, then the
' visible columns in display order, and cuts them off at the page's right edge.
Option Explicit On
Imports System.Linq
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing, System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports ClosedXML.Excel
Partial Public Class VSDataGridView
    Inherits DataGridView

#Region "Props and Vars"

    'Variables recherche touche clavier

    'Impression

    'Sommes Générales

    'Sommes verticales en bas de grille

    'impression


    'Index Tableau pour sauvegarde ecran colonnes permutée

    'sauvegarde autorisation liée a gestion p-copier-couper coller

    'Liste conservant les sections sélectionnées par le user

    'Type de sélection choisie par le user
    'Choix du type de sélection automatique par seul clic droit

    'reclasse en tete la colonne d'origine du copier ou coller

#End Region
#Region "Private methods"

    ''' <summary>
    ''' The search row is reset only when the column changes, so calling this again on the same
    ''' column keeps the position. Setting the remembered key to a space means the first real key
    ''' typed afterwards differs from it, so f_KeySearch_Go restarts from the top of the column; a
    ''' typed space would instead continue after _KeySearchRow.
    ''' </summary>
    Private Sub f_KeySearch_Init(ByVal p_Column As Integer)

        'A l'init, on considere avoir deja tapé la lettre
        'suivante pour qu'elle soit recherchée en second s'il y a lieu
        If p_Column <> _KeySearchColumn Then
            _KeySearchRow = -1
            _KeySearchColumn = p_Column
        End If
        _KeySearchChar = " "c

    End Sub

    ''' <summary>
    ''' Finds the next row after _KeySearchRow whose text in _KeySearchColumn starts with the key,
    ''' wrapping round to the rows before it, then selects that row and remembers it. Example with
    ''' rows "apple", "bob", "avocado": pressing 'a' selects row 0, pressing it again selects row 2,
    ''' and a third press finds nothing in rows 3 and up, so the wrap loop over rows 0..1 selects
    ''' row 0.
    ''' </summary>
    Private Sub f_KeySearch_Go(ByVal p_KeyChar As Char)

        Dim i As Int32
        Dim intStart As Int32
        Dim intFirstOccurRow As Int32

        ' A column of -1 means no search column has been set, so there is nothing to search.
        If _KeySearchColumn = -1 Then Exit Sub

        'Si changement de touche, on reinit
        'le test à la première ligne
        If Char.IsLetter(p_KeyChar) Then p_KeyChar = Char.ToLower(p_KeyChar)
        If p_KeyChar <> _KeySearchChar Then
            _KeySearchRow = -1
            _KeySearchChar = p_KeyChar
        End If

        intFirstOccurRow = -1

        ' On a fresh key _KeySearchRow is -1, so this loop covers every row; when the last match
        ' was the final row it is skipped and only the wrap search runs.
        If _KeySearchRow < RowCount - 1 Then
            For intStart = _KeySearchRow + 1 To RowCount - 1
                ' DBNull and Nothing cells are skipped before the value is converted to String, so
                ' empty cells never match and never fail the conversion.
                If Not IsDBNull(Me(_KeySearchColumn, intStart).Value) AndAlso _
                    Me(_KeySearchColumn, intStart).Value IsNot Nothing AndAlso _
                    CType(Me(_KeySearchColumn, intStart).Value, String) _
                    .ToLower.StartsWith(p_KeyChar) Then
                    intFirstOccurRow = intStart
                    Exit For
                End If
            Next
        End If

        'recherche depuis debut
        If intFirstOccurRow = -1 AndAlso _KeySearchRow > 0 Then

            For i = 0 To _KeySearchRow - 1
                If Not IsDBNull(Me(_KeySearchColumn, i).Value) AndAlso _
                Me(_KeySearchColumn, i).Value IsNot Nothing AndAlso _
                CType(Me(_KeySearchColumn, i).Value, String) _
                .ToLower.StartsWith(p_KeyChar) Then
                    intFirstOccurRow = i
                    Exit For
                End If
            Next
        End If

        If intFirstOccurRow > -1 Then
            ' The found row becomes the start point, so the next press of the same key moves on to
            ' the following match.
            _KeySearchRow = intFirstOccurRow
            Me.Item(intFirstOccurRow).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Unselects every row between the two indexes inclusive, whichever index is larger; for
    ''' example (5, 2) and (2, 5) both clear rows 2 to 5.
    ''' </summary>
    Private Sub f_UnSelectRange(ByVal p_BeginIndex As Integer, ByVal p_EndIndex As Integer)

        Dim i As Integer

        'unselect
        If p_BeginIndex < p_EndIndex THEn
            For i = p_BeginIndex To p_EndIndex
                MyBase.Rows(i).Selected = False
            Next
        ElseIf p_BeginIndex = p_EndIndex Then
            MyBase.Rows(p_BeginIndex).Selected = False
        Else
            For i = p_EndIndex To p_BeginIndex
                MyBase.Rows(i).Selected = False
            Next
        End If

    End Sub

    ''' <summary>
    ''' Selects every row between the two indexes inclusive, whichever index is larger, using the
    ''' same three cases as f_UnSelectRange.
    ''' </summary>
    Private Sub f_SelectRange(ByVal p_BeginIndex As Integer, ByVal p_EndIndex As Integer)

        Dim i As Integer

        'select
        If p_BeginIndex < p_EndIndex THEn
            For i = p_BeginIndex To p_EndIndex
                MyBase.Rows(i).Selected = True
            Next
        ElseIf p_BeginIndex = p_EndIndex Then
            MyBase.Rows(p_BeginIndex).Selected = True
        Else
            For i = p_EndIndex To p_BeginIndex
                MyBase.Rows(i).Selected = True
            Next
        End If

    End Sub

    ''' <summary>
    ''' Changes an existing selection that runs from anchor p_BeginIndex to p_EndIndex so it runs
    ''' from the anchor to the clicked row p_RowIndex, selecting only the rows it gains and
    ''' unselecting only the rows it loses. Example with begin 3 and end 7: a click on 5 unselects
    ''' 6..7, a click on 9 selects 8..9, and a click on 1 selects 1..2 and unselects 4..7, which
    ''' leaves rows 1..3.
    ''' </summary>
    Private Sub f_SelectRange(ByVal p_RowIndex As Integer, ByVal p_BeginIndex As Integer, ByVal p_EndIndex As Integer)

        ''When the CTRL key is held down, change the mouse selection. Don't use SHIFT in this method.

        If p_BeginIndex < p_EndIndex Then
            If p_RowIndex < p_BeginIndex Then
                'select a row greater than the original selection
                f_SelectRange(p_RowIndex, p_BeginIndex - 1)
                f_UnSelectRange(p_BeginIndex + 1, p_EndIndex)
            ElseIf p_RowIndex = p_BeginIndex Then
                'select the first item of the original selection
                f_UnSelectRange(p_BeginIndex + 1, p_EndIndex)
            ElseIf p_RowIndex < p_EndIndex Then
                'select a row within the original selection that is not the first item in the selection
                f_UnSelectRange(p_RowIndex + 1, p_EndIndex)
            ElseIf p_RowIndex = p_EndIndex Then
                'do nothing
            Else
                'select a row after the original selection
                f_SelectRange(p_EndIndex + 1, p_RowIndex)
            End If
        ElseIf p_BeginIndex = p_EndIndex Then
            ' With a one-row selection, the selection grows from that row toward the clicked row,
            ' and clicking the same row changes nothing.
            If p_RowIndex < p_BeginIndex Then
                'select a row greater than the original selection
                f_SelectRange(p_RowIndex, p_BeginIndex - 1)
            ElseIf p_RowIndex = p_BeginIndex Then
                'do nothing
            Else
                'select a row after the original selection
                f_SelectRange(p_EndIndex + 1, p_RowIndex)
            End If
        Else
            ' This is a selection made upward (begin above end in index). Example with begin 7 and
            ' end 3: a click on 9 selects 8..9 and unselects 3..6; a click on 5 falls to the last
            ' case and unselects 3..4, which leaves rows 5..7.
            If p_RowIndex > p_BeginIndex Then
                'select a row greater than the original selection
                f_SelectRange(p_BeginIndex + 1, p_RowIndex)
                f_UnSelectRange(p_EndIndex, p_BeginIndex - 1)
            ElseIf p_RowIndex = p_BeginIndex Then
                'select the first item of the original selection
                f_UnSelectRange(p_BeginIndex - 1, p_EndIndex)
            ElseIf p_RowIndex < p_EndIndex Then
                'select a row within the original selection that is not the first item in the selection
                f_SelectRange(p_RowIndex, p_EndIndex - 1)
            ElseIf p_RowIndex = p_EndIndex Then
                'do nothing
            Else
                'select a row after the original selection
                f_UnSelectRange(p_EndIndex, p_RowIndex - 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Two DBNull values count as equal and a single DBNull as unequal, so the comparison below
    ''' never sees DBNull. Other values are compared as Objects, so the result depends on their
    ''' runtime types.
    ''' </summary>
    Private Function f_Tool_ColumnEqual(ByVal A As Object, ByVal B As Object) As Boolean

        If A Is DBNull.Value And B Is DBNull.Value Then Return True
        If A Is DBNull.Value Or B Is DBNull.Value Then Return False

        Return A = B

    End Function

    ''' <summary>
    ''' A null provider falls back to the current culture. NumberStyles.Any accepts currency
    ''' symbols, group separators, exponents and parentheses, so in en-US "$1,234.50" gives 1234.5
    ''' and "(12.50)" gives -12.5; only text that fails this parse reaches Val.
    ''' </summary>
    Private Function f_SumValue(ByVal p_Text As Object, ByVal p_Provider As IFormatProvider) As Double
        Dim d As Double
        If Double.TryParse(CStr(p_Text), NumberStyles.Any, If(p_Provider, CultureInfo.CurrentCulture), d) Then Return d
        Return Val(p_Text)
    End Function

    ''' <summary>
    ''' Draws the page heading: the title, an optional subtitle, and the page number when
    ''' p_flag_Page is True (this also increments _PageNum). It then draws the captions of the
    ''' row-header columns and visible columns with group labels above them, moves _CurrentYPrint
    ''' below them, sets _RightXPrint, and draws a rule.
    ''' </summary>
    Private Sub f_PrintHeaders(ByVal p_flag_Page As Boolean)

        Dim ColHeaderBounds As New Rectangle
        Dim r As Boolean
        Dim DrawStringFormat As New StringFormat
        Dim n As String
        Dim s As String
        Dim colnum As Integer
        Dim g As VSDatagridViewHeaderGroup
        Dim l As Integer
        Dim i As Integer
        Dim ic As Integer
        Dim col As VSDataGridViewColumn

        ColHeaderBounds.X = _LeftXPrint

        'print main report title and page # / 1/8 3/8
        ColHeaderBounds.Y = _CurrentYPrint
        ColHeaderBounds.Width = _PageBounds.Width
        ' The title band is one line of the title font, measured on the print Graphics so it
        ' matches the printer's resolution.
        ColHeaderBounds.Height = CInt(_TitleFont.GetHeight(_ePrint.Graphics))
        With DrawStringFormat
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _ePrint.Graphics.DrawString(_Title, _TitleFont, Brushes.Black, ColHeaderBounds, DrawStringFormat)

        ' The subtitle goes one title line lower; the page number then shares the subtitle's band,
        ' because the rectangle has already moved down.
        If _SubTitle.Trim.Length > 0 THEn
            _CurrentYPrint += _TitleFont.GetHeight(_ePrint.Graphics)
            ColHeaderBounds.X = _LeftXPrint
            ColHeaderBounds.Y = _CurrentYPrint
            ColHeaderBounds.Width = _PageBounds.Width
            ColHeaderBounds.Height = CInt(_TitleFont.GetHeight(_ePrint.Graphics))
            _ePrint.Graphics.DrawString(_SubTitle, _TitleFont, Brushes.Black, ColHeaderBounds, DrawStringFormat)
        End If

        If p_flag_Page THEn
            _PageNum += 1
            s = "Page " & _PageNum.ToString
            DrawStringFormat.Alignment = StringAlignment.Far
            _ePrint.Graphics.DrawString(s, Me.Font, Brushes.Black, ColHeaderBounds, DrawStringFormat)
            ' A page heading leaves three band heights before the captions; without page numbering
            ' the gap is one band height plus 3.
            _CurrentYPrint += (ColHeaderBounds.Height * 3)
        Else
            _CurrentYPrint += (ColHeaderBounds.Height + 3)
        End If

        ColHeaderBounds.X = _LeftXPrint
        ColHeaderBounds.Y = _CurrentYPrint
        ' Width starts at 0 so the first X += Width leaves X at the left edge; after that each
        ' step moves X past the previous column.
        ColHeaderBounds.Width = 0
        ColHeaderBounds.Height = Me.ColumnHeadersHeight

        With DrawStringFormat
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        ' When groups exist, captions move down 20 units, which leaves a band for the group labels
        ' drawn at Y - 20.
        If GroupExiste() THen
            ColHeaderBounds.Y += 20
        End If

        colnum = 0
        n = -1
        l=0

        ' Row-header columns come first and print their Name; colnum counts them.
        For Each col In RowTemplate.HeaderCell.Columns.Values

            colnum += 1
            ColHeaderBounds.X += ColHeaderBounds.Width
            r = False

            ' A column whose left edge is already past the page is not drawn. One that crosses the
            ' right edge is narrowed to fit and ends the loop; for example X 700, width 150 and
            ' right edge 800 give width 100 and then stop.
            If ColHeaderBounds.X > _PageBounds.Right Then Exit For
            ColHeaderBounds.Width = col.Width

            If ColHeaderBounds.X + ColHeaderBounds.Width > _PageBounds.Right THEn
                ColHeaderBounds.Width = _PageBounds.Right - ColHeaderBounds.X
                r = True
            End If

            _ePrint.Graphics.DrawString( _
                col.Name, _
                col.HeaderCell.InheritedStyle.Font, _
                Brushes.Black, _
                ColHeaderBounds, _
                DrawStringFormat)

            If r THen Exit For

        Next

        l = colnum

        For ic = 0 to Columns.Count-1

            ' Going through _DisplayIndexTable prints columns in on-screen order, even after the
            ' user has reordered them.
            col = Me.Columns(_DisplayIndexTable(ic))

            If CType(col, DataGridViewColumn).Visible THen

                ColHeaderBounds.X += ColHeaderBounds.Width
                r = False

                If ColHeaderBounds.X > _PageBounds.Right Then Exit For
                ColHeaderBounds.Width = col.Width

                If ColHeaderBounds.X + ColHeaderBounds.Width > _PageBounds.Right THEn
                    ColHeaderBounds.Width = _PageBounds.Right - ColHeaderBounds.X
                    r = True
                End If

                _ePrint.Graphics.DrawString(
                    col.HeaderText, _
                    col.HeaderCell.InheritedStyle.Font, _
                    Brushes.Black, _
                    ColHeaderBounds, _
                    DrawStringFormat)


                ' A group label is drawn only at the first visible column of each new group number
                ' (n holds the last one), in that column's rectangle moved up 20, so the label is
                ' as wide as that one column.
                If col.GetHeaderCell.Groupe IsNot Nothing THen
					Dim colr As New Rectangle
					colr = ColHeaderBounds
					colr.Y = colr.Y - 20
                    g = col.GetHeaderCell.Groupe
                    If g.NumGroup <> n THen
                        n = CInt(g.NumGroup)
                        l = colnum - 1
                        For i=0 TO g.ColumnsCount - 1
                            If CType(g.getColumn(CShort(i)), DataGridViewHeaderCell).Visible THen
                                l = l + 1
                            End IF
                        Next
                        _ePrint.Graphics.DrawString( _
                        g.Libelle, _
                        col.HeaderCell.InheritedStyle.Font, _
                        Brushes.Black, _
                        colr, _
                        DrawStringFormat)
                    End If
                End If

                If r THen Exit For
            End If

        Next

        ' _RightXPrint becomes the right edge of the last printed column, capped at the page edge;
        ' f_PrintLine and the sum rows draw up to it.
        _CurrentYPrint += ColHeaderBounds.Height

        ColHeaderBounds.X += ColHeaderBounds.Width
        If ColHeaderBounds.X > _PageBounds.Right THen ColHeaderBounds.X = _PageBounds.Right
        _RightXPrint = ColHeaderBounds.X

        f_PrintLine()

    End Sub

    ''' <summary>
    ''' Draws a rule across the printed width at the current height, then leaves a 3-unit gap. It
    ''' needs _RightXPrint, so f_PrintHeaders must have run on the page first.
    ''' </summary>
    Private Sub f_PrintLine()

        _ePrint.Graphics.DrawLine(Pens.Black, _
            _LeftXPrint, _CurrentYPrint, _
            _RightXPrint, _CurrentYPrint)

        _CurrentYPrint += 3

    End Sub

    ''' <summary>
    ''' Draws one row at _CurrentYPrint, using the row's own height. Row-header cells are drawn
    ''' first from their raw Value, then visible columns in display order from FormattedValue, each
    ''' drawn according to its column type; VSDataGridViewColumn sums are added up, and the cursor
    ''' then moves down by the row height.
    ''' </summary>
    Private Sub f_PrintRow(ByVal p_Row As DataGridViewRow, ByVal p_rownum As Integer)

        Dim bounds As New Rectangle
        Dim r As Boolean
        Dim DrawStringFormat As New StringFormat
        Dim style As DataGridViewCellStyle
        Dim colnum As Integer
        Dim col As DataGridViewColumn
        Dim s As Object
        Dim bt As Bitmap
        Dim btn As Button
        Dim bmp As Bitmap
        Dim chk As CheckBox
        Dim g As Graphics
        Dim bm As Bitmap
        Dim box As ComboBox
        Dim contentSize As size
        Dim colc As VSDataGridViewColumn


        With DrawStringFormat
            .Alignment = StringAlignment.Near 'General
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With

        bounds.X = _LeftXPrint
        bounds.Y = _CurrentYPrint
        bounds.Width = 0
        bounds.Height = p_Row.Height

        For Each colc In RowTemplate.HeaderCell.Columns.Values

            bounds.X += bounds.Width
            r = False

            If bounds.X > _PageBounds.Right Then Exit For
            bounds.Width = colc.Width

            If bounds.X + bounds.Width > _PageBounds.Right THEn
                bounds.Width = _PageBounds.Right - bounds.X
                r = True
            End If

            ' Each row-header column's index picks the row cell to print, and its raw value is
            ' drawn as a String.
            style = p_Row.Cells(colc.index).InheritedStyle

            _ePrint.Graphics.DrawString( _
                CType(p_Row.Cells(colc.index).Value, String), _
                style.Font, _
                Brushes.Black, _
                bounds, _
                DrawStringFormat)

            If r Then Exit For

        Next

       
        For colnum = 0 to Columns.Count-1

            col = Me.Columns(_DisplayIndexTable(colnum))

            If col.Visible THen

                style = p_Row.Cells(_DisplayIndexTable(colnum)).InheritedStyle
                ' FormattedValue makes the printed text match the grid's display format, and the
                ' same value is what gets added to the sums.
                s = p_Row.Cells(_DisplayIndexTable(colnum)).FormattedValue

                bounds.X += bounds.Width
                r = False

                If bounds.X > _PageBounds.Right Then Exit For
                bounds.Width = col.width

                If bounds.X + bounds.Width > _PageBounds.Right THEn
                    bounds.Width = _PageBounds.Right - bounds.X
                    r = True
                End If

                ' A VSDataGridViewColumn is handled by this first branch whatever else it derives
                ' from; it is the only kind that adds to the sums.
                If TypeOf(col) Is VSDataGridViewColumn THEn

                    'print data
                    _ePrint.Graphics.DrawString( _
                        CType(s,String), _
                        style.Font, _
                        Brushes.Black, _
                        bounds, _
                        DrawStringFormat)

                    If CType(col,VSDataGridViewColumn).SumVisible And Not IsDBNull(s) Then

                        If _ReportSumPrinted THen
                            ' Sums are stored by display position (colnum), not by column index,
                            ' so _ReportSum and _BreakSum need at least Columns.Count entries.
                            ' f_PrintBreakSum and f_PrintReportSum read them back by the same
                            ' position. The text is read as a number in the cell's format culture;
                            ' otherwise Val reads a leading number with "." as the decimal point:
                            ' Val("12.5 kg") = 12.5, and text with no leading number adds 0.
                            _ReportSum(colnum) +=f_SumValue(s, style.FormatProvider)
                        End If

                        If _BreakSumPrinted THen
                            _BreakSum(colnum) +=f_SumValue(s, style.FormatProvider)
                        End If

                    End If

                ElseIf TypeOf(col) Is DataGridViewTextBoxColumn _
                    OrElse TypeOf(col) Is DataGridViewLinkColumn THen

                    'print data
                    _ePrint.Graphics.DrawString( _
                        CType(s,String), _
                        style.Font, _
                        Brushes.Black, _
                        bounds, _
                        DrawStringFormat)

                ElseIf TypeOf(col) Is DataGridViewButtonColumn THen

                    ' A temporary Button, as wide as the column and as tall as the row, is drawn
                    ' to a bitmap and placed at the cell's top-left; both are disposed right away.
                    btn = New Button()
                    btn.Text =  s.ToString
                    btn.Size = New Size(col.Width,bounds.Height)
                    bt = New Bitmap(btn.Width, btn.Height)
                    btn.DrawToBitmap(bt, New Rectangle(0, 0, bt.Width, bt.Height))
                    _ePrint.Graphics.DrawImage(bt, New Point(bounds.X, bounds.Y))
                    bt.Dispose()
                    btn.Dispose()

                ElseIf TypeOf(col) Is DataGridViewCheckBoxColumn THen

                    ' A 14 by 14 CheckBox is drawn centred on a white bitmap the size of the cell;
                    ' its state comes from converting the formatted value to Boolean.
                    chk = new CheckBox
                    chk.Size = New Size(14, 14)
                    chk.Checked = CType(s, Boolean)

                    bmp = New Bitmap(bounds.Width, bounds.Height)
                    g = Graphics.FromImage(bmp)

                    g.FillRectangle(Brushes.White, New Rectangle(0, 0, bmp.Width, bmp.Height))

                    chk.DrawToBitmap(bmp, New Rectangle(CInt((bmp.Width - chk.Width) / 2), CInt((bmp.Height - chk.Height) / 2), chk.Width, chk.Height))

                    _ePrint.Graphics.DrawImage(bmp, New Point(bounds.X, bounds.Y))
                    g.Dispose()
                    bmp.Dispose()
                    chk.Dispose()

                ElseIf TypeOf(col) Is DataGridViewComboBoxColumn THen

                    ' An empty ComboBox the size of the cell is drawn as a picture, then the text
                    ' is drawn over it, stopping 16 units short of the right edge to stay clear of
                    ' the drawn box's button area.
                    box = new ComboBox
                    box.Size = New Size(bounds.Width, bounds.Height)
                    bm = New Bitmap( box.Width, box.Height)
                    box.DrawToBitmap(bm, New Rectangle(0, 0, bm.Width, bm.Height))
                    _ePrint.Graphics.DrawImage(bm, New Point(bounds.X, bounds.Y))
                    bm.Dispose()
                    box.Dispose()
                    'Impression du texte par dessus l'image de la combo vide
                    _ePrint.Graphics.DrawString( _
                        s.ToString(), _
                        style.Font, _
                        Brushes.Black, _
                        New RectangleF(bounds.X + 1, bounds.Y, bounds.Width - 16, bounds.Height), _
                        DrawStringFormat)

                ElseIf TypeOf(col) Is DataGridViewImageColumn AndAlso s IsNot Nothing AndAlso TypeOf(s) Is Image THen

                    ' The image keeps its own size and is centred in the cell; a 16 by 16 image in
                    ' a 100 by 30 cell is drawn at offset (42, 7), and a larger image spills past
                    ' the cell.
                    contentSize = CType(s, Image).Size
                    _ePrint.Graphics.DrawImage( _
                        s,
                        New Rectangle(bounds.X + CInt((bounds.Width - contentSize.Width) / 2), bounds.Y + CInt((bounds.Height - contentSize.Height) / 2), CType(s, Image).Width, CType(s, Image).Height))

                End If 

                If r Then Exit For

            End If

        Next

        ' The cursor moves by the row's height whatever was drawn, so the next row starts directly
        ' below.
        _CurrentYPrint += p_Row.Height

    End Sub

    ''' <summary>
    ''' Draws a rule, then an optional label with _BreakSumValue at the left, then each sum-enabled
    ''' column's break total under that column. Each total is set back to 0 once drawn, so the next
    ''' group starts from zero. The cursor then moves down by the tallest band drawn, which is one
    ''' line of the grid font.
    ''' </summary>
    Private Sub f_PrintBreakSum()

        Dim RowBounds As New Rectangle
        Dim DrawStringFormat As New StringFormat
        Dim BreakSumBrush As New SolidBrush(Color.Black)
        Dim colnum As Integer

        Dim col As DataGridViewColumn
        Dim maxheight As Integer
        Dim colv As VSDataGridViewColumn
        Dim colc As VSDataGridViewColumn

        maxheight = 0

        f_PrintLine()

        If _BreakSumText.Length > 0 THen

            RowBounds.X = _LeftXPrint
            RowBounds.Y = _CurrentYPrint
            RowBounds.Width = _ePrint.MarginBounds.Width
            RowBounds.Height = CInt(Font.GetHeight(_ePrint.Graphics))

            With DrawStringFormat
                .Alignment = StringAlignment.Near
                .LineAlignment = StringAlignment.Near
                .Trimming = StringTrimming.EllipsisCharacter
                .FormatFlags = StringFormatFlags.NoWrap
            End With

            _ePrint.Graphics.DrawString(_BreakSumText & " : " & _BreakSumValue.ToString, Font, BreakSumBrush, RowBounds, DrawStringFormat)

            maxheight = RowBounds.Height

        End If

        RowBounds.X = _LeftXPrint
        RowBounds.Y = _CurrentYPrint
        RowBounds.Width = 0
        RowBounds.Height = CInt(Font.GetHeight(_ePrint.Graphics))

        ' X is moved past the total width of the row-header columns while Width stays 0, so the
        ' totals line up under the data columns.
        For Each colc In RowTemplate.HeaderCell.Columns.Values
            RowBounds.X += colc.Width
        Next

        For colnum = 0 to Columns.Count-1

            col = Me.Columns(_DisplayIndexTable(colnum))

            If col.Visible THen

                RowBounds.X = RowBounds.X + RowBounds.Width
                If RowBounds.X > _PageBounds.Right THen Exit For
                RowBounds.Width = col.Width

                If RowBounds.X + RowBounds.Width > _PageBounds.Right THen
                    RowBounds.Width = _PageBounds.Right - RowBounds.X
                End If

                If TypeOf(col) Is VSDataGridViewColumn THen
                    colv = CType(col, VSDataGridViewColumn)

                    If colv.SumVisible Then
                        ' The Double total is turned into text in the current culture's default
                        ' format, not the column's display format.
                        _ePrint.Graphics.DrawString(CType(_BreakSum(colnum), String), Font, BreakSumBrush, RowBounds, DrawStringFormat)
                        _BreakSum(colnum) = 0
                    End If

                    If RowBounds.Height > maxheight Then maxheight = RowBounds.Height
                End If
            End If
        Next
        _CurrentYPrint += maxheight

        BreakSumBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Same layout as f_PrintBreakSum, but the label carries no value and _ReportSum is not reset,
    ''' so totals keep growing across every page printed.
    ''' </summary>
    Private Sub f_PrintReportSum()

        Dim RowBounds As New Rectangle
        Dim DrawStringFormat As New StringFormat
        Dim BreakSumBrush As New SolidBrush(Color.Black)
        Dim colnum As Integer

        Dim colv As VSDataGridViewColumn
        Dim colc As VSDataGridViewColumn
        Dim col As DataGridViewColumn

        Dim maxheight As Integer

        maxheight = 0

        f_PrintLine()

        If _ReportSumText.Length > 0 THen

            RowBounds.X = _LeftXPrint
            RowBounds.Y = _CurrentYPrint
            RowBounds.Width = _ePrint.MarginBounds.Width
            RowBounds.Height = CInt(Font.GetHeight(_ePrint.Graphics))

            With DrawStringFormat
                .Alignment = StringAlignment.Near
                .LineAlignment = StringAlignment.Near
                .Trimming = StringTrimming.EllipsisCharacter
                .FormatFlags = StringFormatFlags.NoWrap
            End With

            _ePrint.Graphics.DrawString(_ReportSumText, Font, BreakSumBrush, RowBounds, DrawStringFormat)

            maxheight = RowBounds.Height

        End If

        RowBounds.X = _LeftXPrint
        RowBounds.Y = _CurrentYPrint
        RowBounds.Width = 0
        RowBounds.Height = CInt(Font.GetHeight(_ePrint.Graphics))

        For Each colc In RowTemplate.HeaderCell.Columns.Values
            RowBounds.X += colc.Width
        Next


        For colnum = 0 to Columns.Count-1

            col = Me.Columns(_DisplayIndexTable(colnum))

            If col.Visible THen

                RowBounds.X += RowBounds.Width

                ' Unlike the break sums, the right-edge cut here uses the margin bounds of _ePrint
                ' rather than _PageBounds.
                If RowBounds.X > _ePrint.MarginBounds.Right Then Exit For
                RowBounds.Width = col.Width

                If RowBounds.X + RowBounds.Width > _ePrint.MarginBounds.Right THen
                    RowBounds.Width = _ePrint.MarginBounds.Right - RowBounds.X
                End If

                If TypeOf(col) Is VSDataGridViewColumn THen
                    colv = CType(col, VSDataGridViewColumn)

                    If colv.SumVisible THen
                        _ePrint.Graphics.DrawString(CType(_ReportSum(colnum), String), Font, Brushes.Black, RowBounds, DrawStringFormat)
                    End If

                    If RowBounds.Height > maxheight THen maxheight = RowBounds.Height

                End If

            End If

        Next

        _CurrentYPrint += maxheight

        BreakSumBrush.Dispose()

    End Sub

    'crée une ligne supplémentaire sous le titre de la grille
    Public Sub AddTitleLine(ByVal pstrTitle As String, Optional ByVal p_Clear As Boolean = False)
		' When p_Clear is True, all earlier lines are replaced by this one.
		If p_Clear Then _lstTitleLine.Clear
        _lstTitleLine.Add(pstrTitle)
    End Sub

    ''' <summary>
    ''' Empties the list of extra title lines.
    ''' </summary>
    Public Sub ClearTitleLine()
        _lstTitleLine.Clear()
    End Sub

#End Region
End Class

Partial Public Class VSDataGridView
    Inherits DataGridView

    ''' <summary>
    ''' Returns the instance's own list, not a copy, so callers see later changes and any changes
    ''' they make affect the grid's list.
    ''' </summary>
    Public ReadOnly Property CurrentSelectionRows As SortedList(Of Int32, Int32)
        Get
            Return _ListSelectionLignes
        End Get
    End Property

    Public ReadOnly Property CurrentSelectionColumns As SortedList(Of Int32, Int32)
        Get
            Return _ListSelectionColonnes
        End Get
    End Property

    ''' <summary>
    ''' Like the row and column lists, this is the live list of selected cells.
    ''' </summary>
    Public ReadOnly Property CurrentSelectionCells As SortedList(Of Int32, sDataGridViewCellCoordinate)
        Get
            Return _ListSelectionCellules
        End Get
    End Property

    ''' <summary>
    ''' True whenever the last recorded selection has any type other than Aucun.
    ''' </summary>
    Public ReadOnly Property IsSelectionAvailable As Boolean
        Get
            Return _sLastSelection.Type <> eDataGridViewTypeSelection.Aucun
        End Get
    End Property

    ''' <summary>
    ''' Overrides Columns
    ''' </summary>
    Public Shadows ReadOnly Property Columns As VSDataGridViewColumnCollection
        Get

            ' Shadows means code holding a VSDataGridView reference, including Me.Columns in this
            ' class, gets _Columns, while code holding a plain DataGridView reference gets the
            ' base collection.
            Return _Columns
        End Get
    End Property

    Public Property AutomaticSelectionOnRightClick As Boolean
        Get
            ' Returns the flag that decides whether a right click alone picks the selection type
            ' automatically.
            Return _blnAutomaticSelectionOnRightClick
        End Get
        Set(ByVal value As Boolean)
            _blnAutomaticSelectionOnRightClick = value
        End Set
    End Property

    Public Property DisplayCopyOriginCell As Boolean
        Get
            ' Returns the flag that decides whether the origin cell of a copy is shown.
            Return _blnDisplayCopyOrigineCell
        End Get
        Set(ByVal value As Boolean)
            _blnDisplayCopyOrigineCell = value
        End Set
    End Property

   ''' <summary>
   ''' Without an access keyword this property is Public, which is the Visual Basic default for
   ''' class members declared with Property.
   ''' </summary>
   Property AllowGridManageCopyPasteCut() As Boolean
        Get
            Return _blnAllowGridManageCopyPasteCut
        End Get
        Set(ByVal Value As Boolean)
            _blnAllowGridManageCopyPasteCut = Value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property AllColumnsWidth As Integer
        Get
            ' Row-header column widths count only when _blnPrintRowHeader is set, and hidden
            ' columns are left out; for example, header columns of 40 and visible columns of 100
            ' and 80 give 220, or 180 without row headers.
            Dim intWidth As Integer = 0
            Dim colc As VSDataGridViewColumn
            Dim i As Integer

            If _blnPrintRowHeader Then
                For Each colc In RowTemplate.HeaderCell.Columns.Values
                    intWidth += colc.Width
                Next
            End If

            For i = 0 To Columns.Count - 1
                If CType(Columns(i), DataGridViewColumn).Visible Then
                    intWidth += Columns(i).Width
                End If
            Next

            Return intWidth
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property AllRowsHeight As Integer
        Get
            ' The template row height times the row count plus three; with 22-unit rows and 10
            ' rows this gives 22 × 13 = 286.
            Return RowTemplate.Height * (f_Get_RowCount() + 3)
        End Get
    End Property

    Public ReadOnly Property Resizing As Boolean
        Get
            ' Returns the _blnresize flag held by the instance.
            Return _blnresize
        End Get
    End Property

End Class
