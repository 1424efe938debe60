' Extends the WinForms DataGrid with a multi-row selection held in a Boolean array indexed by row,
' per-row colouring chosen in SetRowBrushes, click and drag-and-drop handling, header sorting,
' column moving and type-ahead search on a chosen column. The print helpers draw caption, headers,
' rows and running totals onto a PrintPageEventArgs. They share its state through fields (_ePrint,
' the X/Y cursor, page bounds and sums), so they must run only after those fields are set for the
' page. Every export (Excel or OpenOffice by automation, xlsx through ClosedXML, CSV and the VMC
' string format) first calls f_Definir_Tables_Travail to fix _TableStyle, _DataTable and
' _DataRows. It then walks the visible columns flagged for export row by row, and the
' ProcessingStep event reports progress and can cancel the export. _Phase_Tableur records the step
' in progress so that an error message can name it.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports Microsoft.VisualBasic.Constants
Imports System.Drawing.Printing

Partial Public Class VSDataGrid
    Inherits System.Windows.Forms.DataGrid


#Region "Routines d'exportation vers tableurs"
#Region "Objets utilisés lors de la mise en page"
    ''' <summary>
    ''' Column styles that printing and every export walk. f_Definir_Tables_Travail sets it before
    ''' any export reads a column: the first table style for a DataView or DataTable, and the style
    ''' named after the current table for a DataSet.
    ''' </summary>
    Private _TableStyle As DataGridTableStyle
    ''' <summary>
    ''' Working table set by f_Definir_Tables_Travail: the bound table itself, or for a DataView a
    ''' ToTable copy in view order. ExportVMCData reads its rows by position.
    ''' </summary>
    Private _DataTable As DataTable
    ''' <summary>
    ''' Rows in the order they are printed or exported. Export row r reads element r, so the array
    ''' must line up with the count from f_Get_RowCount.
    ''' </summary>
    Private _DataRows() As DataRow
    ''' <summary>
    ''' The page being printed. The print helpers draw on its Graphics, so it must be set for the
    ''' current page before any of them runs.
    ''' </summary>
    Private _ePrint As PrintPageEventArgs
    ''' <summary>
    ''' Left edge of the printed table; the first column of each header, row and total line starts
    ''' here.
    ''' </summary>
    Private _LeftXPrint As Integer = 0
    ''' <summary>
    ''' Right end of the printed table. f_PrintHeaders sets it to the end of the last header drawn,
    ''' clamped to the page's right edge, and f_PrintLine draws its rule up to it, so headers must
    ''' be printed before any rule.
    ''' </summary>
    Private _RightXPrint As Integer = 0
    ''' <summary>
    ''' Vertical print cursor. Each helper draws at this Y and moves it down by the height it used,
    ''' so the calls must follow the page from top to bottom.
    ''' </summary>
    Private _CurrentYPrint As Integer = 0
    ''' <summary>
    ''' Next data row to print across pages; InitPrint sets it back to the first row, together with
    ''' the page number.
    ''' </summary>
    Private _RowNumPrint As Integer = 0
    ''' <summary>
    ''' f_PrintHeaders increments this before drawing it, so after InitPrint the first numbered page
    ''' reads "Page 1".
    ''' </summary>
    Private _PageNum As Integer = 0
    ''' <summary>
    ''' Printable area. A column starting past its Right is skipped, and one crossing it is clipped.
    ''' </summary>
    Private _PageBounds As Rectangle
    ''' <summary>
    ''' While True, SetRowBrushes gives every row the plain or alternating colours, so selection and
    ''' current-row colours don't reach paper.
    ''' </summary>
    Private _flag_Printing As Boolean = False
#End Region
#Region "Edition des sommaires"
    ''' <summary>
    ''' Running totals indexed by column-style position, not export position. f_PrintRow adds to
    ''' them and f_PrintReportSum prints _ReportSum without clearing it. Each array needs an entry
    ''' for every column index once its flag is on.
    ''' </summary>
    Private _ReportSum() As Double
    ''' <summary>
    ''' Sub-totals of the current break group. f_PrintBreakSum prints each summed column and then
    ''' sets it back to zero for the next group.
    ''' </summary>
    Private _BreakSum() As Double
    Private _ReportSumPrinted As Boolean = False
    Private _BreakSumPrinted As Boolean = False
    Private _ReportSumText As String = ""
    Private _BreakSumText As String = ""
    ''' <summary>
    ''' Set through BreakMappingName, whose setter also keeps _flag_Break_Activated in step.
    ''' </summary>
    Private _BreakMappingName As String = ""
    Private _BreakValue As String = ""
    ''' <summary>
    ''' Text shown after the break label, as "label : value", on the sub-total line.
    ''' </summary>
    Private _BreakSumValue As String = ""
    Private _flag_Break_Activated As Boolean = False
    Private _flag_Break_Detected As Boolean = False
#End Region

    ''' <summary>
    ''' Name of the export step in progress, updated as rows and columns are written. The error
    ''' message boxes show it after "--&gt;", so a failure can be traced to a row and column.
    ''' </summary>
    Private _Phase_Tableur As String = ""

    <Category("Impression"), DefaultValue(False), Description("Imprime les totaux.")> Public Property ReportSumPrinted() As Boolean
        Get
            Return _ReportSumPrinted
        End Get
        Set(ByVal Value As Boolean)
            _ReportSumPrinted = Value
        End Set
    End Property
    <Category("Impression"), DefaultValue(False), Description("Imprime les sous-totaux par rupture.")> Public Property BreakSumPrinted() As Boolean
        Get
            Return _BreakSumPrinted
        End Get
        Set(ByVal Value As Boolean)
            _BreakSumPrinted = Value
        End Set
    End Property
    <Category("Impression"), DefaultValue(""), Description("MappingName de la colonne de rupture.")> Public Property BreakMappingName() As String
        Get
            Return _BreakMappingName
        End Get
        Set(ByVal Value As String)
            _BreakMappingName = Value
            ' An empty name turns the break off and any other name turns it on: "" gives False and
            ' "Code" gives True.
            _flag_Break_Activated = (_BreakMappingName.Length > 0)
        End Set
    End Property
    <Category("Impression"), DefaultValue(""), Description("Libellé des sous-totaux de rupture.")> Public Property BreakSumText() As String
        Get
            Return _BreakSumText
        End Get
        Set(ByVal Value As String)
            _BreakSumText = Value
        End Set
    End Property
    <Category("Impression"), DefaultValue(""), Description("Libellé du total général.")> Public Property ReportSumText() As String
        Get
            Return _ReportSumText
        End Get
        Set(ByVal Value As String)
            _ReportSumText = Value
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Graphics() As Graphics
        Get
            Return _Graphics
        End Get
    End Property
#Region "Objets utilisés par les Routines Excel et OpenOffice"
    <Browsable(False)> Public Property ExportStartStepMessage() As String
        Get
            Return _ExportStartStepMessage
        End Get
        Set(ByVal Value As String)
            _ExportStartStepMessage = Value
        End Set
    End Property
    <Browsable(False)> Public Property ExportWriteStepMessage() As String
        Get
            Return _ExportWriteStepMessage
        End Get
        Set(ByVal Value As String)
            _ExportWriteStepMessage = Value
        End Set
    End Property
    <Browsable(False)> Public Property ExportLinesStepMessage() As String
        Get
            Return _ExportLinesStepMessage
        End Get
        Set(ByVal Value As String)
            _ExportLinesStepMessage = Value
        End Set
    End Property
    <Browsable(False)> Public Property ExportColumnHeaders() As Boolean
        Get
            Return _ExportColumnHeaders
        End Get
        Set(ByVal Value As Boolean)
            _ExportColumnHeaders = Value
        End Set
    End Property
    <Browsable(False)> Public ReadOnly Property AllColumnsWidth() As Integer
        Get
            Dim c As Integer
            Dim _intTotColWidth As Integer = 0
            ' Adds up every column style of the first table style, hidden ones of width 0
            ' included. A grid with no table style makes TableStyles(0) throw.
            For c = 0 To Me.TableStyles(0).GridColumnStyles.Count - 1
                _intTotColWidth += Me.TableStyles(0).GridColumnStyles(c).Width
            Next
            Return _intTotColWidth
        End Get
    End Property
    <Browsable(False)> Public ReadOnly Property AllRowsHeight() As Integer
        Get
            ' Three rows of preferred height are added to the row count: 10 rows at 15 pixels give
            ' 15 × 13 = 195.
            Return Me.TableStyles(0).PreferredRowHeight * (f_Get_RowCount() + 3)
        End Get
    End Property
#End Region

#End Region

#Region "Déclaration des propriétés"
    ''' <summary>
    ''' One flag per row index, True when the row is selected. It starts empty (upper bound -1) and
    ''' grows only through f_Verifier_Tableau_Selection, so indexes above its bound count as not
    ''' selected.
    ''' </summary>
    Private _MultiRowSelection() As Boolean
    ''' <summary>
    ''' Anchor for Shift+click ranges. -1 means no anchor, and a Shift+click then acts as a plain
    ''' click.
    ''' </summary>
    Private _LastRowClicked As Integer = -1
    Private _RowSelectionBackColor As Color
    Private _RowSelectionForeColor As Color
    ''' <summary>
    ''' The seven brushes are built once, on the first SetRowBrushes call, from the colours at that
    ''' moment. Changing a colour property later does not rebuild them.
    ''' </summary>
    Private _SelectionBackBrush As Brush
    Private _SelectionForeBrush As Brush
    Private _RowSelectionBackBrush As Brush
    Private _RowSelectionForeBrush As Brush
    Private _BackBrush As Brush
    Private _AltBrush As Brush
    Private _ForeBrush As Brush
    Private _RowSelectionEnabled As Boolean = True
    Private _UseAlternateColor As Boolean = False
    Private _AllowColumnMoving As Boolean = False
    Private _Graphics As Graphics
    Private _BrushesLoaded As Boolean = False
#End Region


    ''' <summary>
    ''' OnMouseDown sets this when a Ctrl or Shift click has already handled the selection, so
    ''' OnMouseUp skips the base release.
    ''' </summary>
    Private _CancelMouseUpEvent As Boolean = False
    Private _DoubleClickUnreleased As Boolean = False
    ''' <summary>
    ''' Area around the left press that the pointer must leave before OnMouseMove starts a drag.
    ''' Rectangle.Empty means no drag is armed.
    ''' </summary>
    Private _DragBox As Rectangle = Rectangle.Empty
    Private _DragSize As Size = SystemInformation.DragSize
    ''' <summary>
    ''' Payload of the drag armed by OnMouseDown: grid, row, column, hit type and cell text.
    ''' </summary>
    Private _DragSource As VSGridDragEventArgs = Nothing
    ''' <summary>
    ''' Working-area origin taken when a drag starts. OnQueryContinueDrag subtracts it from the
    ''' mouse position before comparing with the form bounds.
    ''' </summary>
    Private _ScreenOffset As Point

    ''' <summary>
    ''' Column searched by type-ahead (-1 turns the search off), the row of the last match and the
    ''' last key searched. A different key restarts the search from the top.
    ''' </summary>
    Private _KeySearchColumn As Integer
    Private _KeySearchRow As Integer
    Private _KeySearchChar As Char


#Region "Déclarations des propriétés"
    Public Sub New()
        MyBase.New()
        ' An empty array with upper bound -1, so every loop over the selection runs zero times
        ' until a row is selected.
        ReDim _MultiRowSelection(-1)
        _RowSelectionBackColor = Color.White
        _RowSelectionForeColor = Color.LightBlue
        ' This Graphics lives as long as the control; Dispose(Boolean) releases it.
        _Graphics = Me.CreateGraphics()
        Me.PreferredRowHeight = 15
        Me.PreferredColumnWidth = 50

        _ExportStartStepMessage = "Ouverture du tableur"
        _ExportWriteStepMessage = "Enregistrement du fichier sur disque dur"
        _ExportLinesStepMessage = "Transfert des lignes #1 à #2"
        ' The column differs from the field's initial 0, so this sets both the column and the last
        ' found row to -1. Type-ahead stays off until a column header is clicked.
        f_KeySearch_Init(-1)
    End Sub

    Public Overloads Sub Dispose()
        Dim dvDataSource As DataView
        'Suppression des colonnes ajoutées à la table
        If Not Me.DataSource Is Nothing AndAlso Me.DataSource.GetType Is GetType(DataView) Then
            ' This runs only when the source's type is exactly DataView. The columns named in
            ' _tabSupRelation are then removed from the view's underlying table before the control
            ' goes away.
            dvDataSource = CType(Me.DataSource, DataView)
            For Each strColumn As String In _tabSupRelation
                dvDataSource.Table.Columns.Remove(strColumn)
            Next strColumn
        End If

        ' The brushes exist only once SetRowBrushes has run, hence the flag check.
        If _BrushesLoaded Then
            If _SelectionBackBrush IsNot Nothing Then _SelectionBackBrush.Dispose()
            If _SelectionForeBrush IsNot Nothing Then _SelectionForeBrush.Dispose()
            If _RowSelectionBackBrush IsNot Nothing Then _RowSelectionBackBrush.Dispose()
            If _RowSelectionForeBrush IsNot Nothing Then _RowSelectionForeBrush.Dispose()
            If _BackBrush IsNot Nothing Then _BackBrush.Dispose()
            If _AltBrush IsNot Nothing Then _AltBrush.Dispose()
            If _ForeBrush IsNot Nothing Then _ForeBrush.Dispose()
        End If
        ' MyBase.Dispose ends in Dispose(True) below, which releases _Graphics.
        MyBase.Dispose()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _Graphics IsNot Nothing Then
            _Graphics.Dispose()
            _Graphics = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
    'La propriété _Graphics est en lecture seule

#End Region

