' Extends the WinForms DataGridView with state for keyboard search, page printing with break and
' report sums, export step messages, header groups, copy and undo/redo collections, associated
' grids, filtering and its own row, column and cell selection lists. The constructor builds these
' helper collections and hooks the editing, cell-change and horizontal-scroll handlers, after
' InitializeProperties has set the grid defaults. The parameterless Dispose unhooks the same
' handlers and releases the collections and rows. Assigning Datasource, DataMember or
' PermanentFilter reapplies filtering through SetFilter, using the attached filter bar's filter
' when there is one and an empty filter otherwise. Shadowed Rows, RowTemplate and SelectionMode
' expose VSDataGridViewRow-typed rows and select a first row or cell when the mode changes.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Collections
Imports System.Collections.Generic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class VSDataGridView
    Inherits System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Keyboard search state, reset by the f_KeySearch_Init(-1) call in InitializeProperties.
    ''' </summary>
    Private _KeySearchColumn As Integer
    Private _KeySearchRow As Integer
    Private _KeySearchChar As Char

    ''' <summary>
    ''' Printing working state. The public properties in the printing region set only the titles,
    ''' title font, sum texts, sum flags and break column; these counters and flags start at zero,
    ''' False or empty.
    ''' </summary>
    Private _ePrint As PrintPageEventArgs
    Private _LeftXPrint As Integer = 0
    Private _RightXPrint As Integer = 0
    Private _CurrentYPrint As Integer = 0
    Private _RowNumPrint As Integer = 0
    Private _PageNum As Integer = 0
    Private _flag_Printing As Boolean = False
    Private _PageBounds As Rectangle
    ''' <summary>
    ''' Both sum arrays are declared without a size, so they stay Nothing until they are allocated.
    ''' </summary>
    Private _ReportSum() As Double
    Private _BreakSum() As Double
    Private _ReportSumPrinted As Boolean = False
    Private _BreakSumPrinted As Boolean = False
    Private _ReportSumText As String = ""
    Private _BreakSumText As String = ""
    Private _BreakMappingName As String = ""
    Private _BreakValue As Object
    Private _BreakSumValue As Object
    Private _flag_Break_Activated As Boolean = False
    Private _flag_Break_Detected As Boolean = False
    Private _Phase_Tableur As String = ""

    Private _ExportStartStepMessage As String = ""
    Private _ExportLinesStepMessage As String = ""
    Private _ExportWriteStepMessage As String = ""
    Private _ExportColumnHeaders As Boolean = True

    ''' <summary>
    ''' Both start at -1, which is outside every valid row or column index.
    ''' </summary>
    Private _BeginSelectionIndex As Integer = -1
    Private _EndSelectionIndex As Integer = -1

    Private _Title As String = ""
    Private _SubTitle As String = ""
    Private _blnPrintRowHeader As Boolean
    Private _TitleFont As Drawing.Font
    Private _DisplayIndexTable As Integer()

    Private _oDataSource As Object
    Private _strMember As String

    Private _CurrentClickPosition As Point
    Private _colGroupes As VSDatagridViewHeaderGroupCollection

    ''' <summary>
    ''' Copy state; _CopieCell is created in the constructor with this grid as owner and is exposed
    ''' through GetCopieEnCours.
    ''' </summary>
    Private _CopieEnCours As Boolean
    Private _CopieCell As VsDataGridViewCopyCollection
    Private _LastSelectedCell As DataGridViewCell

    ''' <summary>
    ''' Undo/redo history, created in the constructor with this grid passed as owner.
    ''' </summary>
    Private _oModifications As vsDataGridViewUndoRedoCollection

    ''' <summary>
    ''' Grids linked to this one. Dispose removes this grid's AssociationSelectionChanged and
    ''' AssociationCopyChanged handlers from each entry, then empties the list.
    ''' </summary>
    Private _oListAssociation As List(Of VSDataGridView)
    Private _blnAllowUserToChangeEditionMode As Boolean
    Private _blnActivateEnhancedCopyMode As Boolean
    Private _blnAllowGridManageCopyPasteCut As Boolean
    Private _blnActivateColumnSelectionOnClick As Boolean
    Private _blnPasteInProgress As Boolean

    ''' <summary>
    ''' The permanent and current filters both start as String.Empty in the constructor; the current
    ''' one is readable through ActualFilter.
    ''' </summary>
    Private _strFiltrePermanent As String
    Private _strFiltreCourant As String
    Private _oFilterBar As VSDataGridViewFilterBar
    Private _oCurrentDatasource As Object
    Private _strCurrentDataMember As String
    Private _blnAssociationEnCours As Boolean

    ''' <summary>
    ''' Created together with the field and disposed in the parameterless Dispose.
    ''' </summary>
    Private _cmsMenu As New ContextMenuStrip

    Private _GroupeCourant As VSDatagridViewHeaderGroup
    Private _TypeSelectionCourante As eDataGridViewTypeSelection

    'Variables gérant les sélections de cellules
    Private _ListSelectionLignes As SortedList(Of Integer, Integer)
    ''' <summary>
    ''' The selection lists are keyed by integer counters; the three _intLast...SelectionKey fields
    ''' below start at 0.
    ''' </summary>
    Private _ListSelectionColonnes As SortedList(Of Integer, Integer)
    Private _ListSelectionCellules As SortedList(Of Integer, sDataGridViewCellCoordinate)
    ''' <summary>
    ''' Its Type member is what CurrentSelectionType returns.
    ''' </summary>
    Private _sLastSelection As sDataGridViewLastSelection
    Private _sLastPosition As sDataGridViewCellCoordinate
    Private _blnSelectionEncours As Boolean
    Private _blnSelectionChange As Boolean

    ''' <summary>
    ''' Wraps the base column collection, which the constructor assigns to its Columns property.
    ''' </summary>
    Private _Columns As VSDataGridViewColumnCollection

    Private _intLastRowSelectionKey As Integer
    Private _intLastColSelectionKey As Integer
    Private _intLastCellSelectionKey As Integer
    Private _blnAutomaticSelectionOnRightClick As Boolean
    Private _blnDisplayCopyOrigineCell As Boolean
    Private _blnSuspendLayout As Boolean
    ''' <summary>
    ''' Set to True as the first step of the parameterless Dispose, before any teardown.
    ''' </summary>
    Private _blnDisposing As Boolean
    Private _blnStartMultiSelect As Boolean
    ''' <summary>
    ''' Title lines; the constructor starts this as an empty list.
    ''' </summary>
    Private _lstTitleLine As List(Of String)

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