#Region "Déclarations des procédures"
    <Category("Couleurs"), DefaultValue(GetType(Color), "White"), Description("Indique la couleur d'arrière-plan des lignes sélectionnées.")> Public Property RowSelectionBackColor() As Color
        Get
            Return _RowSelectionBackColor
        End Get
        Set(ByVal Value As Color)
            _RowSelectionBackColor = Value
        End Set
    End Property
    <Category("Couleurs"), DefaultValue(GetType(Color), "LightBlue"), Description("Indique la couleur du texte dans les lignes sélectionnées.")> Public Property RowSelectionForeColor() As Color
        Get
            Return _RowSelectionForeColor
        End Get
        Set(ByVal Value As Color)
            _RowSelectionForeColor = Value
        End Set
    End Property

    <Category("Couleurs"), DefaultValue(False), Description("Utilise la couleur de fond alternée.")> Public Property UseAlternateColor() As Boolean
        Get
            Return _UseAlternateColor
        End Get
        Set(ByVal Value As Boolean)
            _UseAlternateColor = Value
        End Set
    End Property

    ' Réservé à l'usage interne
    <Browsable(False)> Default Public Property MultiRowSelection(ByVal Index As Integer) As Boolean
        Get
            ' Reading an index outside the array gives False instead of an error, so Me(row) can
            ' be asked about any row.
            If Index > -1 And Index <= _MultiRowSelection.GetUpperBound(0) Then
                Return _MultiRowSelection(Index)
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Index > -1 And Index <= _MultiRowSelection.GetUpperBound(0) Then
                _MultiRowSelection(Index) = Value
                ' Only the event is raised. The grid isn't invalidated here, unlike in SelectRange
                ' and UnSelect.
                RaiseEvent SelectionChanged()
            End If
        End Set
    End Property


    '11/01/2008 : Remplacement de CurrentRowIndex par la méthode Select, afin de resélectionner les lignes.
    <Browsable(False)> Public Overloads Property CurrentRowIndex() As Integer
        Get
            Return MyBase.CurrentRowIndex
        End Get
        Set(ByVal Value As Integer)
            ' Going through Select moves the base current row, marks the row selected and sets the
            ' Shift anchor.
            Me.Select(Value)
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property CurrentYPrint() As Integer
        Get
            Return _CurrentYPrint
        End Get
    End Property

    <Category("Comportement"), DefaultValue(True), Description("Autorise ou non la sélection de plusieurs lignes.")> Public Property RowSelectionEnabled() As Boolean
        Get
            Return _RowSelectionEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RowSelectionEnabled = Value
        End Set
    End Property
    <Category("Comportement"), DefaultValue(False), Description("Autorise ou non le déplacement de colonnes.")> Public Property AllowColumnMoving() As Boolean
        Get
            Return _AllowColumnMoving
        End Get
        Set(ByVal Value As Boolean)
            _AllowColumnMoving = Value
        End Set
    End Property

    Public Sub [Select](ByVal Row As Integer)
        If TypeOf DataSource Is DataView Then
            ' A row past the end of the source leaves everything unchanged. With 10 rows, Row 10
            ' exits and Row 9 goes on.
            If CType(DataSource, DataView).Count - 1 < Row Then Exit Sub
        ElseIf TypeOf DataSource Is DataTable Then
            If CType(DataSource, DataTable).Rows.Count - 1 < Row Then Exit Sub
        ElseIf TypeOf DataSource Is DataSet Then
            Dim NomTable As String = GetCurrentTableName()
            If NomTable.Length = 0 Then Exit Sub
            Dim dt As DataTable = CType(DataSource, DataSet).Tables(NomTable)
            If dt.Rows.Count - 1 < Row Then Exit Sub
        End If

        Try
            ' If the base refuses the index, the method returns before touching the selection, the
            ' anchor or the event.
            MyBase.CurrentRowIndex = Row
        Catch
            Return
        End Try

        If _RowSelectionEnabled Then
            ' Grows the array so that the row index exists. Other selected rows are kept, so a
            ' caller wanting a single selection clears it first, as OnMouseDown does.
            f_Verifier_Tableau_Selection(Row)
            _MultiRowSelection(Row) = True
        End If

        ' Recorded whether or not multi-selection is on; it becomes the anchor of the next
        ' Shift+click range.
        _LastRowClicked = Row
        RaiseEvent SelectionChanged()
    End Sub

    Public Sub SelectRange(ByVal StartRow As Integer, ByVal EndRow As Integer)
        Dim idx As Integer
        Dim bolchanging As Boolean = False

        ' Negative bounds are ignored entirely.
        If StartRow < 0 Or EndRow < 0 Then Exit Sub
        If Not _RowSelectionEnabled Then Exit Sub
        ' A reversed range collapses to its start row: (5, 2) selects row 5 only.
        If EndRow < StartRow Then EndRow = StartRow

        ' Growing the array to EndRow makes every index of the loop valid.
        f_Verifier_Tableau_Selection(EndRow)

        For idx = StartRow To EndRow
            If Not _MultiRowSelection(idx) Then
                _MultiRowSelection(idx) = True
                bolchanging = True
            End If
        Next

        ' Repaints only when a flag changed, but SelectionChanged is raised in every case that
        ' gets past the early exits.
        If bolchanging Then
            Invalidate()
        End If
        RaiseEvent SelectionChanged()
    End Sub

    Public Sub UnSelect(ByVal Row As Integer)
        Dim bolchanging As Boolean = False

        ' Grows the array first, so a row that was never selected can still be tested.
        f_Verifier_Tableau_Selection(Row)

        ' Only a row that was selected is cleared. Whatever its state, the Shift anchor is dropped
        ' just below, so a following Shift+click acts as a plain click.
        If _MultiRowSelection(Row) Then
            _MultiRowSelection(Row) = False
            bolchanging = True
        End If
        ' 11/04/07
        _LastRowClicked = -1

        If bolchanging Then Invalidate()

        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>
    ''' Keeps the selection on the same records after row RowIndex is deleted: its flag is cleared
    ''' and every selected flag after it moves up one index. With rows 2, 5 and 7 selected and row 5
    ''' removed, row 7's flag moves to 6, leaving 2 and 6.
    ''' </summary>
    Public Sub UnselectRemovedRow(ByVal RowIndex As Integer)
        Dim _intFirstSelectedRowIndex As Integer
        Dim _intLastSelectedRowIndex As Integer
        Dim idx As Integer

        _intFirstSelectedRowIndex = GetSelection_FirstRowIndex()
        _intLastSelectedRowIndex = GetSelection_LastRowIndex()
        f_Verifier_Tableau_Selection(RowIndex)
        If _MultiRowSelection(RowIndex) Then _MultiRowSelection(RowIndex) = False

        ' When RowIndex is at or past the last selected index, nothing after it is selected and
        ' nothing moves.
        If RowIndex < _intLastSelectedRowIndex Then
            For idx = RowIndex + 1 To _intLastSelectedRowIndex
                If _MultiRowSelection(idx) Then
                    _MultiRowSelection(idx) = False
                    _MultiRowSelection(idx - 1) = True
                End If
            Next
        End If

        Me.Invalidate()
        RaiseEvent SelectionChanged()
    End Sub

    Public Sub UnSelectAllRows()
        Dim bolchanging As Boolean
        Dim idx As Integer

        bolchanging = False

        ' Over an empty array this loop doesn't run and nothing is repainted, but the event still
        ' fires.
        For idx = 0 To _MultiRowSelection.GetUpperBound(0)
            If _MultiRowSelection(idx) Then
                _MultiRowSelection(idx) = False
                bolchanging = True
            End If
        Next idx
        '11/04/07
        _LastRowClicked = -1

        If bolchanging Then Invalidate()

        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>
    ''' Scans upward and returns the first selected index, or -1 when none is selected.
    ''' GetSelection_LastRowIndex scans downward the same way.
    ''' </summary>
    Public Function GetSelection_FirstRowIndex() As Integer
        Dim idx As Integer
        Dim intsincestartpos As Integer

        intsincestartpos = -1
        If _MultiRowSelection.GetUpperBound(0) > -1 Then
            For idx = 0 To _MultiRowSelection.GetUpperBound(0)
                If _MultiRowSelection(idx) Then
                    intsincestartpos = idx
                    Exit For
                End If
            Next idx
        End If
        Return intsincestartpos
    End Function

    Public Function GetSelection_LastRowIndex() As Integer
        Dim idx As Integer
        Dim intsincestartpos As Integer

        intsincestartpos = -1
        If _MultiRowSelection.GetUpperBound(0) > -1 Then
            For idx = _MultiRowSelection.GetUpperBound(0) To 0 Step -1
                If _MultiRowSelection(idx) Then
                    intsincestartpos = idx
                    Exit For
                End If
            Next idx
        End If
        Return intsincestartpos
    End Function

    ''' <summary>
    ''' Returns the nearest selected row strictly before Index, or -1. An Index past the array is
    ''' pulled back to one past its end, so the scan starts at the last flag. With rows 1 and 4
    ''' selected, Index 4 gives 1 and Index 0 gives -1.
    ''' </summary>
    Public Function GetSelection_PrevRowIndex(ByVal Index As Integer) As Integer
        Dim idx As Integer
        Dim intsincestartpos As Integer

        intsincestartpos = -1
        If Index > 0 Then
            If Index > _MultiRowSelection.GetUpperBound(0) + 1 Then Index = _MultiRowSelection.GetUpperBound(0) + 1
            For idx = Index - 1 To 0 Step -1
                If _MultiRowSelection(idx) Then
                    intsincestartpos = idx
                    Exit For
                End If
            Next idx
        End If
        Return intsincestartpos
    End Function

    ''' <summary>
    ''' Returns the nearest selected row strictly after Index. Index -1 starts the scan at row 0, so
    ''' it returns the first selected row. With rows 1 and 4 selected, Index 1 gives 4.
    ''' </summary>
    Public Function GetSelection_NextRowIndex(ByVal Index As Integer) As Integer
        Dim idx As Integer
        Dim intsincestartpos As Integer

        intsincestartpos = -1
        If Index >= -1 And Index < _MultiRowSelection.GetUpperBound(0) Then
            For idx = Index + 1 To _MultiRowSelection.GetUpperBound(0)
                If _MultiRowSelection(idx) Then
                    intsincestartpos = idx
                    Exit For
                End If
            Next idx
        End If
        Return intsincestartpos
    End Function

    ''' <summary>
    ''' Retourne le nombre de lignes sélectionnées
    ''' </summary>
    ''' <returns>Nombre de lignes sélectionnées</returns>
    Public Function GetSelection_Count() As Integer
        Dim idx As Integer
        Dim intcount As Integer

        intcount = 0
        ' Counts the True flags; an empty array gives 0.
        If _MultiRowSelection.GetUpperBound(0) > -1 Then
            For idx = 0 To _MultiRowSelection.GetUpperBound(0)
                If _MultiRowSelection(idx) Then
                    intcount = intcount + 1
                End If
            Next idx
        End If
        Return intcount
    End Function

    ''' <summary>
    ''' Chooses the row state and the brushes for row e.Row of table e.Table and stores them in e
    ''' for its caller.
    ''' </summary>
    Public Sub SetRowBrushes(ByVal e As VSFormatCellEventArgs)
        If Not _BrushesLoaded Then
            _SelectionBackBrush = New SolidBrush(MyBase.SelectionBackColor)
            _SelectionForeBrush = New SolidBrush(MyBase.SelectionForeColor)
            _RowSelectionBackBrush = New SolidBrush(_RowSelectionBackColor)
            _RowSelectionForeBrush = New SolidBrush(_RowSelectionForeColor)
            _BackBrush = New SolidBrush(MyBase.BackColor)
            _AltBrush = New SolidBrush(MyBase.AlternatingBackColor)
            _ForeBrush = New SolidBrush(MyBase.ForeColor)
            _BrushesLoaded = True
        End If

        ' The tests run in this order: printing, then the current row of the top table, then the
        ' row of a child table matching the last clicked row, then rows flagged in the selection
        ' array, and plain colours otherwise. A row matching several tests gets the first.
        If _flag_Printing Then
            e.RowState = eDataGridRowState.Normal
            ' Odd rows take the alternating brush when UseAlternateColor is on, so rows 1 and 3 do
            ' but rows 0 and 2 don't.
            e.BackBrush = IIf(_UseAlternateColor AndAlso e.Row Mod 2 = 1, _AltBrush, _BackBrush)
            e.ForeBrush = _ForeBrush
#Region "Ligne sélectionnée pour saisie"
        ElseIf e.Table = 0 AndAlso MyBase.CurrentRowIndex = e.Row Then
            ' The current row uses the base grid's selection colours, not RowSelectionBackColor.
            e.RowState = eDataGridRowState.Current
            e.BackBrush = _SelectionBackBrush
            e.ForeBrush = _SelectionForeBrush
#End Region

#Region "Ligne avec curseur de la grid secondaire"
        ElseIf e.Table > 0 AndAlso e.Row = _LastRowClicked Then
            ' In a child table the grid's current row belongs to another list, so the last clicked
            ' row stands in for it.
            e.RowState = eDataGridRowState.Current
            e.BackBrush = _SelectionBackBrush
            e.ForeBrush = _SelectionForeBrush
#End Region

#Region "Ligne sélectionnée"
        ElseIf Me(e.Row) Then
            ' Me(e.Row) reads the same flags whatever table is being painted.
            e.RowState = eDataGridRowState.Selected
            e.BackBrush = _RowSelectionBackBrush
            e.ForeBrush = _RowSelectionForeBrush
#End Region

#Region "Ligne normale"
        Else
            e.RowState = eDataGridRowState.Normal
            e.BackBrush = IIf(_UseAlternateColor AndAlso e.Row Mod 2 = 1, _AltBrush, _BackBrush)
            e.ForeBrush = _ForeBrush
#End Region
        End If
    End Sub