#End Region

#Region "Control events management"

    ''' <summary>
    ''' Shadows the base DoubleClick event, so handlers attached through this type receive a
    ''' VSCellPositionEventHandler signature instead of the base EventHandler.
    ''' </summary>
    Public Shadows Event DoubleClick As VSCellPositionEventHandler
    Public Event BackgroundDoubleClick As BackgroundDoubleClickEventHandler
    Public Event BackgroundRightClick As VSCellPositionEventHandler
    Public Event RightClick As VSCellPositionEventHandler
    Public Event LeftClick As VSCellPositionEventHandler
    Public Event ColumnHeaderRightClick As VSCellPositionEventHandler
    Public Event Calculate As CalculateEventHandler
    Public Event GetSourceList As GetSourceListEventHandler

    Public Event CodeChanged As CodeChangedEventHandler
    Public Event ContextMenuShow As ContextMenuShowEventHandler
    Public Event CellFormating As CellFormatingEventHandler
    Public Event CellHeaderFormating As CellHeaderFormatingEventHandler

    Public Event UserQueryUndo As UserQueryUndoEventHandler
    Public Event UserQueryRedo As UserQueryRedoEventHandler
    Public Event UserQueryPaste As UserQueryPasteEventHandler
    Public Event UserQueryCopy As UserQueryCopyEventHandler

    Public Event ProcessingStep As VSProcessingStepEventHandler
    Public Event Reseted As ResetedEventHandler
    Public Event DefaultSort As DefaultSortEventHandler

#End Region

    ''' <summary>
    ''' Last cursor position, kept as a plain field.
    ''' </summary>
    Private _lastCursorPos As Point

#Region "Class Initialization"


    ''' <summary>
    ''' The whole setup runs inside a Try with an empty Catch. If any step throws, the exception is
    ''' swallowed and every later step is skipped, so fields assigned after that point stay at their
    ''' defaults.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        Try
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call
            InitializeProperties()

            'Gere evenement permettant l'affichage d'un combo dans une cellule'
            AddHandler Me.EditingControlShowing, AddressOf Me.dataGridView1_EditingControlShowing
            AddHandler Me.CellValueChanged, AddressOf Me._DataGridView_CellValueChanged

            ' This runs after InitializeProperties, which set AutoSize, so EnableResizing is the
            ' mode that stays in force and the fixed height of 30 then applies.
            ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
            Me.ColumnHeadersHeight = 30
            ' Each helper collection receives Me, so it works against this grid instance.
            Me._colGroupes = New VSDatagridViewHeaderGroupCollection(Me)
            Me._oModifications = New vsDataGridViewUndoRedoCollection(Me)
            Me._CopieCell = New VsDataGridViewCopyCollection(Me)
            _blnPasteInProgress = False

            ' HorizontalScrollBar is the protected scroll bar of the base grid; the parameterless
            ' Dispose detaches this handler again.
            AddHandler Me.HorizontalScrollBar.Scroll, AddressOf Horizontal_Scroll

            _oListAssociation = New List(Of VSDataGridView)
            _strFiltrePermanent = String.Empty
            _strFiltreCourant = String.Empty
            _strCurrentDataMember = String.Empty

            _ListSelectionLignes = New SortedList(Of Integer, Integer)
            _ListSelectionColonnes = New SortedList(Of Integer, Integer)
            _ListSelectionCellules = New SortedList(Of Integer, sDataGridViewCellCoordinate)
            _Columns = New VSDataGridViewColumnCollection(Me)
            ' Points the wrapper at the base column collection, so both refer to the same columns.
            _Columns.Columns = MyBase.Columns

            _intLastRowSelectionKey = 0
            _intLastColSelectionKey = 0
            _intLastCellSelectionKey = 0
            _blnDisplayCopyOrigineCell = False
            _blnAllowGridManageCopyPasteCut = False
            _blnPrintRowHeader = True
            _blnDisposing = False
            _lstTitleLine = New List(Of String)
            ' These two fields are declared further down, beside their public properties; summing
            ' on export starts off and no sum bar is attached.
            _ExportSumValues = False
            _DataGridViewSumBar = Nothing
        Catch ex As Exception

        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Resize tracking; -1 means no column index is held.
    ''' </summary>
    Dim _blnresize As Boolean
    Dim _intResizeColumn As Integer = -1
    ''' <summary>
    ''' Teardown order matters here. An open edit is ended first, then the data source is cleared,
    ''' then menus, groups, the copy collection and the row template are released, links to
    ''' associated grids are removed, and each row is disposed before the base Dispose runs.
    ''' </summary>
    Public Overloads Sub Dispose()
        _blnDisposing = True
        ' The edit is ended while the data source is still attached, so the edited value is
        ' committed against the old source rather than a null one.
        If CurrentCell IsNot Nothing AndAlso CurrentCell.IsInEditMode Then
            EndEdit()
        End If

        ' Goes through the Datasource property setter, so SetFilter and f_Calcul_Largeur_Colonne
        ' still run once with a Nothing source.
        Me.Datasource = Nothing
        _cmsMenu.Dispose()
        Me._colGroupes.Clear()
        Me._colGroupes = Nothing
        Me._CopieCell = Nothing
        Me.RowTemplate.Dispose()
        Me.RowTemplate = Nothing

        For Each o As VSDataGridView In _oListAssociation
            RemoveHandler o.AssociationSelectionChanged, AddressOf f_Association_Selection_Change
            RemoveHandler o.AssociationCopyChanged, AddressOf f_Association_Copie_Change
        Next
        _oListAssociation.Clear()

        ' The typed loop variable casts every row to VSDataGridViewRow. Rows are of that type
        ' because InitializeProperties installs a VSDataGridViewRow as the row template.
        For Each l As VSDataGridViewRow In Me.Rows
            l.Dispose()
        Next

        Me.Columns.Dispose()
        RemoveHandler Me.EditingControlShowing, AddressOf Me.dataGridView1_EditingControlShowing
        RemoveHandler Me.CellValueChanged, AddressOf Me._DataGridView_CellValueChanged

        RemoveHandler Me.HorizontalScrollBar.Scroll, AddressOf Horizontal_Scroll

        _oCurrentDatasource = Nothing
        Me._oDataSource = Nothing
        MyBase.Dispose()
    End Sub

    Public Sub InitializeProperties()
        Me.ReadOnly = True
        CellBorderStyle = DataGridViewCellBorderStyle.None
        AutoGenerateColumns = False
        ' Writes MyBase.SelectionMode directly, bypassing the shadowing SelectionMode setter, so
        ' no row-0 selection is attempted while the grid is still being set up.
        MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        MultiSelect = True
        AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        AllowUserToResizeRows = False
        AllowUserToResizeColumns = True
        AllowUserToOrderColumns = True
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        EditMode = DataGridViewEditMode.EditProgrammatically
        Me.DoubleBuffered = True
        _blnAllowUserToChangeEditionMode = False
        _blnActivateEnhancedCopyMode = False
        _TitleFont = Me.Font
        f_KeySearch_Init(-1)
        ' Installing a VSDataGridViewRow template makes new rows of that type, which the typed
        ' Rows(index) and the Dispose loop both cast to.
        RowTemplate = New VSDataGridViewRow()
        TopLeftHeaderCell = New VSDataGridViewTolLeftHeaderCell()
        _blnActivateColumnSelectionOnClick = False
    End Sub

#End Region

#Region "Printing properties implementation"

    <Category("Impression"), Description("Imprime les entêtes de lignes"), DefaultValue("True")> _
    Public Property PrintRowHeaders() As Boolean
        Get
            Return _blnPrintRowHeader
        End Get
        Set(ByVal Value As Boolean)
            _blnPrintRowHeader = Value
        End Set
    End Property


    <Category("Impression"), Description("Titre du rapport."), DefaultValue("")> _
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal Value As String)
            _Title = Value
        End Set
    End Property

    <Category("Impression"), Description("Titre du rapport."), DefaultValue("")> _
    Public Property SubTitle() As String
        Get
            Return _SubTitle
        End Get
        Set(ByVal Value As String)
            _SubTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Whether sums are included on export; the constructor sets it to False.
    ''' </summary>
    Private _ExportSumValues As Boolean
    Public Property Export_Sum_Values() As Boolean
        Get
            Return _ExportSumValues
        End Get
        Set(ByVal value As Boolean)
            _ExportSumValues = value
        End Set
    End Property
    ''' <summary>
    ''' Optional sum bar attached to the grid; the constructor sets it to Nothing.
    ''' </summary>
    Private _DataGridViewSumBar As VSDataGridViewSumBar

    Public Property DataGridViewSumBar() As VSDataGridViewSumBar
        Get
            Return _DataGridViewSumBar
        End Get
        Set(ByVal value As VSDataGridViewSumBar)
            _DataGridViewSumBar = value
        End Set
    End Property


    <Category("Impression"), Description("Fonte du titre."), DefaultValue("")> _
    Public Property TitleFont() As Font
        Get
            Return _TitleFont
        End Get
        Set(ByVal Value As Font)
            _TitleFont = Value
        End Set
    End Property

    <Category("Impression"), Description("Imprime les totaux."), DefaultValue("")> _
    Public Property ReportSumPrinted() As Boolean
        Get
            Return _ReportSumPrinted
        End Get
        Set(ByVal Value As Boolean)
            _ReportSumPrinted = Value
        End Set
    End Property

    <Category("Impression"), Description("Imprime les sous-totaux par rupture."), DefaultValue("")> _
    Public Property BreakSumPrinted() As Boolean
        Get
            Return _BreakSumPrinted
        End Get
        Set(ByVal Value As Boolean)
            _BreakSumPrinted = Value
        End Set
    End Property

    <Category("Impression"), Description("MappingName de la colonne de rupture."), DefaultValue("")> _
    Public Property BreakMappingName() As String
        Get
            Return _BreakMappingName
        End Get
        Set(ByVal Value As String)
            _BreakMappingName = Value
        End Set
    End Property

    <Category("Impression"), Description("Libellé des sous-totaux de rupture."), DefaultValue("")> _
    Public Property BreakSumText() As String
        Get
            Return _BreakSumText
        End Get
        Set(ByVal Value As String)
            _BreakSumText = Value
        End Set
    End Property

    <Category("Impression"), Description("Libellé du total général."), DefaultValue("")> _
    Public Property ReportSumText() As String
        Get
            Return _ReportSumText
        End Get
        Set(ByVal Value As String)
            _ReportSumText = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Read-only from outside; only code inside the class writes _CurrentClickPosition.
    ''' </summary>
    Public ReadOnly Property CurrentClickPosition() As Point
        Get
            Return _CurrentClickPosition
        End Get
    End Property

    Public ReadOnly Property Groupes() As VSDatagridViewHeaderGroupCollection
        Get
            Return Me._colGroupes
        End Get
    End Property

    Public Property AllowUserToChangeEditionMode() As Boolean
        Get
            Return _blnAllowUserToChangeEditionMode
        End Get
        Set(ByVal Value As Boolean)
            _blnAllowUserToChangeEditionMode = Value
        End Set
    End Property

    Public Property ActivateEnhancedCopyMode() As Boolean
        Get
            Return _blnActivateEnhancedCopyMode
        End Get
        Set(ByVal Value As Boolean)
            _blnActivateEnhancedCopyMode = Value
        End Set
    End Property
    Public Property ActivateColumnSelectionOnClick() As Boolean
        Get
            Return _blnActivateColumnSelectionOnClick
        End Get
        Set(ByVal Value As Boolean)
            _blnActivateColumnSelectionOnClick = Value
        End Set
    End Property
    Public ReadOnly Property PasteInProgress() As Boolean
        Get
            Return _blnPasteInProgress
        End Get
    End Property

    ''' <summary>
    ''' Changing the permanent filter immediately calls SetFilter again, passing the filter bar's
    ''' current filter or "" when no bar is attached.
    ''' </summary>
    Public Property PermanentFilter() As String
        Get
            Return _strFiltrePermanent
        End Get
        Set(ByVal Value As String)
            _strFiltrePermanent = Value
            If _oFilterBar IsNot Nothing Then
                Me.SetFilter(_oFilterBar.Filter)
            Else
                Me.SetFilter("")
            End If
        End Set
    End Property
    Public ReadOnly Property ActualFilter() As String
        Get
            Return _strFiltreCourant
        End Get
    End Property

    Public Property FilterBar() As VSDataGridViewFilterBar
        Get
            Return _oFilterBar
        End Get
        Set(ByVal value As VSDataGridViewFilterBar)
            _oFilterBar = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the source in _oCurrentDatasource, not in the base DataSource. The setter then
    ''' applies the filter and recomputes column widths, in that order.
    ''' </summary>
    Public Property Datasource() As Object
        Get
            Return _oCurrentDatasource
        End Get
        Set(ByVal Value As Object)
            _oCurrentDatasource = Value
            If _oFilterBar IsNot Nothing Then
                SetFilter(_oFilterBar.Filter)
            Else
                SetFilter("")
            End If
            f_Calcul_Largeur_Colonne()
        End Set
    End Property

    ''' <summary>
    ''' After setting the base mode, a first selection is made when the grid has at least one row
    ''' and one column. CellSelect selects row 0 at the first visible column. The row modes call
    ''' RowSelectionChange(0) once for every visible column, because that loop has no Exit For; with
    ''' 3 visible columns, the call is made 3 times.
    ''' </summary>
    Public Shadows Property SelectionMode() As DataGridViewSelectionMode
        Get
            Return MyBase.SelectionMode
        End Get
        Set(ByVal Value As DataGridViewSelectionMode)
            MyBase.SelectionMode = Value
            Select Case Value
                Case DataGridViewSelectionMode.CellSelect
                    If Rows.Count > 0 AndAlso Me.Columns.Count > 0 Then
                        For Each oCol As VSDataGridViewColumn In Me.Columns
                            If oCol.Visible Then
                                CellSelectionChange(0, oCol.Index)
                                Exit For
                            End If
                        Next
                    End If
                Case DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.RowHeaderSelect
                    If Rows.Count > 0 AndAlso Me.Columns.Count > 0 Then
                        For Each oCol As VSDataGridViewColumn In Me.Columns
                            If oCol.Visible Then
                                RowSelectionChange(0)
                            End If
                        Next
                    End If
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Does nothing while no data source is set; otherwise it refreshes the data type of every
    ''' column.
    ''' </summary>
    Private Sub f_AppliqueAllDataColumType()
        Dim oCol As VSDataGridViewColumn
        If Not _oCurrentDatasource Is Nothing Then
            For Each oCol In Me.Columns
                f_AppliqueDataColumType(oCol)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds the type of the column's DataPropertyName in the source. A DataSet needs a non-blank
    ''' DataMember to pick the table, while a DataTable or DataView is read directly. Any other
    ''' source leaves the column unchanged. A missing table or column raises an exception, which the
    ''' empty Catch swallows. DataColumnType and ValueType are written only when the type found
    ''' differs from the current one.
    ''' </summary>
    Private Sub f_AppliqueDataColumType(ByRef p_Column As VSDataGridViewColumn)
        Dim dataType As Type = Nothing
        Try
            If _oCurrentDatasource IsNot Nothing AndAlso p_Column.DataPropertyName.Trim.Length > 0 Then
                Dim l As type = _oCurrentDatasource.GetType()
                ' The comparison uses Is on exact types, so a class derived from DataSet,
                ' DataTable or DataView falls into the final Else and no type is found.
                If l Is GetType(System.Data.DataSet) Then
                    If _strCurrentDataMember.Trim.Length > 0 Then
                        dataType = CType(_oCurrentDatasource, DataSet).Tables(_strCurrentDataMember).Columns(p_Column.DataPropertyName).DataType
                    Else
                        Exit Sub
                    End If
                ElseIf l Is GetType(System.Data.DataTable) Then
                    dataType = CType(_oCurrentDatasource, DataTable).Columns(p_Column.DataPropertyName).DataType
                ElseIf l Is GetType(System.Data.DataView) Then
                    dataType = CType(_oCurrentDatasource, DataView).Table.Columns(p_Column.DataPropertyName).DataType
                Else
                    dataType = Nothing
                End If

                If dataType IsNot Nothing Then
                    If p_Column.DataColumnType IsNot dataType Then
                        p_Column.DataColumnType = dataType
                        p_Column.ValueType = dataType
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Storing the member always happens, but filtering is reapplied only when a data source exists
    ''' and the new member is not blank.
    ''' </summary>
    Public Property DataMember() As String
        Get
            Return _strCurrentDataMember
        End Get
        Set(ByVal Value As String)
            _strCurrentDataMember = Value
            If _oCurrentDatasource IsNot Nothing AndAlso Value.Trim.Length > 0 Then
                If _oFilterBar IsNot Nothing Then
                    SetFilter(_oFilterBar.Filter)
                Else
                    SetFilter("")
                End If

            End If
        End Set
    End Property


    Public ReadOnly Property GetCopieEnCours() As VsDataGridViewCopyCollection
        Get
            Return _CopieCell
        End Get
    End Property

    Public Shadows ReadOnly Property Rows() As DataGridViewRowCollection
        Get
            Return MyBase.Rows
        End Get
    End Property

    Public Shadows Property Cursor() As System.Windows.Forms.Cursor
        Get
            Return MyBase.Cursor
        End Get
        Set(ByVal value As System.Windows.Forms.Cursor)
            MyBase.Cursor = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for any index outside the row range. With 5 rows, both Rows(5) and Rows(-1)
    ''' give Nothing, while Rows(4) returns the last row cast to VSDataGridViewRow.
    ''' </summary>
    Public Shadows ReadOnly Property Rows(ByVal p_intRow As Integer) As VSDataGridViewRow
        Get
            If p_intRow > -1 AndAlso p_intRow < MyBase.Rows.Count Then
                Return CType(MyBase.Rows(p_intRow), VSDataGridViewRow)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The getter casts the base template, so it relies on the VSDataGridViewRow that
    ''' InitializeProperties installed.
    ''' </summary>
    Public Shadows Property RowTemplate() As VSDataGridViewRow
        Get
            Return CType(MyBase.RowTemplate, VSDataGridViewRow)
        End Get
        Set(ByVal value As VSDataGridViewRow)
            MyBase.RowTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Reports the type of the most recent selection, as recorded in _sLastSelection.
    ''' </summary>
    Public ReadOnly Property CurrentSelectionType() As eDataGridViewTypeSelection
        Get
            Return _sLastSelection.Type
        End Get
    End Property

End Class