#Region "Procédure de répartition de la largeur des colonnes dans la grille"
    ''' <summary>
    ''' Gives the Autosize columns of each table style equal shares of the width left after the row
    ''' header, the fixed columns and 21 more pixels, never less than a column's MinWidth. Example:
    ''' a grid 500 wide with 79 fixed leaves 400 for MinWidths 200, 50 and 0. The share of 133 is
    ''' below 200, so that column takes 200 and the other two restart with 200 / 2 = 100 each,
    ''' giving 200, 100, 100.
    ''' </summary>
    Public Sub CalcAutosize()
        Dim colListe As List(Of VSDataGridTextBoxColumn)
        Dim colList2 As List(Of VSDataGridTextBoxColumn)
        Dim colTbCol As VSDataGridTextBoxColumn
        Dim colSec As DataGridColumnStyle

        Dim blChangeColWidth As Boolean

        Dim tbcWidthAllFix As Integer = 0           'Largeur totale de toutes les colonnes de longueur fixe
        Dim tbcWidthAllSpace As Integer = 0         'Largeur totale de l'espace disponible
        Dim tbcAutoWidthMin As Integer = 0          'Largeur minimale possible pour chaque colonne variable

        For Each _tbs As DataGridTableStyle In Me.TableStyles
            colListe = New List(Of VSDataGridTextBoxColumn)
            tbcWidthAllFix = 0
            tbcWidthAllSpace = 0
            tbcAutoWidthMin = 0
            blChangeColWidth = True

            ' The row header counts as fixed width when it is shown.
            If _tbs.RowHeadersVisible Then
                tbcWidthAllFix = Me.RowHeaderWidth
            End If
            ' Remplissage de la liste : Toutes les colonnes de type VSDataGridTextBoxColumn
            For Each colSec In _tbs.GridColumnStyles
                ' Non-autosize text columns and styles of any other type keep their width and
                ' count as fixed.
                If TypeOf colSec Is VSDataGridTextBoxColumn Then

                    If DirectCast(colSec, VSDataGridTextBoxColumn).Autosize = True Then
                        colListe.Add(DirectCast(colSec, VSDataGridTextBoxColumn))
                    Else
                        tbcWidthAllFix += colSec.Width
                    End If

                Else
                    tbcWidthAllFix += colSec.Width
                End If
            Next
            ' Traitement de la liste
            tbcWidthAllSpace = Me.Width - tbcWidthAllFix - 21
            While blChangeColWidth AndAlso colListe.Count > 0 AndAlso tbcWidthAllSpace > 0
                ' Integer share whose remainder goes unused: 400 \ 3 = 133, with 1 pixel left
                ' over.
                tbcAutoWidthMin = tbcWidthAllSpace \ colListe.Count
                colList2 = New List(Of VSDataGridTextBoxColumn)
                colList2.AddRange(colListe)
                colListe = New List(Of VSDataGridTextBoxColumn)
                ' Another pass runs only if some column was fixed at its MinWidth in this one,
                ' since that changes the share of the others.
                blChangeColWidth = False
                ' Pour chaque élément de colList2, on calcule l'espace disponible pour sa largeur
                For Each colTbCol In colList2
                    ' Comparaison par rapport à la largeur rétrécie
                    If colTbCol.MinWidth >= tbcAutoWidthMin Then
                        ' A column whose MinWidth reaches the share takes its MinWidth and leaves
                        ' the pool for good.
                        colTbCol.Width = colTbCol.MinWidth
                        tbcWidthAllSpace = tbcWidthAllSpace - colTbCol.MinWidth
                        blChangeColWidth = True
                    Else
                        ' Other columns take the share for now and go to the next pass, which may
                        ' shrink it.
                        colTbCol.Width = tbcAutoWidthMin
                        colListe.Add(colTbCol)
                    End If
                Next
            End While
            ' L'espace disponible est inférieur à la largeur à répartir
            If colListe.Count > 0 AndAlso tbcWidthAllSpace < 0 Then
                ' When the space has gone below zero, the remaining columns fall back to their
                ' MinWidth where one is set.
                For Each colTbCol In colListe
                    If colTbCol.MinWidth > 0 Then colTbCol.Width = colTbCol.MinWidth
                Next
            End If
        Next
    End Sub
#End Region

    Public Sub PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Prints from the top-left of the page margins, with 0 as the line limit, True as the page
        ' flag and scale 1. The PrintFrame overloads place the grid at p_Location and pass
        ' p_MaxLines and False instead.
        f_PrintGrid(e, New Point(e.MarginBounds.X, e.MarginBounds.Y), 0, True, 1.0F)
    End Sub

    Public Sub PrintFrame(ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
               ByVal p_Location As System.Drawing.Point, _
               ByVal p_MaxLines As Integer)
        f_PrintGrid(e, p_Location, p_MaxLines, False, 1.0F)
    End Sub

    Public Sub PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal p_Echelle As Single)
        ' The overloads taking p_Echelle pass that scale on in place of 1.
        f_PrintGrid(e, New Point(e.MarginBounds.X, e.MarginBounds.Y), 0, True, p_Echelle)
    End Sub

    Public Sub PrintFrame(ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
               ByVal p_Location As System.Drawing.Point, _
               ByVal p_MaxLines As Integer, ByVal p_Echelle As Single)
        f_PrintGrid(e, p_Location, p_MaxLines, False, p_Echelle)
    End Sub

    Public Sub InitPrint()
        ' Call this before printing a document, so rows restart at the first one and numbering at
        ' page 1.
        _RowNumPrint = 0
        _PageNum = 0
    End Sub

    Public Function GetCurrentTableName() As String
        Dim theCurrencyManager As CurrencyManager
        Dim theITypedList As ITypedList
        Dim rs As String = ""

        Try
            ' Gets the list name of the data the grid shows through the CurrencyManager for
            ' DataSource and DataMember. For a DataSet this is the table name, which the style
            ' lookups use. Any failure, such as no data source or a list that isn't an ITypedList,
            ' leaves the empty string.
            theCurrencyManager = DirectCast(BindingContext(Me.DataSource, Me.DataMember), CurrencyManager)
            theITypedList = DirectCast(theCurrencyManager.List, ITypedList)
            rs = theITypedList.GetListName(Nothing)
        Catch
        End Try

        Return rs
    End Function

    Private Sub f_Verifier_Tableau_Selection(ByVal Row As Integer)

        Dim curSize As Integer = _MultiRowSelection.GetUpperBound(0)
        Dim idx As Integer

        ' 16/05/07
        ' Le test "If Row > curSize + 100" ne convient pas à l'ajout des lignes dans un fichier vide
        If Row > curSize Then
            ' Extends the selection array so that index Row exists, with the new flags False; a
            ' smaller Row leaves it unchanged. With an empty array and Row 3, it becomes four
            ' False flags.
            ReDim Preserve _MultiRowSelection(Row)
            For idx = curSize + 1 To Row
                _MultiRowSelection(idx) = False
            Next idx
        End If

    End Sub

    Friend Function f_Get_RowCount() As Integer
        Dim dtSource As DataTable
        Dim oneView As DataView
        Dim NomTable As String = ""
        Dim c As Integer

        c = 0
        ' Returns the rows the grid shows: the view's count, filters applied, for a DataView; the
        ' row count for a DataTable; the current table's row count for a DataSet. Any other
        ' source, or a DataSet with no current table, gives 0.
        If TypeOf DataSource Is DataView Then
            oneView = CType(DataSource, DataView)
            c = oneView.Count
        ElseIf TypeOf DataSource Is DataTable Then
            dtSource = CType(DataSource, DataTable)
            c = dtSource.Rows.Count
        ElseIf TypeOf DataSource Is DataSet Then
            NomTable = GetCurrentTableName()
            If NomTable.Length > 0 Then
                dtSource = CType(DataSource, DataSet).Tables(NomTable)
                c = dtSource.Rows.Count
            End If
        End If

        Return c
    End Function


    Private Function f_Get_DataGrid_Column(ByVal p_Idx As Integer) As VSDataGridTextBoxColumn
        f_Get_DataGrid_Column = Nothing
        ' Returns the style as a VSDataGridTextBoxColumn only when it has a positive width. Hidden
        ' columns and other column types are left out of printing and export. It reads
        ' _TableStyle, so f_Definir_Tables_Travail must have run first.
        If _TableStyle.GridColumnStyles(p_Idx).Width > 0 AndAlso TypeOf _TableStyle.GridColumnStyles(p_Idx) Is VSDataGridTextBoxColumn Then
            f_Get_DataGrid_Column = CType(_TableStyle.GridColumnStyles(p_Idx), VSDataGridTextBoxColumn)
        End If
    End Function
    Private Function f_Get_Export_Column(ByVal p_Idx As Integer) As VSDataGridTextBoxColumn
        Dim _oColumn As VSDataGridTextBoxColumn = f_Get_DataGrid_Column(p_Idx)
        ' Export adds the column's ExportVisible flag on top of the printing test.
        If Not _oColumn Is Nothing AndAlso _oColumn.ExportVisible Then Return _oColumn
        Return Nothing
    End Function

    Friend Function f_Get_Export_ColumnCount() As Integer
        Dim nCol As Integer = 0

        Dim c As Integer
        ' Counts the exported columns. Sheet positions count only these, so a column's position on
        ' the sheet differs from its style index when an earlier column is skipped.
        For c = 0 To _TableStyle.GridColumnStyles.Count - 1
            If Not f_Get_Export_Column(c) Is Nothing Then nCol += 1
        Next
        Return nCol
    End Function


    Private Function f_Export_Get_Format(ByVal p_Idx_Grid As Integer, ByVal p_TextColumn As VSDataGridTextBoxColumn, ByVal p_Invariant As Boolean) As String
        Dim d_ff_Current, d_ff_Decimal, d_ff_Entier, d_Decimal_Separator, d_Thousand_Separator As String
        f_Export_Get_Format = ""
        _Phase_Tableur = "Format Column " & p_Idx_Grid

        ' Builds a spreadsheet number format with the invariant or the current separators.
        ' Invariant with 2 decimal digits gives "#,##0.00;-#,##0.00;0.00", and a percent with 1
        ' digit gives "0.0%". A type with no case here, such as Boolean, gets an empty string.
        If p_Invariant Then
            d_Decimal_Separator = System.Globalization.NumberFormatInfo.InvariantInfo.NumberDecimalSeparator
            d_Thousand_Separator = System.Globalization.NumberFormatInfo.InvariantInfo.NumberGroupSeparator
        Else
            d_Decimal_Separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
            d_Thousand_Separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        End If
        ' The format has three sections, for positive, negative and zero values; with invariant
        ' separators it reads "#,##0;-#,##0;0".
        d_ff_Entier = "#" & d_Thousand_Separator & "##0;-#" & d_Thousand_Separator & "##0;0"

        Select Case p_TextColumn.ColumnType
            Case eTextBoxColumnType.String
                f_Export_Get_Format = "@"

            Case eTextBoxColumnType.Integer
                f_Export_Get_Format = d_ff_Entier

            Case eTextBoxColumnType.Decimal
                If p_TextColumn.DecimalDigits > 0 Then
                    d_ff_Decimal = d_Decimal_Separator & StrDup(p_TextColumn.DecimalDigits, "0")
                    d_ff_Current = "#" & d_Thousand_Separator & "##0" & d_ff_Decimal & ";-#" & d_Thousand_Separator & "##0" & d_ff_Decimal & ";0" & d_ff_Decimal
                    f_Export_Get_Format = d_ff_Current
                Else
                    f_Export_Get_Format = d_ff_Entier
                End If

            Case eTextBoxColumnType.Pourcent
                If p_TextColumn.DecimalDigits > 0 Then
                    f_Export_Get_Format = "0" & d_Decimal_Separator & StrDup(p_TextColumn.DecimalDigits, "0") & "%"
                Else
                    f_Export_Get_Format = "0" & "%"
                End If

            Case eTextBoxColumnType.Date
                ' Dates take the column's ExportFormat as it is, which may be empty.
                f_Export_Get_Format = p_TextColumn.ExportFormat

            Case eTextBoxColumnType.MinTimeSpan
                ' Minute counts are written as fractions of a day (see f_Export_Get_Valeur), and
                ' this format shows them as hours and minutes, hours going past 24.
                f_Export_Get_Format = "[hh]:mm"
        End Select
    End Function

    Private Function f_Export_Get_Valeur(ByVal p_rownum As Integer, ByVal p_Idx_Grid As Integer, ByVal p_TextColumn As VSDataGridTextBoxColumn) As Object
        Dim m_value As Object

        ' Written first, so an exception in the conversion below is reported with its row, column
        ' and mapping name.
        _Phase_Tableur = "(0-based) Row " & p_rownum & " Column " & p_Idx_Grid & " (" & _TableStyle.GridColumnStyles(p_Idx_Grid).MappingName & ")"

        ' Reads row p_rownum of _DataRows through f_Get_Valeur, so join columns read their parent
        ' row.
        m_value = f_Get_Valeur(_DataRows.GetValue(p_rownum), p_Idx_Grid)

        ' A null becomes an empty string before the type tests, so they see "" rather than DBNull.
        If IsDBNull(m_value) = True Then
            m_value = ""
        End If

        If p_TextColumn.ColumnType = eTextBoxColumnType.Date Then
            Dim m_date As Date
            If IsDate(m_value) Then
                m_date = m_value
                ' The column's MinDate stands for no date and exports as empty. With an
                ' ExportFormat the Date itself goes out for the sheet to format; otherwise the
                ' text made with the column's Format goes out.
                If m_date = p_TextColumn.MinDate Then
                    m_value = ""
                ElseIf Not String.IsNullOrEmpty(p_TextColumn.ExportFormat) Then
                    m_value = m_date
                Else
                    m_value = Format(m_date, p_TextColumn.Format)
                End If
            Else
                m_value = ""
            End If
        ElseIf p_TextColumn.ColumnType = eTextBoxColumnType.MinTimeSpan Then
            Dim m_integer As Integer
            ' A whole number of minutes becomes a fraction of a day: 90 gives 90 / 1440 = 0.0625,
            ' shown as 01:30. Text that isn't a whole number is left as it is.
            If Integer.TryParse(m_value, m_integer) Then
                m_value = m_integer / 1440
            End If
        ElseIf p_TextColumn.ColumnType = eTextBoxColumnType.Pourcent Then
            Dim m_integer As Integer
            ' A whole percentage becomes its fraction: 25 gives 0.25, shown as "25%" by the "0%"
            ' format. Values that don't parse as Integer, such as 12.5, pass unchanged.
            If Integer.TryParse(m_value, m_integer) Then
                m_value = m_integer / 100
            End If
        ElseIf p_TextColumn.ColumnType = eTextBoxColumnType.Boolean AndAlso Not m_value.Equals("") Then
            ' Booleans go out as Boolean unless the cell was empty.
            m_value = CBool(m_value)
        End If

        ' If ToString throws, the step shows "<?>" instead of the value.
        Try
            _Phase_Tableur &= " value='" & m_value.ToString & "'"
        Catch
            _Phase_Tableur &= " value=<?>"
        End Try

        Return m_value
    End Function

    Private Function f_Get_Valeur(ByRef p_DataRow As DataRow, ByVal p_Idx_Grid As Integer) As Object
        Try
            ' A join column reads ParentField from the parent row found through its RelationName,
            ' or returns an empty string when there is no parent. Any other column reads the field
            ' named by its MappingName.
            If TypeOf _TableStyle.GridColumnStyles(p_Idx_Grid) Is VSDataGridJoinTextBoxColumn Then
                Dim DRparent As DataRow = p_DataRow.GetParentRow(CType(_TableStyle.GridColumnStyles(p_Idx_Grid), VSDataGridJoinTextBoxColumn).RelationName)
                If DRparent Is Nothing Then
                    Return String.Empty
                End If
                Return DRparent(CType(_TableStyle.GridColumnStyles(p_Idx_Grid), VSDataGridJoinTextBoxColumn).ParentField)
            End If
            Return p_DataRow(_TableStyle.GridColumnStyles(p_Idx_Grid).MappingName)

        Catch
            ' Any exception, such as an unknown column name, yields an empty string instead of an
            ' error.
            Return String.Empty
        End Try

    End Function

    Private Function f_Tool_ColumnEqual(ByVal A, ByVal B) As Boolean
        ' Two DBNulls compare equal and one DBNull against a value compares unequal; otherwise the
        ' late-bound = decides.
        If A Is DBNull.Value And B Is DBNull.Value Then Return True
        If A Is DBNull.Value Or B Is DBNull.Value Then Return False
        Return A = B
    End Function

    Private Function f_Tool_Convert_Integer_To_Hexa(ByVal p_UInteger As UInteger, ByVal p_Longueur As Byte) As String
        ' Refuses values that need more than p_Longueur hex digits: with length 2, 256 is refused
        ' since 256 ≥ 16², 200 gives "C8" and 10 gives "0A".
        If p_UInteger >= (16 ^ p_Longueur) Then
            Throw New Exception("Convert_Integer_To_Hexa Fatal Error : Too high value (" & p_UInteger & ")")
        End If
        Return p_UInteger.ToString("X").PadLeft(p_Longueur, "0"c)
    End Function

#Region "ProcessingStep Event"
    Public Event ProcessingStep As VSProcessingStepEventHandler

    Private Function f_Fire_StepEvent(ByVal p_StepPourcent As Integer, Optional ByVal p_StepText As String = "") As Boolean
        Dim _event As VSProcessingStepEventArgs
        ' The last non-empty text is kept in this static local, one per grid instance. An empty
        ' p_StepText then reuses it, so later calls can report a percentage alone.
        Static f_Fire_StepEvent_TextSave As String = ""

        If p_StepText.Length > 0 Then f_Fire_StepEvent_TextSave = p_StepText
        _event = New VSProcessingStepEventArgs(p_StepPourcent, f_Fire_StepEvent_TextSave)

        RaiseEvent ProcessingStep(Me, _event)

        ' False when a handler sets Cancel; every export stops on False.
        Return (Not _event.Cancel)
    End Function
#End Region

#Region "Colonnes"
    Private Sub f_Refresh_Columns()
        Dim c As Integer
        Dim d As Integer

        ' Calls Refresh on every VSDataGridTextBoxColumn of every table style. Header clicks, a
        ' data source change and a sort run this.
        For c = 0 To Me.TableStyles.Count - 1 'For each table
            For d = 0 To Me.TableStyles(c).GridColumnStyles.Count - 1 'For each column
                If TypeOf Me.TableStyles(c).GridColumnStyles(d) Is VSDataGridTextBoxColumn Then
                    CType(Me.TableStyles(c).GridColumnStyles(d), VSDataGridTextBoxColumn).Refresh()
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Rafraîchit les colonnes de la grille
    ''' </summary>
    Public Sub Refresh_Columns()
        f_Refresh_Columns()
    End Sub

    Private Sub f_Move_Columns(ByVal p_col_source As Integer, ByVal p_col_cible As Integer, ByVal p_mouseX As Integer)

        'Condition d'affichage initiale :
        If _AllowColumnMoving = False Then Exit Sub

        'Déplacement à la même place :
        If p_col_source = p_col_cible Then Exit Sub

        ' Rebuilds the current table style with the column at p_col_source moved to p_col_cible,
        ' renumbers ColumnIndex on each VSDataGridTextBoxColumn and raises ColumnMoved. With
        ' columns A B C D, moving 0 to 2 gives B C A D, and moving 3 to 1 gives A D B C.
        Dim __tblStyleOld As DataGridTableStyle
        Dim __tblStyleNew As DataGridTableStyle
        Dim currentTable As String = Me.GetCurrentTableName()
        ' With no current table name, the first style is used.
        If currentTable.Length = 0 Then
            __tblStyleOld = Me.TableStyles(0)
        Else
            __tblStyleOld = Me.TableStyles(currentTable)
        End If

        ' Nouvelle table
        __tblStyleNew = New DataGridTableStyle
        ' Transfert des caractéristiques de la table
        With __tblStyleNew
            ' Only these table-level settings carry over to the new style; all others take
            ' DataGridTableStyle defaults.
            .MappingName = __tblStyleOld.MappingName
            .ReadOnly = __tblStyleOld.ReadOnly
            .RowHeadersVisible = __tblStyleOld.RowHeadersVisible
            .AllowSorting = __tblStyleOld.AllowSorting
            .BackColor = __tblStyleOld.BackColor
            .ForeColor = __tblStyleOld.ForeColor
            .GridLineColor = __tblStyleOld.GridLineColor
            .GridLineStyle = __tblStyleOld.GridLineStyle
            .HeaderBackColor = __tblStyleOld.HeaderBackColor
            .HeaderForeColor = __tblStyleOld.HeaderForeColor
            .HeaderFont = __tblStyleOld.HeaderFont
            .PreferredColumnWidth = __tblStyleOld.PreferredColumnWidth
            .PreferredRowHeight = __tblStyleOld.PreferredRowHeight
        End With

        ' Déplacement des colonnes
        Dim i As Integer
        Dim newI As Integer = -1
        ' One pass over the old order. The moved column is skipped where it stood and inserted
        ' before the target when moving left, or after it when moving right. newI counts positions
        ' in the new style.
        For i = 0 To __tblStyleOld.GridColumnStyles.Count - 1
            If i = p_col_cible AndAlso p_col_cible < p_col_source Then
                newI += 1
                If TypeOf __tblStyleOld.GridColumnStyles(p_col_source) Is VSDataGridTextBoxColumn Then
                    DirectCast(__tblStyleOld.GridColumnStyles(p_col_source), VSDataGridTextBoxColumn).ColumnIndex = newI
                End If
                __tblStyleNew.GridColumnStyles.Add(__tblStyleOld.GridColumnStyles(p_col_source))
            End If
            If Not i = p_col_source Then
                newI += 1
                If TypeOf __tblStyleOld.GridColumnStyles(i) Is VSDataGridTextBoxColumn Then
                    DirectCast(__tblStyleOld.GridColumnStyles(i), VSDataGridTextBoxColumn).ColumnIndex = newI
                End If
                __tblStyleNew.GridColumnStyles.Add(__tblStyleOld.GridColumnStyles(i))
            End If
            If i = p_col_cible AndAlso p_col_source < p_col_cible Then
                newI += 1
                If TypeOf __tblStyleOld.GridColumnStyles(p_col_source) Is VSDataGridTextBoxColumn Then
                    DirectCast(__tblStyleOld.GridColumnStyles(p_col_source), VSDataGridTextBoxColumn).ColumnIndex = newI
                End If
                __tblStyleNew.GridColumnStyles.Add(__tblStyleOld.GridColumnStyles(p_col_source))
            End If
        Next

        ' The grid is unbound while the style is swapped, then bound again with the same
        ' DataSource and DataMember.
        Dim _oDataSource As Object = Me.DataSource
        Dim _oDataMember As String = Me.DataMember
        Me.DataSource = Nothing
        Me.DataMember = Nothing

        Me.TableStyles.Remove(__tblStyleOld)
        Me.TableStyles.Add(__tblStyleNew)

        Me.DataSource = _oDataSource
        Me.DataMember = _oDataMember

        ' The third argument is always 0 here.
        Dim _event As New VSGridColumnMovedEventArgs(p_col_source, p_col_cible, 0)
        RaiseEvent ColumnMoved(Me, _event)
    End Sub
#End Region

#Region "Saisie-semi-automatique"
    Private Sub f_KeySearch_Init(ByVal p_Column As Integer)
        ' The last match is forgotten only when the column changes. The last key is always reset
        ' to a space, so the next key press starts a new search.
        If p_Column <> _KeySearchColumn Then
            _KeySearchRow = -1
            _KeySearchColumn = p_Column
        End If
        _KeySearchChar = " "c
    End Sub

    Private Sub f_KeySearch_Go(ByVal p_KeyChar As Char)
        Dim n As Integer, idx As Integer
        Dim idx_deb As Integer, idx_fin As Integer
        Dim TrouveL As Integer = -1

        ' Type-ahead is off until a column header has been clicked since the grid got focus.
        If _KeySearchColumn = -1 Then Exit Sub
        ' Letters are lowered so that the search ignores case. With "apple", "avocado", "banana",
        ' "apricot", pressing a three times finds rows 0, 1 and 3, and a fourth press wraps to 0.
        ' Pressing b then finds row 2.
        If Char.IsLetter(p_KeyChar) Then p_KeyChar = Char.ToLower(p_KeyChar)
        If p_KeyChar <> _KeySearchChar Then
            _KeySearchRow = -1
            _KeySearchChar = p_KeyChar
        End If
        n = Me.f_Get_RowCount

        ' First searches the rows after the last match, up to the end.
        If _KeySearchRow < n - 1 Then
            idx_deb = _KeySearchRow + 1
            idx_fin = n - 1
            For idx = idx_deb To idx_fin
                ' Null cells are skipped; other values are turned into text by CStr before the
                ' prefix test.
                If Not IsDBNull(Me.Item(idx, _KeySearchColumn)) Then
                    If CStr(Me.Item(idx, _KeySearchColumn)).ToLower.StartsWith(CStr(p_KeyChar)) Then
                        TrouveL = idx
                        Exit For
                    End If
                End If
            Next

        End If

        ' With no match yet, the search wraps to the rows before the last match, starting from the
        ' top. The last match itself isn't checked again.
        If TrouveL = -1 AndAlso _KeySearchRow > 0 Then
            idx_fin = _KeySearchRow - 1
            For idx = 0 To idx_fin
                If Not IsDBNull(Me.Item(idx, _KeySearchColumn)) Then
                    If CStr(Me.Item(idx, _KeySearchColumn)).ToLower.StartsWith(CStr(p_KeyChar)) Then
                        TrouveL = idx
                        Exit For
                    End If
                End If
            Next
        End If

        If TrouveL > -1 Then
            _KeySearchRow = TrouveL
            ' The match becomes the only selected row and the current row.
            Me.UnSelectAllRows()
            Me.Select(TrouveL)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Sets _DataTable, _DataRows and _TableStyle from the data source before printing or export.
    ''' It returns False for a DataSet with no current table or for a source of any other type, and
    ''' the exports then stop with False or an empty list.
    ''' </summary>
    Private Function f_Definir_Tables_Travail() As Boolean

        'On traite le cas des grilles contenant un Data.DataView
        If TypeOf Me.DataSource Is DataView Then
            'Contrairement au cas des Data.DataTable, la modification d'un DataView modifie
            'également le DataTable sous-jacent.
            ' Choix des lignes imprimées/exportées intégrant les filtres et le tri
            ''1 - Duplication du DataTable
            Dim DVSource As DataView = CType(Me.DataSource, DataView)
            ' ToTable copies only the rows the view shows, in view order, so row r of
            ' _DataTable matches row r of the view and of f_Get_RowCount. The view's own
            ' rows are taken from the bound table itself, in view order (Mono's Table.Select
            ' with an empty sort follows an index, not the view). Those rows keep the table's
            ' relations, which GetParentRow needs for join columns. The ToTable copy belongs
            ' to no DataSet.
            _DataTable = DVSource.ToTable()
            ''2 - Selection des lignes du DataTable à imprimer
            _DataRows = (From l_Vue As DataRowView In DVSource Select l_Vue.Row).ToArray()
            _TableStyle = Me.TableStyles(0)
        ElseIf TypeOf Me.DataSource Is DataTable Then
            ' A bound DataTable is used as it is, not copied.
            _DataTable = CType(Me.DataSource, DataTable)
            _DataRows = CType(Me.DataSource, DataTable).Select("", "")
            _TableStyle = Me.TableStyles(0)
        ElseIf TypeOf Me.DataSource Is DataSet Then
            If Me.GetCurrentTableName.Length = 0 Then Return False
            _DataTable = CType(Me.DataSource, DataSet).Tables(Me.GetCurrentTableName)
            _DataRows = CType(Me.DataSource, DataSet).Tables(Me.GetCurrentTableName).Select("", "")
            ' The style is looked up by the current table's name, so that table needs a style with
            ' a matching MappingName.
            _TableStyle = Me.TableStyles(Me.GetCurrentTableName)
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Draws the caption, the page number when p_flag_Page is set, the column headers and a rule
    ''' below them, starting at _CurrentYPrint and moving it down. It also sets _RightXPrint, which
    ''' the later rules use.
    ''' </summary>
    Private Sub f_PrintHeaders(ByVal p_flag_Page As Boolean)
        Dim b As Brush
        Dim flag_ColumnsTruncated As Boolean
        Dim h_r As Integer
        Dim p As Pen
        Dim sf As StringFormat
        Dim r As Rectangle

        r = New Rectangle()
        h_r = 0
        p = New Pen(Color.Black)
        sf = New StringFormat
        b = New SolidBrush(Color.Black)

#Region "Configuration du rectangle de rowHeader avec le CaptionText"
        With r
            .X = _LeftXPrint
            .Y = _CurrentYPrint
            .Width = _PageBounds.Width
            ' The caption box is one line of CaptionFont high.
            .Height = CInt(Me.CaptionFont.GetHeight(_ePrint.Graphics))
        End With
#End Region

#Region "Affichage du CaptionText"
        With sf
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _ePrint.Graphics.DrawString(Me.CaptionText, Me.CaptionFont, b, r, sf)
#End Region
        If p_flag_Page Then
#Region "Affichage du numéro de page"
            ' The page number goes into the same box as the caption, right-aligned.
            _PageNum += 1
            Dim text As String = "Page " & _PageNum.ToString
            sf.Alignment = StringAlignment.Far
            _ePrint.Graphics.DrawString(text, Me.CaptionFont, b, r, sf)
            ' With a page number the cursor drops three caption heights; without one, it drops one
            ' caption height plus 3 pixels. A height of 14 gives 42 or 17.
            _CurrentYPrint += (r.Height * 3)
        Else
            _CurrentYPrint += (r.Height + 3)
#End Region
        End If

#Region "Constitution des en-têtes"
        With r
            .X = _LeftXPrint
            .Y = _CurrentYPrint
            .Width = 0
            .Height = 0
        End With
        For c As Integer = 0 To _TableStyle.GridColumnStyles.Count - 1
            ' Same test as f_Get_DataGrid_Column: a positive width and a VSDataGridTextBoxColumn.
            ' ExportVisible plays no part in printing.
            If _TableStyle.GridColumnStyles(c).Width > 0 AndAlso TypeOf _TableStyle.GridColumnStyles(c) Is VSDataGridTextBoxColumn Then
                ' Each column starts where the previous one ended; r.Width is 0 before the first.
                r.X += r.Width
                flag_ColumnsTruncated = False
                If r.X > _PageBounds.Right Then Exit For

                r.Width = _TableStyle.GridColumnStyles(c).Width
                ' A column crossing the right edge is cut to fit and is the last one drawn. At X
                ' 700 with width 150 and Right 800, it is drawn 100 wide.
                If r.X + r.Width > _PageBounds.Right Then
                    r.Width = _PageBounds.Right - r.X
                    flag_ColumnsTruncated = True
                End If

                If TypeOf _TableStyle.GridColumnStyles(c) Is VSDataGridTextBoxColumn Then
                    CType(_TableStyle.GridColumnStyles(c), VSDataGridTextBoxColumn).PrintHeader(_ePrint.Graphics, r, MyBase.Font)
                End If

                ' The header line is as high as the tallest r.Height left after the PrintHeader
                ' calls.
                If r.Height > h_r Then
                    h_r = r.Height
                End If

                If flag_ColumnsTruncated Then Exit For
            End If
        Next
#End Region

        _CurrentYPrint += h_r

        With r
            .X += .Width
        End With

        If r.X > _PageBounds.Right Then
            r.X = _PageBounds.Right
        End If
        ' Right end of the last header drawn, never past the page's right edge.
        _RightXPrint = r.X

        f_PrintLine()

        p.Dispose()
        b.Dispose()
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a rule across the printed table at the cursor and moves the cursor 3 pixels down.
    ''' </summary>
    Private Sub f_PrintLine()
        Dim p As New Pen(Color.Black)
        _ePrint.Graphics.DrawLine(p, _LeftXPrint, _CurrentYPrint, _RightXPrint, _CurrentYPrint)
        p.Dispose()
        _CurrentYPrint += 3
    End Sub


    ''' <summary>
    ''' Prints one data row at the cursor, with the same column placement and clipping as the
    ''' headers. It adds summed columns to the running totals, then moves the cursor down by the
    ''' tallest cell.
    ''' </summary>
    Private Sub f_PrintRow(ByVal p_DataRow As DataRow, ByVal p_rownum As Integer)
        Dim _oColumn As VSDataGridTextBoxColumn
        Dim flag_Truncated As Boolean
        Dim h_r As Integer
        Dim r As Rectangle

        r = New Rectangle()
        h_r = 0

#Region "Sélection du rowheader"
        With r
            .X = _LeftXPrint
            .Y = _CurrentYPrint
            .Width = 0
            .Height = 0
        End With

#End Region

        For c As Integer = 0 To _TableStyle.GridColumnStyles.Count - 1
            _oColumn = f_Get_DataGrid_Column(c)
            If Not _oColumn Is Nothing Then
                r.X += r.Width
                flag_Truncated = False

                If r.X > _PageBounds.Right Then Exit For
                r.Width = _TableStyle.GridColumnStyles(c).Width

                If r.X + r.Width > _PageBounds.Right Then
                    r.Width = _PageBounds.Right - r.X
                    flag_Truncated = True
                End If

                ' Read through f_Get_Valeur, so join columns print their parent value.
                Dim strText As Object = f_Get_Valeur(p_DataRow, c)

                Dim mColumn As VSDataGridTextBoxColumn = CType(_TableStyle.GridColumnStyles(c), VSDataGridTextBoxColumn)
                mColumn.PrintCell(_ePrint.Graphics, r, strText, p_rownum)

                ' Only columns with SumVisible and a non-null value are counted.
                If mColumn.SumVisible And Not IsDBNull(strText) Then

                    ' Val turns the value into a Double; text with no leading number adds 0.
                    If _ReportSumPrinted Then _ReportSum(c) += Val(strText)
                    If _BreakSumPrinted Then _BreakSum(c) += Val(strText)

                End If

                If r.Height > h_r Then
                    h_r = r.Height
                End If

                If flag_Truncated Then Exit For
            End If
        Next

        _CurrentYPrint += h_r
    End Sub

    ''' <summary>
    ''' Prints the sub-total line of a break group. It draws a rule, the label "BreakSumText :
    ''' _BreakSumValue" when a label is set and, on the same line, the sum of each summed column,
    ''' which is then cleared for the next group.
    ''' </summary>
    Private Sub f_PrintBreakSum()

        Dim b As New SolidBrush(Color.Black)
        Dim sf As New StringFormat()
        Dim h_r As Integer = 0
        Dim r As Rectangle = New Rectangle()
        Dim c_Column As Integer
        Dim mColumn As VSDataGridTextBoxColumn

        f_PrintLine()

#Region "Texte de Sommes de Rupture"
        If Not _BreakSumText.Length = 0 Then
            With r
                .X = _LeftXPrint
                .Y = _CurrentYPrint
                .Width = _PageBounds.Width
                .Height = CInt(Me.CaptionFont.GetHeight(_ePrint.Graphics))
            End With

            With sf
                .Alignment = StringAlignment.Near
                .LineAlignment = StringAlignment.Near
                .Trimming = StringTrimming.EllipsisCharacter
                .FormatFlags = StringFormatFlags.NoWrap
            End With

            _ePrint.Graphics.DrawString(_BreakSumText & " : " & _BreakSumValue, Me.HeaderFont, b, r, sf)
            h_r = r.Height
        End If
#End Region

        ' The cursor hasn't moved since the label, so the sums share its line. The line's height
        ' is the larger of the label's and the cells'.
        With r
            .X = _LeftXPrint
            .Y = _CurrentYPrint
            .Width = 0
            .Height = 0
        End With

        For c_Column = 0 To _TableStyle.GridColumnStyles.Count - 1
            mColumn = f_Get_DataGrid_Column(c_Column)
            If Not mColumn Is Nothing Then

                r.X += r.Width
                If r.X > _PageBounds.Right Then Exit For
                'Alors on dessine pas cette cellule.

                'Sinon :
                r.Width = _TableStyle.GridColumnStyles(c_Column).Width

                If r.X + r.Width > _PageBounds.Right Then
                    r.Width = _PageBounds.Right - r.X
                End If

                If TypeOf _TableStyle.GridColumnStyles(c_Column) Is VSDataGridTextBoxColumn Then

#Region "Dessin du CONTENU de la CELLULE"
                    '30/03/07 - Génération des Sommes de rupture pour chaque colonne ayant l'option Sum à True
                    If mColumn.SumVisible Then
                        ' Each printed total is zeroed right after, so the next group starts from
                        ' nothing.
                        CType(mColumn, VSDataGridTextBoxColumn).PrintCell(_ePrint.Graphics, r, _BreakSum(c_Column), 0)
                        _BreakSum(c_Column) = 0
                    End If
#End Region

                    If r.Height > h_r Then h_r = r.Height

                End If

            End If
        Next

        _CurrentYPrint += h_r

        b.Dispose()
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' Prints the grand-total line the same way as the break line, but with no value after the
    ''' label and without clearing the totals.
    ''' </summary>
    Private Sub f_PrintReportSum()
        Dim b As New SolidBrush(Color.Black)
        Dim sf As New StringFormat()
        Dim h_r As Integer = 0
        Dim r As Rectangle = New Rectangle()
        Dim c_Column As Integer
        Dim mColumn As VSDataGridTextBoxColumn

        f_PrintLine()

#Region "Texte du total général"
        If Not _ReportSumText.Length = 0 Then
            With r
                .X = _LeftXPrint
                .Y = _CurrentYPrint
                .Width = _PageBounds.Width
                .Height = CInt(Me.CaptionFont.GetHeight(_ePrint.Graphics))
            End With

            With sf
                .Alignment = StringAlignment.Near
                .LineAlignment = StringAlignment.Near
                .Trimming = StringTrimming.EllipsisCharacter
                .FormatFlags = StringFormatFlags.NoWrap
            End With

            _ePrint.Graphics.DrawString(_ReportSumText, Me.HeaderFont, b, r, sf)
            h_r = r.Height
        End If
#End Region

        With r
            .X = _LeftXPrint
            .Y = _CurrentYPrint
            .Width = 0
            .Height = 0
        End With
        For c_Column = 0 To _TableStyle.GridColumnStyles.Count - 1
            mColumn = f_Get_DataGrid_Column(c_Column)
            If Not mColumn Is Nothing Then

                r.X += r.Width
                If r.X > _PageBounds.Right Then Exit For
                'Alors on dessine pas cette cellule.

                'Sinon :
                r.Width = _TableStyle.GridColumnStyles(c_Column).Width

                If r.X + r.Width > _PageBounds.Right Then
                    r.Width = _PageBounds.Right - r.X
                End If

                If TypeOf _TableStyle.GridColumnStyles(c_Column) Is VSDataGridTextBoxColumn Then

#Region "Dessin du CONTENU de la CELLULE"
                    If mColumn.SumVisible Then
                        CType(mColumn, VSDataGridTextBoxColumn).PrintCell(_ePrint.Graphics, r, _ReportSum(c_Column), 0)
                    End If
#End Region
                    If r.Height > h_r Then h_r = r.Height

                End If

            End If
        Next

        _CurrentYPrint += h_r

        b.Dispose()
        sf.Dispose()
    End Sub


#Region "Excel Routines"
    Public Sub ExportExcel()
        ' Opens the export in a visible Excel workbook; the result is ignored.
        f_Excel_Export(0, "")
    End Sub
    ''' <summary>
    ''' Exporte la grille dans un classeur Excel sauf si aucun nom de fichier n'est spécifié
    ''' </summary>
    ''' <param name="p_Fichier">Nom du fichier Excel à générer</param>
    ''' <returns>True en cas de réussite</returns>
    Public Function ExportExcelData(ByVal p_Fichier As String) As Boolean
        Return f_Excel_Export(1, p_Fichier)
    End Function


    ''' <summary>
    ''' In the code here only the CSV export reads this; when it is False, no header line is
    ''' written.
    ''' </summary>
    Private _ExportColumnHeaders As Boolean = True

    ''' <summary>
    ''' Drives an Excel export through late-bound automation. Type 0 fills the formatted sheet and
    ''' leaves Excel visible on it. Type 1 fills a plain data sheet, saves it to p_Fichier when one
    ''' is given and closes the workbook. Returns True when the export finishes or a ProcessingStep
    ''' handler cancels, and False on a failed start, an unusable source, too many columns or an
    ''' error.
    ''' </summary>
    Private Function f_Excel_Export(ByVal p_TypeExport As Byte, ByVal p_Fichier As String) As Boolean
        Dim oXls, oWb, oSheet As Object

        Dim m_Excel_Started As Boolean = False
        Dim m_Show As Boolean = False
        Dim m_RetourOK As Boolean = False
        Dim m_Terminer As Boolean = False
        Dim m_Annule As Boolean = False
        Const m_Context As String = "VSDATAGRID - Export Excel"
        Dim m_msg As String

        oXls = Nothing
        oWb = Nothing
        oSheet = Nothing
        _Phase_Tableur = "Init"

        ' Cancelling here returns before Excel is touched.
        If Not f_Fire_StepEvent(5, _ExportStartStepMessage) Then
            m_Annule = True
            Return True
        End If


        If Not f_Definir_Tables_Travail() Then Return False

        ' Every column style counts here, exported or not.
        If _TableStyle.GridColumnStyles.Count > 256 Then
            m_msg = "Too many columns for Excel. Limit to 256."
            MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)
            Return False
        End If


        Cursor.Current = Cursors.WaitCursor

        _Phase_Tableur = "Open Excel"
        Try
            ' An Excel instance already running is reused. Only when none answers is one started,
            ' and m_Excel_Started then makes the cleanup quit it.
            oXls = GetObject(, "Excel.Application")
        Catch

            Try

                oXls = CreateObject("Excel.Application")
                m_Excel_Started = True

            Catch

                oXls = Nothing
                Cursor.Current = Cursors.Default
                m_msg = "Excel has failed to start"
                MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)
                Return False
            End Try

        End Try

        Try
            _Phase_Tableur = "Hide Excel"
            ' Excel stays hidden with screen updating off while the sheet is filled. Finally
            ' restores both whenever Excel is left running.
            oXls.visible = False
            _Phase_Tableur = "Suspend Screen Updating"
            oXls.ScreenUpdating = False
            _Phase_Tableur = "Add Book"

            ' A new workbook; its first worksheet receives the data.
            oWb = oXls.Workbooks.Add
            oSheet = oWb.Worksheets(1)
            oSheet.Name = "Export"

            Select Case p_TypeExport
                Case 0
                    If Not f_Excel_Sheet(oSheet) Then
                        m_Annule = True
                        Return True
                    End If
                    m_Show = True
                Case 1
                    If Not f_Excel_Sheet_Data(oSheet) Then
                        m_Annule = True
                        Return True
                    End If
                    m_RetourOK = True
            End Select

            If m_RetourOK AndAlso Not String.IsNullOrEmpty(p_Fichier) Then
                _Phase_Tableur = "Save File"
                If Not f_Fire_StepEvent(95, _ExportWriteStepMessage) Then
                    m_Annule = True
                    Return True
                End If
                ' Any existing file at the path is removed first, so SaveAs finds nothing there.
                If System.IO.File.Exists(p_Fichier) Then System.IO.File.Delete(p_Fichier)
                oWb.SaveAs(p_Fichier)
            End If
            m_Terminer = True

        Catch ex As Exception

            m_msg = "Internal Error : Export Excel" & vbCrLf & "-->" & _Phase_Tableur & vbCrLf & ex.Message
            MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)

        Finally
            Try
                ' After a cancel the workbook is closed unsaved. Excel is quit if this call
                ' started it; otherwise it is shown again with screen updating back on.
                If m_Annule Then
                    oWb.close(False)
                    If m_Excel_Started Then

                        oXls.quit()
                    Else
                        oXls.visible = True
                        oXls.ScreenUpdating = True
                    End If
                Else
                    ' A finished type 0 export leaves the workbook open and Excel visible; a type
                    ' 1 export closes its workbook.
                    If m_Show Then
                        _Phase_Tableur = "Show Application"
                        oXls.visible = True
                        oXls.ScreenUpdating = True
                        If oXls.WindowState = -4140 Then oXls.WindowState = -4143
                    Else
                        If oWb IsNot Nothing Then oWb.close(False)
                        If m_Excel_Started Then
                            oXls.quit()
                        Else
                            oXls.visible = True
                            oXls.ScreenUpdating = True
                        End If
                    End If
                End If
            Catch
            End Try

            ' COM references are released sheet first, then workbook, then application, whatever
            ' happened above.
            If Not oSheet Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(oSheet) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(oSheet)
                oSheet = Nothing
            End If
            If Not oWb Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(oWb) Then

                Runtime.InteropServices.Marshal.ReleaseComObject(oWb)
                oWb = Nothing
            End If
            If Not oXls Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(oXls) Then

                Runtime.InteropServices.Marshal.ReleaseComObject(oXls)
                oXls = Nothing
            End If
            Cursor.Current = Cursors.Default

        End Try

        ' Stays False when an exception was caught, so the caller sees the failure after the
        ' message box.
        Return m_Terminer
    End Function

    ''' <summary>
    ''' Fills the formatted sheet. The caption goes in bold in row 1 over the middle column and the
    ''' headers in row 3, with the header colour and medium borders. Each data row fills one sheet
    ''' row from row 4 down, in the column formats, with grid lines following the table style and
    ''' fitted column widths. Returns False when a ProcessingStep handler cancels.
    ''' </summary>
    Private Function f_Excel_Sheet(ByVal p_ExcelSheet As Object) As Boolean
        Const c_t2 As Integer = 3
        Dim c_c1 As Integer = 1

        Dim ff_Entier, _Decimal_Separator, _Thousand_Separator As String
        Dim p_text As String, _nlignes As Integer
        Dim m_column As VSDataGridTextBoxColumn
        Dim p_value As Object
        Dim c_c2 As Integer
        Dim c_temp, i, r As Integer
        Dim _Range As String
        Dim n, r1 As Object
        Dim Couleur As Color
        Dim borders As Object
        Dim m_percent As Integer

        c_temp = 1

        _Decimal_Separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        _Thousand_Separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        ff_Entier = "#" & _Thousand_Separator & "##0;-#" & _Thousand_Separator & "##0;0"

        _Phase_Tableur = "f_Excel_Sheet/Init"

        _nlignes = f_Get_RowCount()
        ' Last data row: headers sit on row 3, so n rows fill rows 4 to 3 + n; 10 rows end at row
        ' 13.
        c_c2 = c_t2 + _nlignes

        ' The caption column is the middle of the exported columns, rounded up: 5 columns give 3
        ' and 4 give 2.
        c_c1 = CInt(Math.Ceiling(Me.f_Get_Export_ColumnCount / 2))

        n = p_ExcelSheet.Cells(1, c_c1)
        n.Value = CaptionText
        n.Font.Bold = True
        n.WrapText = False
        n.HorizontalAlignment = -4108

#Region "Titres des colonnes"
        _Phase_Tableur = "f_Excel_Sheet/Headers"

        ' From here c_c1 counts exported columns only, so the cells stay contiguous when a style
        ' is skipped.
        c_c1 = 0

        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                c_c1 = c_c1 + 1
                r1 = p_ExcelSheet.Cells(c_t2, c_c1)
                r1.Value = _TableStyle.GridColumnStyles(i).HeaderText
            End If
        Next

        ' Number of exported columns, the right edge of every range below.
        c_temp = c_c1

        _Phase_Tableur = "f_Excel_Sheet/Style"

        _Range = f_Excel_GetRangeText(c_t2, 1, c_t2, c_temp)
        n = p_ExcelSheet.range(_Range)


        Couleur = HeaderBackColor
        ' VB's RGB builds the integer that Excel's Color property takes, with red in the low byte.
        n.interior.color = RGB(CInt(Couleur.R), CInt(Couleur.G), CInt(Couleur.B))
        n.NumberFormat = "@"

        For i = 7 To 10
            borders = n.borders(i)
            borders.linestyle = 1 'xlContinuous
            borders = n.borders(i)
            borders.weight = -4138 '' xlMedium
        Next

        ' Inner vertical lines need at least two columns.
        If c_temp > 1 Then
            borders = n.borders(11)  '' xlInsideVertical
            borders.linestyle = 1 'xlContinuous
            borders = n.borders(11)  '' xlInsideVertical
            borders.weight = -4138 '' xlMedium
        End If

        'Style des colonnes de cellules.
        c_c1 = 0
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                c_c1 = c_c1 + 1
                _Range = f_Excel_GetRangeText(c_t2 + 1, c_c1, c_c2, c_c1)
                n = p_ExcelSheet.range(_Range)
                ' NumberFormatLocal reads formats in the user's locale, so the format is built
                ' with the current culture's separators (False).
                n.NumberFormatlocal = f_Export_Get_Format(i, m_column, False)

            End If
        Next

#End Region

#Region "Lignes de données"
        _Phase_Tableur = "f_Excel_Sheet/Rows"
        For r = 0 To _nlignes - 1

            ' Reports progress every 100 rows, from 10 % to 90 %. With 1000 rows, row 500 reports
            ' 10 + 40 = 50 % and the message for rows 501 to 600.
            If r Mod 100 = 0 Then
                m_percent = CInt(10 + Math.Floor(r / _nlignes * 80))
                p_text = _ExportLinesStepMessage.Replace("#1", CStr(r + 1))
                p_text = p_text.Replace("#2", CStr(Math.Min(r + 100, _nlignes)))
                If Not f_Fire_StepEvent(m_percent, p_text) Then Return False
            End If
            c_c1 = 0

            For i = 0 To _TableStyle.GridColumnStyles.Count - 1
                m_column = f_Get_Export_Column(i)
                If Not m_column Is Nothing Then
                    p_value = f_Export_Get_Valeur(r, i, m_column)

                    c_c1 = c_c1 + 1
                    ' Data row r goes on sheet row 4 + r.
                    n = p_ExcelSheet.Cells(c_t2 + r + 1, c_c1)
                    n.Value = p_value
                End If
            Next
        Next
#End Region

#Region "Dessin des bordures du tableau"
        _Phase_Tableur = "f_Excel_Sheet/Borders"
        ' The borders cover the data rows only; the header range got its own above.
        _Range = f_Excel_GetRangeText(c_t2 + 1, 1, c_c2, c_temp)
        n = p_ExcelSheet.range(_Range)

        For i = 7 To 10
            borders = n.borders(i)
            borders.linestyle = 1 '' xlContinuous
            borders = n.borders(i)
            borders.weight = -4138 '' xlMedium
        Next


        ' Inner lines are drawn only for the Solid grid line style; any other style keeps just the
        ' outline.
        If Not _TableStyle.GridLineStyle = Windows.Forms.DataGridLineStyle.None Then

            If _TableStyle.GridLineStyle = Windows.Forms.DataGridLineStyle.Solid Then
                ' VERTICAL
                If c_temp > 1 Then
                    borders = n.borders(11)  '' xlInsideVertical

                    borders.linestyle = 1 '' xlContinuous
                    borders = n.borders(11)  '' xlInsideVertical

                    borders.weight = 2 '' xlThin

                End If

                ' HORIZONTAL
                If _nlignes > 1 Then
                    ' Inner horizontal lines need at least two rows.
                    borders = n.borders(12)  '' xlInsideHorizontal

                    borders.linestyle = 1 '' xlContinuous
                    borders = n.borders(12)  '' xlInsideHorizontal

                    borders.weight = 1 '' xlHairline

                End If

            End If
        End If
#End Region

        'Autofit columns
        c_c1 = 0
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                _Phase_Tableur = "f_Excel_Sheet/Autofit Column " & i
                c_c1 = c_c1 + 1
                n = p_ExcelSheet.Cells(1, c_c1)
                ' Fits the entire sheet column, caption row included.
                n.EntireColumn.AutoFit()
            End If
        Next

        n = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Fills a plain data sheet: headers in row 1, named "fields", data from row 2 and column
    ''' formats built inline with the current culture's separators. It writes no caption, colours or
    ''' borders.
    ''' </summary>
    Private Function f_Excel_Sheet_Data(ByVal p_ExcelSheet As Object) As Boolean
        Dim c_t2 As Integer = 1
        Dim c_c1 As Integer = 1

        Dim CustomFormat As String
        Dim Decimal_Fmt, _Decimal_Separator, _Thousand_Separator As String
        Dim p_text As String, _nlignes As Integer
        Dim m_column As VSDataGridTextBoxColumn, m_dt As Object
        Dim p_date As Date
        Dim c_c2 As Integer
        Dim c_temp, i, r As Integer

        Dim ff_Entier As String
        Dim _Range As String
        Dim n, r1 As Object

        Dim m_percent As Integer

        c_temp = 1
        _Decimal_Separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        _Thousand_Separator = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        ff_Entier = "#" & _Thousand_Separator & "##0;-#" & _Thousand_Separator & "##0;0"

        _Phase_Tableur = "f_Excel_SheetData/Init"

        _nlignes = f_Get_RowCount()
        ' With headers on row 1, the last data row is 1 + n.
        c_c2 = c_t2 + _nlignes


#Region "Titres des colonnes"
        _Phase_Tableur = "f_Excel_SheetData/Headers"

        c_c1 = 0

        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                c_c1 = c_c1 + 1
                r1 = p_ExcelSheet.Cells(c_t2, c_c1)
                r1.Value = _TableStyle.GridColumnStyles(i).HeaderText
            End If
        Next

        c_temp = c_c1

        _Range = f_Excel_GetRangeText(c_t2, 1, c_t2, c_temp)
        n = p_ExcelSheet.range(_Range)
        n.name = "fields"


        'Style des colonnes de cellules.
        c_c1 = 0
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                _Phase_Tableur = "f_Excel_SheetData/Format Column " & i
                c_c1 = c_c1 + 1
                _Range = f_Excel_GetRangeText(c_t2 + 1, c_c1, c_c2, c_c1)
                n = p_ExcelSheet.range(_Range)
                Select Case m_column.ColumnType
                    Case eTextBoxColumnType.String
                        n.NumberFormatlocal = "@"
                    Case eTextBoxColumnType.Integer
                        n.NumberFormatlocal = ff_Entier
                    Case eTextBoxColumnType.Decimal
                        If m_column.DecimalDigits > 0 Then
                            Decimal_Fmt = _Decimal_Separator & StrDup(m_column.DecimalDigits, "0")
                            CustomFormat = "#" & _Thousand_Separator & "##0" & Decimal_Fmt & ";-#" & _Thousand_Separator & "##0" & Decimal_Fmt & ";0" & Decimal_Fmt
                            n.NumberFormatlocal = CustomFormat
                        Else
                            n.NumberFormatlocal = ff_Entier
                        End If
                    Case eTextBoxColumnType.Pourcent
                        If m_column.DecimalDigits > 0 Then
                            n.NumberFormatlocal = "0" & _Decimal_Separator & StrDup(m_column.DecimalDigits, "0") & "%"
                        Else
                            n.NumberFormatlocal = "0" & "%"
                        End If
                    Case eTextBoxColumnType.Date
                        ' Date columns are left-aligned and keep the sheet's default format when
                        ' no ExportFormat is set.
                        n.HorizontalAlignment = -4131 '' xlLeft
                        If Not String.IsNullOrEmpty(m_column.ExportFormat) Then
                            n.NumberFormatlocal = m_column.ExportFormat
                        End If
                End Select
            End If
        Next

#End Region

#Region "Lignes de données"
        _Phase_Tableur = "f_Excel_SheetData/Rows"
        For r = 0 To _nlignes - 1

            If r Mod 100 = 0 Then
                m_percent = CInt(10 + Math.Floor(r / _nlignes * 80))
                p_text = _ExportLinesStepMessage.Replace("#1", CStr(r + 1))
                p_text = p_text.Replace("#2", CStr(Math.Min(r + 100, _nlignes)))
                If Not f_Fire_StepEvent(m_percent, p_text) Then Return False
            End If
            c_c1 = 0

            For i = 0 To _TableStyle.GridColumnStyles.Count - 1
                m_column = f_Get_Export_Column(i)
                If Not m_column Is Nothing Then
                    _Phase_Tableur = "f_Excel_SheetData/Row " & r & " Column " & i
                    ' Values are converted here rather than through f_Export_Get_Valeur.
                    ' MinTimeSpan columns have no case below and are written as they are read.
                    m_dt = f_Get_Valeur(_DataRows(r), i)

                    If m_column.ColumnType = eTextBoxColumnType.Date Then
                        If IsDate(m_dt) Then
                            p_date = m_dt
                            If p_date = m_column.MinDate Then
                                m_dt = ""
                            ElseIf Not String.IsNullOrEmpty(m_column.ExportFormat) Then
                                m_dt = p_date
                            Else
                                m_dt = Format(p_date, m_column.Format)
                            End If
                        Else
                            m_dt = ""
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Pourcent Then
                        ' Percentages are divided by 100 as they are, so 12.5 gives 0.125.
                        If IsDBNull(m_dt) Then m_dt = "" Else m_dt = m_dt / 100

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Boolean Then
                        If IsDBNull(m_dt) Then m_dt = "" Else m_dt = CBool(m_dt)
                    End If

                    c_c1 = c_c1 + 1
                    n = p_ExcelSheet.Cells(c_t2 + r + 1, c_c1)
                    n.Value = m_dt
                End If
            Next
        Next
#End Region

        n = Nothing
        Return True
    End Function
#End Region

    Public Shared Function f_Excel_GetRangeText(ByVal p_Cell1_Row As Integer, ByVal p_Cell1_Column As Integer, ByVal p_Cell2_Row As Integer, ByVal p_Cell2_Column As Integer) As String
        ' Builds an A1 range name from 1-based row and column numbers: (3, 1, 3, 4) gives "A3:D3".
        ' The OpenOffice and OpenXML sheets use it too.
        Return f_Excel_ColumnNumber_2_Letter(p_Cell1_Column) & p_Cell1_Row.ToString & ":" & f_Excel_ColumnNumber_2_Letter(p_Cell2_Column) & p_Cell2_Row.ToString
    End Function
    Public Shared Function f_Excel_ColumnNumber_2_Letter(ByVal p_ColumnNumber As Integer) As String
        Dim lettre As Integer
        f_Excel_ColumnNumber_2_Letter = ""
        Do While p_ColumnNumber <> 0
            ' Converts a 1-based column number to letters in base 26 with no zero digit. For 28,
            ' 27 mod 26 = 1 gives B and leaves 27 \ 26 = 1, which gives A, so "AB". 26 gives "Z"
            ' and 0 gives an empty string.
            lettre = (p_ColumnNumber - 1) Mod 26
            p_ColumnNumber = (p_ColumnNumber - 1) \ 26
            f_Excel_ColumnNumber_2_Letter = Chr(65 + lettre) & f_Excel_ColumnNumber_2_Letter
        Loop
    End Function

    Public Sub ExportOpenOffice()
        ' Opens the export in a visible OpenOffice Calc document; the result is ignored.
        f_OpenOffice_Export(0, "")
    End Sub

    Private _ExportStartStepMessage As String = ""
    Private _ExportLinesStepMessage As String = ""
    Private _ExportWriteStepMessage As String = ""

    ''' <summary>
    ''' Drives the OpenOffice export through the UNO service manager. It loads a hidden Calc
    ''' document and keeps its controllers locked while type 0 fills the sheet, then shows the
    ''' window. The return value follows the same rules as in f_Excel_Export.
    ''' </summary>
    Private Function f_OpenOffice_Export(ByVal p_TypeExport As Byte, ByVal p_Fichier As String) As Boolean
        Dim oXls, _Books, _Book, _Sheet As Object
        Dim oProxy() As Object
        Dim m_OpenOffice_Started As Boolean = False
        Dim m_Show As Boolean = False
        Dim m_RetourOK As Boolean = False
        Dim m_Terminer As Boolean = False
        Dim m_Annule As Boolean = False
        Const m_Context As String = "VSDATAGRID - Export OpenOffice"

        Dim m_msg As String

        oXls = Nothing
        _Books = Nothing
        _Book = Nothing
        _Sheet = Nothing
        _Phase_Tableur = "Init"

        If Not f_Fire_StepEvent(5, _ExportStartStepMessage) Then
            m_Annule = True
            Return True
        End If

        If Not f_Definir_Tables_Travail() Then Return False

        Cursor.Current = Cursors.WaitCursor

        _Phase_Tableur = "Create ServiceManager"
        Try
            oXls = CreateObject("com.sun.star.ServiceManager")
            ' This flag lets the cleanup terminate the desktop after a cancel or a non-shown
            ' export.
            m_OpenOffice_Started = True

        Catch
            oXls = Nothing
            Cursor.Current = Cursors.Default
            m_msg = "OpenOffice has failed to start"
            MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)
            Return False
        End Try

        Try
            _Phase_Tableur = "Create Desktop"

            _Books = oXls.createInstance("com.sun.star.frame.Desktop")

            _Phase_Tableur = "Add Book"

            'Setting Hidden to True is the best way to improve performance. 
            'OpenOffice's speed depends on the document recalculation on screen.
            ReDim oProxy(0)
            ' The Hidden property passed to loadComponentFromURL keeps the new document's window
            ' hidden while it is filled.
            oProxy(0) = oXls.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            oProxy(0).Name = "Hidden"
            oProxy(0).value = True
            _Book = _Books.loadComponentFromURL( _
                 "private:factory/scalc", "_blank", 0, oProxy)
            _Sheet = _Book.getSheets.getByIndex(0)
            _Sheet.Name = "Export"

            ' The controllers stay locked during the fill; the cleanup unlocks them when the
            ' window is shown.
            _Book.LockControllers()

            Select Case p_TypeExport
                Case 0
                    If Not f_OpenOffice_Sheet(oXls, _Book, _Sheet) Then
                        m_Annule = True
                        Return True
                    End If
                    m_Show = True
                Case 1
                    m_RetourOK = True
            End Select

            If m_RetourOK AndAlso Not String.IsNullOrEmpty(p_Fichier) Then
                _Phase_Tableur = "Save File"
                If Not f_Fire_StepEvent(95, _ExportWriteStepMessage) Then
                    m_Annule = True
                    Return True
                End If
                If System.IO.File.Exists(p_Fichier) Then System.IO.File.Delete(p_Fichier)
                _Book.SaveAs(p_Fichier)
            End If
            m_Terminer = True

        Catch

            m_msg = "Internal Error : Export OpenOffice" & vbCrLf & "-->" & _Phase_Tableur
            MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)


        Finally
            Try
                ' After a cancel the document is closed. The desktop is terminated when this call
                ' started it; otherwise the window is shown and unlocked.
                If m_Annule Then
                    _Book.close()
                    If m_OpenOffice_Started Then
                        _Books.Terminate()
                    Else
                        _Book.getCurrentController.getFrame.getContainerWindow.setVisible(True)
                        _Book.UnlockControllers()
                    End If
                Else
                    If m_Show Then
                        _Phase_Tableur = "Show Application"
                        _Book.getCurrentController.getFrame.getContainerWindow.setVisible(True)
                        _Book.UnlockControllers()
                    Else
                        _Book.close()
                        If m_OpenOffice_Started Then _Books.Terminate()
                    End If
                End If
            Catch

            End Try

            ' UNO references are released from the sheet up to the service manager, whatever
            ' happened above.
            If Not _Sheet Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(_Sheet) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(_Sheet)
                _Sheet = Nothing
            End If
            If Not _Book Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(_Book) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(_Book)
                _Book = Nothing
            End If
            If Not _Books Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(_Books) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(_Books)
                _Books = Nothing
            End If
            If Not oXls Is Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(oXls) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(oXls)
                oXls = Nothing
            End If
            Cursor.Current = Cursors.Default

        End Try

        Return m_Terminer
    End Function

    ''' <summary>
    ''' Fills the Calc sheet with the same layout as the Excel sheet: caption over the middle column
    ''' in the first row, headers in the third row and data below. It works through 0-based cell
    ''' positions, number format ids from the document and UNO border structs.
    ''' </summary>
    Private Function f_OpenOffice_Sheet(ByVal p_ooServiceManager As Object, ByVal p_ooBook As Object, ByVal p_ooSheet As Object) As Boolean
        Dim c1 As Object
        Dim Bordure_ExtBasic As Object
        Dim oBorders As Object
        Dim c_t1 As Integer
        Dim c_t2 As Integer : c_t2 = 3
        Dim c_c1 As Integer : c_c1 = 1

        Dim CustomFormat As String
        Dim _Decimal_Separator, _Thousand_Separator As String
        Dim p_text As String
        Dim m_column As VSDataGridTextBoxColumn, m_dt As Object
        Dim p_date As Date
        Dim m_columnscount As Integer, m_rowscount As Integer
        Dim c_c2 As Integer
        Dim i, r, c As Integer

        Dim ff1 As String, ff2 As String

        Dim FormatId1 As Integer = -1
        Dim FormatId2 As Integer = -1
        Dim FormatId3 As Integer = -1
        Dim _Range As String
        Dim c_n_sheets As Object, current_sheet As Object
        Dim n As Object
        Dim m_percent As Integer

        Dim oProtection As Object

        c_n_sheets = Nothing
        current_sheet = Nothing

        _Phase_Tableur = "f_OpenOffice_Sheet/Init"

        ' The sheet's columns, used at the end to fit widths.
        c_n_sheets = p_ooSheet.GetColumns()

        'From VB FMT_STR to OOo FMT_STR 
        'OOo FMT_STR shall be competent ENGLISH. Not local.
        Dim cultureInf As System.Globalization.CultureInfo
        Dim twoLetterISOCurrentCulture As String
        twoLetterISOCurrentCulture = System.Globalization.CultureInfo.CurrentCulture.Name
        ' Built from the culture name with user overrides off, so the culture's default separators
        ' are used even when the user has changed them.
        cultureInf = New System.Globalization.CultureInfo(twoLetterISOCurrentCulture, False)
        _Decimal_Separator = cultureInf.NumberFormat.NumberDecimalSeparator
        _Thousand_Separator = cultureInf.NumberFormat.NumberGroupSeparator
        ff1 = "#" & _Thousand_Separator & "##0;-#" & _Thousand_Separator & "##0;0"


        ' Ids for the integer and text formats are looked up once here; the other formats are
        ' looked up per column.
        FormatId1 = f_OpenOffice_Get_FormatId(p_ooBook, ff1)
        FormatId3 = f_OpenOffice_Get_FormatId(p_ooBook, "@")

        Bordure_ExtBasic = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.BorderLine")
        Dim _LineWhite As Object = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.BorderLine")

        With Bordure_ExtBasic
            .Color = 0
            .InnerLineWidth = 0
            .OuterLineWidth = 40
            .LineDistance = 0
        End With
        With _LineWhite
            .Color = 0
            .InnerLineWidth = 0
            .OuterLineWidth = 60
            .LineDistance = 0
        End With


        ' Table border for the data rows: the outer lines use the wider line and the inner
        ' horizontal and vertical lines the narrower one.
        oBorders = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.TableBorder")
        oBorders.TopLine = _LineWhite
        oBorders.IsTopLineValid = True
        oBorders.BottomLine = _LineWhite
        oBorders.IsBottomLineValid = True
        oBorders.LeftLine = _LineWhite
        oBorders.IsLeftLineValid = True
        oBorders.RightLine = _LineWhite
        oBorders.IsRightLineValid = True
        oBorders.HorizontalLine = Bordure_ExtBasic
        oBorders.IsHorizontalLineValid = True
        oBorders.VerticalLine = Bordure_ExtBasic
        oBorders.IsVerticalLineValid = True

        ' Table border for the headers: every line set, inner vertical ones included, uses the
        ' wider line, and no inner horizontal line is set.
        oProtection = p_ooServiceManager.Bridge_GetStruct("com.sun.star.table.TableBorder")
        oProtection.TopLine = _LineWhite
        oProtection.IsTopLineValid = True
        oProtection.BottomLine = _LineWhite
        oProtection.IsBottomLineValid = True
        oProtection.LeftLine = _LineWhite
        oProtection.IsLeftLineValid = True
        oProtection.RightLine = _LineWhite
        oProtection.IsRightLineValid = True
        oProtection.VerticalLine = _LineWhite
        oProtection.IsVerticalLineValid = True

        m_rowscount = f_Get_RowCount()
        c_c2 = c_t2 + m_rowscount
        m_columnscount = CInt(Math.Ceiling(Me.f_Get_Export_ColumnCount / 2))


        ' GetCellByPosition is 0-based (column, row), so column m_columnscount - 1 of row 0 is the
        ' cell the Excel path writes at row 1, column m_columnscount.
        c1 = p_ooSheet.GetCellByPosition(m_columnscount - 1, 0)
        c1.NumberFormat = FormatId3
        c1.String = CaptionText
        c1.CharWeight = 150
        c1.HoriJustify = 2 'Centré
        c1.IsTextWrapped = False

#Region "Titres des colonnes"
        _Phase_Tableur = "f_OpenOffice_Sheet/Headers"

        c = -1

        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then

                c += 1

                ' Row c_t2 - 1 = 2 is the third sheet row, the same row that is named "3" in the
                ' range text below.
                c1 = p_ooSheet.GetCellByPosition(c, c_t2 - 1)
                c1.NumberFormat = FormatId3

                c1.String = _TableStyle.GridColumnStyles(i).HeaderText
            End If
        Next

        ' Count of exported columns, 1-based for the range names.
        c_t1 = c + 1

        'Style des colonnes d'en-tête.
        _Phase_Tableur = "f_OpenOffice_Sheet/Style"
        _Range = f_Excel_GetRangeText(c_t2, 1, c_t2, c_t1)
        n = p_ooSheet.getCellRangeByName(_Range)
        n.CellBackColor = f_OpenOffice_Color_to_Integer(HeaderBackColor)
        n.NumberFormat = FormatId3
        n.TableBorder = oProtection

#Region "Style des colonnes de cellules."
        c = -1
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then

                _Phase_Tableur = "f_OpenOffice_Sheet/Format Column " & i
                c += 1
                ' Range names are 1-based: exported column c + 1, rows 4 to 3 + n.
                _Range = f_Excel_GetRangeText(c_t2 + 1, c + 1, c_c2, c + 1)
                n = p_ooSheet.getCellRangeByName(_Range)

                Select Case m_column.ColumnType
                    Case eTextBoxColumnType.String
                        n.NumberFormat = FormatId3
                    Case eTextBoxColumnType.Integer
                        n.NumberFormat = FormatId1
                    Case eTextBoxColumnType.Decimal
                        If m_column.DecimalDigits > 0 Then
                            ff2 = _Decimal_Separator & StrDup(m_column.DecimalDigits, "0")
                            CustomFormat = "#" & _Thousand_Separator & "##0" & ff2 & ";-#" & _Thousand_Separator & "##0" & ff2 & ";0" & ff2
                            n.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, CustomFormat)
                        Else
                            n.NumberFormat = FormatId1
                        End If
                    Case eTextBoxColumnType.Pourcent
                        If m_column.DecimalDigits > 0 Then
                            CustomFormat = "0" & _Decimal_Separator & StrDup(m_column.DecimalDigits, "0") & "%"
                        Else
                            CustomFormat = "0%"
                        End If
                        n.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, CustomFormat)
                    Case eTextBoxColumnType.Date
                        n.HoriJustify = 1
                        If Not String.IsNullOrEmpty(m_column.ExportFormat) Then
                            n.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, m_column.ExportFormat)
                        Else
                            n.NumberFormat = FormatId3
                        End If
                    Case eTextBoxColumnType.MinTimeSpan
                        ' Minute counts get an hours-and-minutes format; the values are divided by
                        ' 1440 below.
                        CustomFormat = "[HH]:MM"
                        n.NumberFormat = f_OpenOffice_Get_FormatId(p_ooBook, CustomFormat)
                End Select

            End If
        Next

#End Region
#End Region

#Region "Lignes de données"
        _Phase_Tableur = "f_OpenOffice_Sheet/Rows"
        For r = 0 To m_rowscount - 1

            If r Mod 100 = 0 Then
                m_percent = CInt(10 + Math.Floor(r / m_rowscount * 80))
                p_text = _ExportLinesStepMessage.Replace("#1", CStr(r + 1))
                p_text = p_text.Replace("#2", CStr(Math.Min(r + 100, m_rowscount)))
                If Not f_Fire_StepEvent(m_percent, p_text) Then Return False
            End If

            c = -1
            For i = 0 To _TableStyle.GridColumnStyles.Count - 1
                m_column = f_Get_Export_Column(i)
                If Not m_column Is Nothing Then
                    c += 1
                    _Phase_Tableur = "f_OpenOffice_Sheet/Row " & r & " Column " & i
                    m_dt = f_Get_Valeur(_DataRows(r), i)

                    ' Data row r sits at 0-based row 3 + r, which is sheet row 4 + r.
                    c1 = p_ooSheet.GetCellByPosition(c, c_t2 + r)
                    ' Null cells are written as empty text before any type test.
                    If IsDBNull(m_dt) = True Then
                        c1.String = ""
                    ElseIf m_column.ColumnType = eTextBoxColumnType.Date Then
                        If IsDate(m_dt) Then
                            p_date = m_dt
                            If p_date = m_column.MinDate Then
                                c1.String = ""
                            ElseIf Not String.IsNullOrEmpty(m_column.ExportFormat) Then
                                c1.Value = p_date
                            Else
                                m_dt = Format(p_date, m_column.Format)
                                c1.String = m_dt
                            End If
                        Else
                            c1.String = ""
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.MinTimeSpan Then
                        Dim m_integer As Integer
                        If Integer.TryParse(m_dt, m_integer) Then
                            ' 90 minutes gives 0.0625 of a day; a value that isn't a whole number
                            ' leaves the cell unwritten.
                            c1.value = m_integer / 1440
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Pourcent Then
                        Dim m_double As Double
                        ' Parsing as Double keeps fractional percentages, so 12.5 gives 0.125,
                        ' unlike the Integer parse in f_Export_Get_Valeur.
                        If Double.TryParse(CStr(m_dt), m_double) Then

                            c1.value = m_double / 100
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Boolean Then
                        c1.Value = CBool(m_dt)

                    ElseIf m_column.ColumnType = eTextBoxColumnType.String Then
                        ' Text columns go through String so the cell keeps text; the remaining
                        ' types go to Value.
                        c1.String = CStr(m_dt)
                    Else
                        c1.Value = m_dt
                    End If

                End If
            Next
        Next
#End Region

#Region "Dessin des bordures du tableau"
        _Phase_Tableur = "f_OpenOffice_Sheet/Borders"
        _Range = f_Excel_GetRangeText(c_t2 + 1, 1, c_c2, c_t1)
        n = p_ooSheet.getCellRangeByName(_Range)
        n.TableBorder = oBorders
#End Region

        'Autofit columns
        c = -1
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then

                c += 1
                _Phase_Tableur = "f_OpenOffice_Sheet/Autofit Column " & i
                ' Sets optimal width on the sheet column at the same 0-based position as the
                ' exported column.
                current_sheet = c_n_sheets.getByIndex(c)
                current_sheet.OptimalWidth = True
            End If
        Next

        n = Nothing
        c1 = Nothing
        current_sheet = Nothing

        Return True

    End Function

#Region "OOo : Insérer/trouver un id dans le tableau des cells numberFormat"
    Private Function f_OpenOffice_Get_FormatId(ByVal p_oDoc As Object, ByVal p_NumberFormat As String) As Integer
        ' A one-entry cache: asking again for the same format string on the same document
        ' returns the previous id without querying the document.
        Static curr3FormatId As Integer = -1
        Static last_NumberFormat As String = ""
        Static last_Doc As Object = Nothing

        'p_NumberFormat : new format set
        If p_NumberFormat = last_NumberFormat AndAlso p_oDoc Is last_Doc Then
            Return curr3FormatId
        End If

        ' The key is stored before the lookup, so a failed lookup is cached too: the same format
        ' on the same document returns -1 again without a new query.
        last_NumberFormat = p_NumberFormat
        last_Doc = p_oDoc

        'Dans la méthode QueryKey, par application d'un formatage ENGLISH
        'sur un document dont la Locale est NON ANGLAIS, le format n'est
        'pas trouvé, et retourne "-1".
        curr3FormatId = p_oDoc.getNumberFormats.queryKey(p_NumberFormat, p_oDoc.CharLocale, False)

        ' An unknown format is added to the document's formats in its CharLocale; if adding
        ' throws, -1 is returned.
        If curr3FormatId = -1 Then
            Try
                curr3FormatId = p_oDoc.getNumberFormats.addNew(p_NumberFormat, p_oDoc.CharLocale)
            Catch
                curr3FormatId = -1
            End Try
        End If

        Return curr3FormatId
    End Function

#End Region

    ''' <summary>
    ''' Packs a colour as 0xRRGGBB with red in the high byte, the layout UNO colour properties take.
    ''' (255, 128, 0) becomes "&amp;Hff8000", which is 16744448. The Excel path uses RGB instead,
    ''' which puts red in the low byte.
    ''' </summary>
    Public Shared Function f_OpenOffice_Color_to_Integer(ByVal Color As System.Drawing.Color) As Integer
        Dim s_Color, sr, sg, sb As String

        ' A zero component gives "00". Other components are turned into hex and padded to two
        ' digits below, so 10 gives "a" and then "0a".
        sr = CStr(IIf(Color.R = 0, "00", Color.R.ToString("x")))
        sg = CStr(IIf(Color.G = 0, "00", Color.G.ToString("x")))
        sb = CStr(IIf(Color.B = 0, "00", Color.B.ToString("x")))

        s_Color = "&H" & sr.PadLeft(2, "0"c) & sg.PadLeft(2, "0"c) & sb.PadLeft(2, "0"c)
        Return CInt(s_Color)

    End Function

#Region "OpenXML Routines"
    Public Function ExportOpenXML(ByVal p_Path As String) As Boolean
        ' Writes an .xlsx file at p_Path through ClosedXML. Returns True when it is saved or
        ' cancelled and False otherwise, as the other exports do.
        Return f_OpenXml_Export(0, p_Path)
    End Function

    Private Function f_OpenXml_Export(ByVal p_TypeExport As Byte, ByVal p_Fichier As String) As Boolean
        Dim m_Terminer As Boolean = False
        Dim m_Annule As Boolean = False
        Const m_Context As String = "VSDATAGRID - Export Open XML"

        Dim m_msg As String

        _Phase_Tableur = "Init"

        If Not f_Fire_StepEvent(5, _ExportStartStepMessage) Then
            m_Annule = True
            Return True
        End If

        If Not f_Definir_Tables_Travail() Then Return False

        Cursor.Current = Cursors.WaitCursor

        _Phase_Tableur = "Create Workbook"
        ' The workbook is built in memory; nothing is written until SaveAs.
        Dim ClosedXMLWorkbook As New ClosedXML.Excel.XLWorkbook

        Try
            _Phase_Tableur = "Add Sheet"

            Dim ClosedXMLSheet As ClosedXML.Excel.IXLWorksheet = ClosedXMLWorkbook.Worksheets.Add("Export")
            Select Case p_TypeExport
                Case 0
                    If Not f_OpenXml_Sheet(ClosedXMLSheet) Then
                        m_Annule = True
                        Return True
                    End If
                Case 1
            End Select

            _Phase_Tableur = "Save File"
            If Not f_Fire_StepEvent(95, _ExportWriteStepMessage) Then
                m_Annule = True
                Return True
            End If

            ' Any existing file at the path is removed first.
            If System.IO.File.Exists(p_Fichier) Then System.IO.File.Delete(p_Fichier)
            ClosedXMLWorkbook.SaveAs(p_Fichier)
            m_Terminer = True


        Catch ex As Exception
            m_msg = "Internal Error : Export OpenXML" & vbCrLf & "-->" & _Phase_Tableur & vbCrLf & ex.Message
            MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)

        Finally
            ' Only the cursor needs restoring; there is no external application to close.
            Cursor.Current = Cursors.Default
        End Try

        Return m_Terminer
    End Function

    ''' <summary>
    ''' Builds the same layout as the Excel sheet with ClosedXML: caption in row 1, headers in row
    ''' 3, data from row 4 and fitted widths.
    ''' </summary>
    Private Function f_OpenXml_Sheet(ByVal p_WorkSheet As ClosedXML.Excel.IXLWorksheet) As Boolean

        Dim c1 As ClosedXML.Excel.IXLCell
        Dim c_t1 As Integer : c_t1 = 1
        Dim c_t2 As Integer : c_t2 = 3
        Dim c_c1 As Integer : c_c1 = 1
        Dim c_c2 As Integer

        Dim p_text As String, _nlignes As Integer
        Dim m_columnscount As Integer
        Dim c_r As Integer
        Dim c_temp, i, r As Integer

        Dim _Range As String
        Dim ClosedXMLRange As ClosedXML.Excel.IXLRange

        Dim m_percent As Integer

        _Phase_Tableur = "f_openxml_Sheet/Init"

        _nlignes = f_Get_RowCount()
        c_c2 = c_t2 + _nlignes

        m_columnscount = CInt(Math.Ceiling(Me.f_Get_Export_ColumnCount / 2))

        ' Same middle-column rule as the Excel sheet: 5 exported columns give column 3.
        c1 = p_WorkSheet.Cell(1, m_columnscount)
        c1.Value = CaptionText
        c1.Style.Font.SetBold()
        c1.Style.Alignment.SetWrapText(False)
        c1.Style.Alignment.SetHorizontal(ClosedXML.Excel.XLAlignmentHorizontalValues.Center)

#Region "Titres des colonnes"
        _Phase_Tableur = "f_openxml_Sheet/Headers"

        Dim m_column As VSDataGridTextBoxColumn
        c_c1 = 0

        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                c_c1 = c_c1 + 1
                p_WorkSheet.Cell(c_t2, c_c1).Value = _TableStyle.GridColumnStyles(i).HeaderText
            End If
        Next

        c_temp = c_c1

        _Phase_Tableur = "f_openxml_Sheet/Style"

        _Range = f_Excel_GetRangeText(c_t2, 1, c_t2, c_temp)
        ClosedXMLRange = p_WorkSheet.Range(_Range)
        ClosedXMLRange.Style.Fill.SetBackgroundColor(ClosedXML.Excel.XLColor.FromColor(HeaderBackColor))
        ClosedXMLRange.Style.NumberFormat.SetFormat("@")
        ClosedXMLRange.Style.Border.SetOutsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)
        ClosedXMLRange.Style.Border.SetInsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)

        'Style des colonnes de cellules.
        c_c1 = 0
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then

                c_c1 = c_c1 + 1
                _Range = f_Excel_GetRangeText(c_t2 + 1, c_c1, c_c2, c_c1)
                ClosedXMLRange = p_WorkSheet.Range(_Range)
                ' Uses invariant separators here, where the Excel automation path uses the current
                ' culture's through NumberFormatLocal.
                ClosedXMLRange.Style.NumberFormat.SetFormat(f_Export_Get_Format(i, m_column, True))
            End If
        Next

#End Region

#Region "Lignes de données"
        _Phase_Tableur = "f_openxml_Sheet/Rows"

        Dim m_value As Object
        For r = 0 To _nlignes - 1


            If r Mod 100 = 0 Then
                m_percent = CInt(10 + Math.Floor(r / _nlignes * 80))

                p_text = _ExportLinesStepMessage.Replace("#1", CStr(r + 1))
                p_text = p_text.Replace("#2", CStr(Math.Min(r + 100, _nlignes)))
                If Not f_Fire_StepEvent(m_percent, p_text) Then Return False
            End If

            c_c1 = 0
            For i = 0 To _TableStyle.GridColumnStyles.Count - 1
                m_column = f_Get_Export_Column(i)
                If Not m_column Is Nothing Then


                    m_value = f_Export_Get_Valeur(r, i, m_column)

                    c_c1 += 1
                    ' Values come from f_Export_Get_Valeur, so dates, minutes and percentages are
                    ' converted as for Excel.
                    p_WorkSheet.Cell(c_t2 + r + 1, c_c1).SetValue(m_value)
                End If
            Next
        Next
#End Region

#Region "Dessin des bordures du tableau"
        _Phase_Tableur = "f_openxml_Sheet/Borders"
        _Range = f_Excel_GetRangeText(c_t2 + 1, 1, c_c2, c_temp)
        ClosedXMLRange = p_WorkSheet.Range(_Range)
        ' The medium outline always frames the data rows; the inner lines depend on the grid line
        ' style below.
        ClosedXMLRange.Style.Border.SetOutsideBorder(ClosedXML.Excel.XLBorderStyleValues.Medium)

        'Force les bordures sur les cellules hors entete
        If Not _TableStyle.GridLineStyle = Windows.Forms.DataGridLineStyle.None Then

            If _TableStyle.GridLineStyle = Windows.Forms.DataGridLineStyle.Solid Then
                ' HORIZONTAL
                If _nlignes > 1 Then ClosedXMLRange.Style.Border.SetInsideBorder(ClosedXML.Excel.XLBorderStyleValues.Hair)

                ' VERTICAL
                If c_temp > 1 Then
                    c_c1 = 0
                    ' Thin right borders go on the exported columns. The loop stops before the
                    ' last column style, whose right side is the outline when it is exported.
                    For c_r = 0 To _TableStyle.GridColumnStyles.Count - 2
                        m_column = f_Get_Export_Column(c_r)
                        If Not m_column Is Nothing Then
                            c_c1 = c_c1 + 1
                            _Range = f_Excel_GetRangeText(c_t2 + 1, c_c1, c_c2, c_c1)
                            ClosedXMLRange = p_WorkSheet.Range(_Range)
                            ClosedXMLRange.Style.Border.SetRightBorder(ClosedXML.Excel.XLBorderStyleValues.Thin)
                        End If
                    Next
                End If

            End If
        End If
#End Region

        c_c1 = 0
        For i = 0 To _TableStyle.GridColumnStyles.Count - 1
            m_column = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                _Phase_Tableur = "f_openxml_Sheet/Autofit Column " & i
                c_c1 = c_c1 + 1
                ' Fits the entire sheet column, caption row included.
                p_WorkSheet.Cell(1, c_c1).WorksheetColumn.AdjustToContents()
            End If
        Next

        ClosedXMLRange = Nothing

        Return True

    End Function
#End Region

#Region "Export CSV (ou autre séparateur)"
    Public Function ExportCSV(ByVal p_Path As String, ByVal p_Separator As String) As Boolean
        ' Both overloads hand a new writer to f_Export_CSV_Start; the second also passes the
        ' decimal comma choice.
        Return f_Export_CSV_Start(p_Path, New VSCtlCSVStreamWriter(p_Path, p_Separator))
    End Function
    Public Function ExportCSV(ByVal p_Path As String, ByVal p_Separator As String, ByVal p_DecimalPointIsComma As Boolean) As Boolean
        Return f_Export_CSV_Start(p_Path, New VSCtlCSVStreamWriter(p_Path, p_Separator, p_DecimalPointIsComma))
    End Function

    ''' <summary>
    ''' Runs the CSV export with a writer the caller built before any check, so each exit path here
    ''' closes it. Returns True when finished or cancelled, and False when the source is unusable or
    ''' an error occurs.
    ''' </summary>
    Private Function f_Export_CSV_Start(ByVal p_Path As String, ByRef p_oCSV As VSCtlCSVStreamWriter) As Boolean
        Dim m_Annule As Boolean = False
        Dim m_Terminer As Boolean = False
        Const m_Context As String = "VSDATAGRID - Export Fichier CSV"
        Dim m_msg As String

        If Not f_Fire_StepEvent(5, _ExportStartStepMessage) Then
            m_Annule = True
            ' Cancelled at the start: the writer is closed and the call counts as done.
            p_oCSV.Close()
            Return True
        End If

        If Not f_Definir_Tables_Travail() Then
            p_oCSV.Close()
            Return False
        End If

        Cursor.Current = Cursors.WaitCursor

        Try
            ' A cancel during the rows leaves m_Terminer False, so Finally closes the writer.
            If Not f_Export_CSV(p_oCSV) Then
                m_Annule = True
                Return True
            End If

            If Not f_Fire_StepEvent(95, _ExportWriteStepMessage) Then
                m_Annule = True
                Return True
            End If
            p_oCSV.Close()
            m_Terminer = True

        Catch ex As Exception
            m_msg = "Internal Error : Export CSV" & vbCrLf & ex.Message
            MsgBox(m_msg, MsgBoxStyle.Critical, m_Context)

        Finally
            ' Closing after a failure ignores its own errors.
            If Not m_Terminer Then
                Try
                    p_oCSV.Close()
                Catch
                End Try
            End If
            Cursor.Current = Cursors.Default
        End Try

        Return m_Terminer
    End Function

    ''' <summary>
    ''' Writes an optional header line, then one line per data row with the exported columns in
    ''' order. Values are converted more loosely than for the spreadsheets: dates go out as Date,
    ''' minute counts stay in minutes and Booleans are written as text.
    ''' </summary>
    Private Function f_Export_CSV(ByRef p_oCSV As VSCtlCSVStreamWriter) As Boolean

        Dim m_column As VSDataGridTextBoxColumn, m_dt As Object
        Dim p_date As Date
        Dim m_rowscount As Integer
        Dim i, r As Integer

        Dim m_percent As Integer
        Dim _msg As String

        If _ExportColumnHeaders Then
            ' On écrit d'abord les en-têtes des colonnes : une ligne contenant ces entêtes
            For i = 0 To _TableStyle.GridColumnStyles.Count - 1
                m_column = f_Get_Export_Column(i)
                If Not m_column Is Nothing Then
                    p_oCSV.AddValue(_TableStyle.GridColumnStyles(i).HeaderText)
                End If
            Next

        End If

        ' Ecriture des lignes
        m_rowscount = Me.f_Get_RowCount()

        For r = 0 To m_rowscount - 1
            If r Mod 100 = 0 Then

                m_percent = CInt(10 + Math.Floor(r / m_rowscount * 80))

                _msg = _ExportLinesStepMessage.Replace("#1", CStr(r + 1))
                _msg = _msg.Replace("#2", CStr(Math.Min(r + 100, m_rowscount)))
                If Not f_Fire_StepEvent(m_percent, _msg) Then Return False
            End If

            ' NewLine starts each data row before its values are added.
            p_oCSV.NewLine()

            For i = 0 To _TableStyle.GridColumnStyles.Count - 1
                m_column = f_Get_Export_Column(i)
                If Not m_column Is Nothing Then
                    m_dt = f_Get_Valeur(_DataRows(r), i)

                    If IsDBNull(m_dt) = True Then
                        m_dt = ""
                    End If

                    ' MinDate or a value that isn't a date gives an empty field; other dates are
                    ' passed to the writer as Date values.
                    If m_column.ColumnType = eTextBoxColumnType.Date Then
                        If IsDate(m_dt) Then
                            p_date = m_dt
                            If p_date = m_column.MinDate Then
                                m_dt = ""
                            Else
                                m_dt = p_date
                            End If
                        Else
                            m_dt = ""
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.MinTimeSpan Then
                        Dim m_integer As Integer
                        If Integer.TryParse(m_dt, m_integer) Then
                            ' Whole minutes stay whole minutes here, where the spreadsheet exports
                            ' divide them by 1440.
                            m_dt = m_integer
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Pourcent Then
                        Dim m_integer As Integer
                        If Integer.TryParse(m_dt, m_integer) Then
                            m_dt = m_integer / 100
                        End If
                    ElseIf m_column.ColumnType = eTextBoxColumnType.Boolean Then
                        ' The empty string left by a null cell stays empty; other values become
                        ' "True" or "False".
                        If Not m_dt.Equals("") Then m_dt = CBool(m_dt).ToString
                    End If
                    p_oCSV.AddValue(m_dt)
                End If
            Next
        Next

        Return True
    End Function

#End Region

#Region "Export VMC"
    ''' <summary>
    ''' Describes each exported column as one VMC header item: its header text with a format code.
    ''' The codes are T for text, N plus the decimal digits for numbers (N0 for integers), P plus
    ''' digits for percentages, D plus the export format for dates, and S otherwise. An unusable
    ''' source gives an empty list.
    ''' </summary>
    Public Function ExportVMCColumns() As List(Of String)
        Dim l_Col As New List(Of String)
        Dim lColumnCount As Integer = 1
        Dim sColumnFormat As String

        If Not f_Definir_Tables_Travail() Then Return l_Col

        lColumnCount = 0
        For i As Integer = 0 To _TableStyle.GridColumnStyles.Count - 1
            Dim m_column As VSDataGridTextBoxColumn = f_Get_Export_Column(i)
            If Not m_column Is Nothing Then
                lColumnCount += 1
                Dim _Titre As String = _TableStyle.GridColumnStyles(i).HeaderText
                Select Case m_column.ColumnType
                    Case eTextBoxColumnType.String
                        sColumnFormat = "T"
                    Case eTextBoxColumnType.Integer
                        sColumnFormat = "N0"
                    Case eTextBoxColumnType.Decimal
                        sColumnFormat = "N" & m_column.DecimalDigits.ToString("0")
                    Case eTextBoxColumnType.Pourcent
                        sColumnFormat = "P" & m_column.DecimalDigits.ToString("0")
                    Case eTextBoxColumnType.Date
                        If Not String.IsNullOrEmpty(m_column.ExportFormat) Then
                            sColumnFormat = "D" & m_column.ExportFormat
                        Else
                            ' Dates without an ExportFormat get this fixed pattern.
                            sColumnFormat = "Djj/mm/aaaa"
                        End If
                    Case Else
                        sColumnFormat = "S"
                End Select
                ' Header "Nom" with format "T" becomes "D00003Nom01TD00".
                l_Col.Add(f_VMC_Format_Demande_Tableur_Entete_Colonne(_Titre, sColumnFormat))
            End If
        Next
        Return l_Col
    End Function

    ''' <summary>
    ''' Builds one string per data row, each exported value prefixed with its length by
    ''' f_VMC_Format_Demande_Tableur_Donnees. Rows are read from _DataTable by position, which for a
    ''' DataView is the ToTable copy in view order.
    ''' </summary>
    Public Function ExportVMCData() As List(Of String)
        Dim m_Text As String, m_Value As String
        Dim m_date As Date
        Dim m_Rowscount, r As Integer

        Dim m_List As New List(Of String)

        If Not f_Definir_Tables_Travail() Then Return m_List

        m_Rowscount = Me.f_Get_RowCount()

        For r = 0 To m_Rowscount - 1
            m_Text = ""
            For c As Integer = 0 To _TableStyle.GridColumnStyles.Count - 1
                Dim m_column As VSDataGridTextBoxColumn = f_Get_Export_Column(c)
                If Not m_column Is Nothing Then
                    ' Read by MappingName straight from the table, not through f_Get_Valeur.
                    Dim m_dt As Object = _DataTable.Rows(r)(_TableStyle.GridColumnStyles(c).MappingName)


                    If IsDBNull(m_dt) = True Then
                        m_Value = ""

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Integer Then
                        m_Value = CInt(m_dt).ToString("0")

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Decimal Then
                        ' Uses the invariant culture with DecimalDigits places: 3.14159 with 2
                        ' digits gives "3.14".
                        m_Value = CDbl(m_dt).ToString("0." & StrDup(m_column.DecimalDigits, "0"c), System.Globalization.CultureInfo.InvariantCulture)

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Date Then
                        If IsDate(m_dt) Then
                            m_date = CDate(m_dt)
                            If m_date = m_column.MinDate Then
                                m_Value = ""
                            ElseIf Not String.IsNullOrEmpty(m_column.ExportFormat) Then
                                m_Value = m_date
                            Else
                                m_Value = Format(m_date, m_column.Format)
                            End If
                        Else
                            m_Value = ""
                        End If

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Pourcent Then
                        m_dt = m_dt / 100
                        ' 25 gives 0.25, written "0.25".
                        m_Value = CDbl(m_dt).ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)

                    ElseIf m_column.ColumnType = eTextBoxColumnType.Boolean Then
                        m_dt = CBool(m_dt)
                        m_Value = m_dt.ToString

                        '=> simple string
                    Else
                        m_Value = m_dt.ToString
                    End If
                    ' The values "12" and "abc" give "0212" and "03abc", joined as "021203abc".
                    m_Text &= f_VMC_Format_Demande_Tableur_Donnees(m_Value)
                End If
            Next
            m_List.Add(m_Text)
        Next
        Return m_List
    End Function

    ''' <summary>
    ''' Formats a header item as "D00", the title length on three digits and the title, the format
    ''' length on two digits and the format, then "D00".
    ''' </summary>
    Private Function f_VMC_Format_Demande_Tableur_Entete_Colonne(ByVal p_Titre As String, ByVal p_Format As String) As String
        Dim m_Stream As String = "D"
        m_Stream &= "00"
        m_Stream &= p_Titre.Length.ToString("000") & p_Titre
        m_Stream &= p_Format.Length.ToString("00") & p_Format
        m_Stream &= "D"
        m_Stream &= "00"
        Return m_Stream
    End Function

    Private Function f_VMC_Format_Demande_Tableur_Donnees(ByVal p_Donnee As String) As String
        ' Prefixes a value with its length: two hex digits up to 255 (20 gives "14"), beyond that
        ' "L" and four decimal digits (300 gives "L0300").
        Dim m_Longueur As Integer = p_Donnee.Length
        Dim m_Stream As String

        If m_Longueur > 255 Then
            m_Stream = "L" & m_Longueur.ToString("0000")
        Else
            m_Stream = f_Tool_Convert_Integer_To_Hexa(CUInt(m_Longueur), 2)
        End If
        m_Stream &= p_Donnee
        Return m_Stream
    End Function
#End Region

#End Region

    ''' <summary>
    ''' The cell events carry the hit row and column and the mouse position.
    ''' </summary>
    Public Event DoubleClick As VSCellPositionEventHandler
    Public Event BackgroundDoubleClick()
    Public Event BackgroundRightClick As VSCellPositionEventHandler
    Public Event RightClick As VSCellPositionEventHandler
    Public Event LeftClick As VSCellPositionEventHandler
    Public Event ColumnHeaderLeftClick As VSCellPositionEventHandler
    Public Event ColumnHeaderRightClick As VSCellPositionEventHandler
    ''' <summary>
    ''' Raised by the selection methods once they get past their early exits, whether or not a flag
    ''' changed.
    ''' </summary>
    Public Event SelectionChanged()
    Public Event DragDrop As VSGridDragEventHandler
    Public Event ColumnMoved As VSGridColumnMovedEventHandler

    'Permet de supprimer la table qui enrichit la requête
    ' de l'ensemble des données pour permettre le tri exhaustif
    Dim _tabSupRelation As New List(Of String)

    ''' <summary>
    ''' Raises the click events and keeps the row selection: a click selects its row alone, Ctrl+click
    ''' adds or removes the row and Shift+click adds the rows from the last one selected. A left press
    ''' on a cell or a column header arms the drag that OnMouseMove starts.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Hit test at the press point; pos carries row, column and mouse coordinates to the
        ' events.
        Dim ht As DataGrid.HitTestInfo = MyBase.HitTest(e.X, e.Y)
        Dim pos As New VSCellPositionEventArgs(ht.Row, ht.Column, e.X, e.Y)
        Dim strText As String = ""

        ' Cleared on each press; only the Ctrl and Shift branches set it.
        _CancelMouseUpEvent = False
        If ht.Type = DataGrid.HitTestType.Cell OrElse ht.Type = DataGrid.HitTestType.RowHeader Then
            ' ModifierKeys is compared for equality, so Ctrl+Shift matches neither branch and acts
            ' as a plain click.
            If e.Button = MouseButtons.Left AndAlso _RowSelectionEnabled AndAlso Control.ModifierKeys = Keys.Control Then
                ' The current row stays where it is, so the base press and release are skipped.
                If Me(ht.Row) Then UnSelect(ht.Row) Else SelectRange(ht.Row, ht.Row)
                _CancelMouseUpEvent = True
            ElseIf e.Button = MouseButtons.Left AndAlso _RowSelectionEnabled AndAlso Control.ModifierKeys = Keys.Shift AndAlso _LastRowClicked > -1 Then
                ' Adds the rows between the anchor and the clicked row to the existing selection
                ' without moving the anchor. With anchor 3, a click on 7 adds rows 3 to 7.
                SelectRange(Math.Min(_LastRowClicked, ht.Row), Math.Max(_LastRowClicked, ht.Row))
                _CancelMouseUpEvent = True
            Else
                MyBase.OnMouseDown(e)
                If e.Button = MouseButtons.Left Then
                    ' A plain left click keeps only the clicked row selected and makes it the
                    ' anchor.
                    UnSelectAllRows()
                    Me.Select(ht.Row)
                End If
            End If
            ' A second click while _DoubleClickUnreleased is set is raised as LeftClick or
            ' RightClick instead.
            If e.Clicks > 1 AndAlso Not _DoubleClickUnreleased Then
                ' Mono counts clicks until a release: when the double-click opens a modal window, its release never
                ' reaches the grid and the next presses still count 2 until one is released here.
                _DoubleClickUnreleased = True
                RaiseEvent DoubleClick(Me, pos)
            ElseIf e.Button = MouseButtons.Left Then
                RaiseEvent LeftClick(Me, pos)
            ElseIf e.Button = MouseButtons.Right Then
                RaiseEvent RightClick(Me, pos)
            End If
        Else
            ' A left press on a column header sorts in f_Sort_Column, not in the base.
            If Not (e.Button = MouseButtons.Left AndAlso ht.Type = DataGrid.HitTestType.ColumnHeader AndAlso f_Sort_Column(ht.Column)) Then MyBase.OnMouseDown(e)
            ' By this point the base has handled the press, unless f_Sort_Column sorted on a left
            ' press on a header.
            If ht.Type = DataGrid.HitTestType.ColumnHeader Then
                ' Type-ahead then searches the clicked column.
                f_KeySearch_Init(ht.Column)
                If e.Button = MouseButtons.Left Then RaiseEvent ColumnHeaderLeftClick(Me, pos)
                If e.Button = MouseButtons.Right Then RaiseEvent ColumnHeaderRightClick(Me, pos)
            ElseIf e.Clicks > 1 Then
                ' A multi-click away from cells and row headers.
                RaiseEvent BackgroundDoubleClick()
            ElseIf e.Button = MouseButtons.Right Then
                RaiseEvent BackgroundRightClick(Me, pos)
            End If
        End If

        If e.Button = MouseButtons.Left AndAlso (ht.Type = DataGrid.HitTestType.Cell OrElse ht.Type = DataGrid.HitTestType.ColumnHeader) Then
            ' Header drags carry an empty text; cell drags carry the cell's text.
            If ht.Type = DataGrid.HitTestType.Cell AndAlso Not IsDBNull(Me.Item(ht.Row, ht.Column)) Then strText = CStr(Me.Item(ht.Row, ht.Column))
            _DragSource = New VSGridDragEventArgs(Me, ht.Row, ht.Column, ht.Type, strText)
            ' A box of SystemInformation.DragSize centred on the press: a 4 × 4 size spans X - 2
            ' to X + 2.
            _DragBox = New Rectangle(e.X - _DragSize.Width \ 2, e.Y - _DragSize.Height \ 2, _DragSize.Width, _DragSize.Height)
        End If
    End Sub

    ' Mono's DataGrid keeps the sort arrow of each header in this internal property (No, Ascending, Descending).
    Private Shared ReadOnly _SortArrow As System.Reflection.PropertyInfo = GetType(DataGridColumnStyle).GetProperty("ArrowDrawingMode", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)

    ''' <summary>
    ''' Sorts the list on the column whose header is pressed, as .NET's DataGrid does: ascending, then the
    ''' other way on the column already sorted. Mono's DataGrid sorts ascending every time (it compares the
    ''' list's sort descriptor by reference, and a DataView makes a new one each time) and fails when the
    ''' list is sorted on a column the style doesn't show. Both the grid's and the table style's AllowSorting
    ''' must allow it. Returns False when the grid shows none of its table styles: the base handles the press.
    ''' </summary>
    Private Function f_Sort_Column(ByVal p_Column As Integer) As Boolean
        ' Looking up a style by list name gives Nothing when no style maps to that name.
        Dim l_Style As DataGridTableStyle = Me.TableStyles(GetCurrentTableName())
        If l_Style Is Nothing OrElse p_Column >= l_Style.GridColumnStyles.Count Then Return False
        ' No list manager, or a list that isn't an IBindingList, gives Nothing.
        Dim l_List As IBindingList = TryCast(If(Me.ListManager Is Nothing, Nothing, Me.ListManager.List), IBindingList)
        Dim l_Column As DataGridColumnStyle = l_Style.GridColumnStyles(p_Column)
        ' Returns True without sorting when sorting is off, the list can't sort or is empty, or
        ' the column has no property. The press is consumed, so the base doesn't sort either.
        If Not (Me.AllowSorting AndAlso l_Style.AllowSorting) OrElse l_List Is Nothing OrElse Not l_List.SupportsSorting _
            OrElse l_List.Count = 0 OrElse l_Column.PropertyDescriptor Is Nothing Then Return True

        Dim l_Direction As ListSortDirection = ListSortDirection.Ascending
        ' The first press sorts ascending, the next on the same column descending and the next
        ' ascending again; a press on another column starts ascending.
        If l_Column.PropertyDescriptor.Equals(l_List.SortProperty) AndAlso l_List.SortDirection = ListSortDirection.Ascending Then l_Direction = ListSortDirection.Descending
        ' As .NET's DataGrid does, an open edit ends, committed to its own row, before the list is sorted.
        Me.EndEdit(l_Style.GridColumnStyles(Me.CurrentCell.ColumnNumber), Me.CurrentCell.RowNumber, False)
        Me.ListManager.EndCurrentEdit()
        l_List.ApplySort(l_Column.PropertyDescriptor, l_Direction)
        If _SortArrow IsNot Nothing Then
            For Each l_Col As DataGridColumnStyle In l_Style.GridColumnStyles
                ' The sorted column gets its direction plus one, 1 for ascending and 2 for
                ' descending, and every other column gets 0, matching the order No, Ascending,
                ' Descending.
                _SortArrow.SetValue(l_Col, [Enum].ToObject(_SortArrow.PropertyType, If(l_Col Is l_Column, l_Direction + 1, 0)))
            Next
        End If
        ' The join columns cache their values by row position: emptied before the repaint, not after it.
        f_Refresh_Columns()
        Me.Refresh()
        Return True
    End Function

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' After a Ctrl or Shift press the base release is skipped.
        If Not _CancelMouseUpEvent Then MyBase.OnMouseUp(e)
        _DoubleClickUnreleased = False
        ' Any release disarms a pending drag.
        _DragBox = Rectangle.Empty
        _DragSource = Nothing
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Se X et Y sont loin du centre de DragBox,
        ' c'est un drag-and-drop
        If (e.Button And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left Then
            ' A drag starts once the left button is held and the pointer has left the box armed at
            ' the press.
            If Not _DragBox = Rectangle.Empty AndAlso _
          Not _DragBox.Contains(e.X, e.Y) Then
                ' The working-area origin is noted for OnQueryContinueDrag before DoDragDrop runs
                ' the drag.
                _ScreenOffset = SystemInformation.WorkingArea.Location
                MyBase.DoDragDrop( _
               _DragSource, DragDropEffects.All)
            End If
        End If
    End Sub

    Protected Overrides Sub OnQueryContinueDrag(ByVal e As System.Windows.Forms.QueryContinueDragEventArgs)
        MyBase.OnQueryContinueDrag(e)
        ' The bounds checked are those of the form holding the grid.
        Dim frmForm As Windows.Forms.Form = MyBase.FindForm()
        ' Cancel the drag if the mouse moves off the form.
        ' The screenOffset takes into account any
        ' desktop bands that may be at the top or left
        ' side of the screen.
        If Control.MousePosition.X - _ScreenOffset.X < frmForm.DesktopBounds.Left Or _
      Control.MousePosition.X - _ScreenOffset.X > frmForm.DesktopBounds.Right Or _
      Control.MousePosition.Y - _ScreenOffset.Y < frmForm.DesktopBounds.Top Or _
      Control.MousePosition.Y - _ScreenOffset.Y > frmForm.DesktopBounds.Bottom Then

            ' Leaving the form cancels the drag and disarms it.
            e.Action = DragAction.Cancel
            ' Reset DragBox and Source
            _DragBox = Rectangle.Empty
            _DragSource = Nothing
        End If
    End Sub

    Protected Overrides Sub OnDragOver(ByVal e As System.Windows.Forms.DragEventArgs)
        ' L'élément drop sur un autre DataGrid du formulaire
        MyBase.OnDragOver(e)
        ' Only a VSGridDragEventArgs payload is accepted, as a move; anything else shows no drop.
        If Not e.Data.GetDataPresent(GetType(VSGridDragEventArgs)) _
      Then
            e.Effect = DragDropEffects.None
            Exit Sub
        Else
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As System.Windows.Forms.DragEventArgs)
        MyBase.OnDragDrop(e)
        If Not e.Data.GetDataPresent(GetType(VSGridDragEventArgs)) _
      Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If
        ' dans le Grid
        Dim gdea As VSGridDragEventArgs = CType(e.Data.GetData(GetType(VSGridDragEventArgs)), VSGridDragEventArgs)

        ' Drop coordinates are in screen space, so they are turned into client coordinates before
        ' the hit test.
        Dim DragPt As Point = MyBase.PointToClient(New Point(e.X, e.Y))
        Dim ht As DataGrid.HitTestInfo = MyBase.HitTest(DragPt)
        If ht.Type = DataGrid.HitTestType.ColumnHeader Then
            'Reorder columns
            If Not gdea.Grid Is Me OrElse Not gdea.HitType = DataGrid.HitTestType.ColumnHeader Then Exit Sub
            ' A header dropped on a header of the same grid moves the column; other header drops
            ' do nothing.
            f_Move_Columns(gdea.Column, ht.Column, DragPt.X)
            Exit Sub
        End If

        Dim strText As String
        ' The target text, like the source's, is empty off a cell or for a null value.
        If ht.Type = DataGrid.HitTestType.Cell AndAlso Not IsDBNull(Me.Item(ht.Row, ht.Column)) Then
            strText = CType(Me.Item(ht.Row, ht.Column), String)
        Else
            strText = ""
        End If

        Dim _event As New VSGridDragEventArgs(Me, ht.Row, ht.Column, ht.Type, strText)

        ' DragDrop is raised with the source payload first and the target second, and only for a
        ' move.
        If e.Effect = DragDropEffects.Move Then RaiseEvent DragDrop(gdea, _event)
    End Sub

    Private Sub VSDataGrid_ColumnHeaderLeftClick(ByVal sender As Object, ByVal e As VSCellPositionEventArgs) Handles Me.ColumnHeaderLeftClick
        f_Refresh_Columns()
    End Sub

    Private Sub VSDataGrid_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataSourceChanged
        ' New data: the columns are refreshed.
        f_Refresh_Columns()
    End Sub

    Private Sub VSDataGrid_Navigate(ByVal sender As Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles Me.Navigate
        ' After moving to another table the selection's row indexes no longer apply, so it is
        ' cleared.
        UnSelectAllRows()
    End Sub

    Protected Overrides Sub OnCurrentCellChanged(ByVal e As System.EventArgs)
        MyBase.OnCurrentCellChanged(e)
        ' Mono's DataGrid repaints only the row headers when the current row moves: the rows are
        ' repainted so that the current-row colours of SetRowBrushes follow it.
        Invalidate()
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        ' Entering switches type-ahead off. The next header click sets a new column through
        ' f_KeySearch_Init, which also resets the last match.
        _KeySearchColumn = -1
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        Try
            MyBase.OnLeave(e)
        Catch ex As NullReferenceException When Me.ListManager Is Nothing
            ' Mono's DataGrid ends the edit of its list on leaving, even when no list is bound.
        End Try
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal kpe As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(kpe)

        ' Letters, digits, punctuation and symbols start a search; spaces and control keys don't.
        If Char.IsLetterOrDigit(kpe.KeyChar) _
            OrElse Char.IsPunctuation(kpe.KeyChar) OrElse Char.IsSymbol(kpe.KeyChar) Then
            f_KeySearch_Go(kpe.KeyChar)
        End If
    End Sub
End Class
