''' <summary>
''' Event argument classes carry a grid position, and for most of them a payload, from the grid to
''' its handlers: a list of data items, a code string, a context menu with the hit type and cell
''' value, the painting parameters of a cell, or a column and row alone. Each constructor stores its
''' arguments in private fields. Most properties are read-only, but the list and every context-menu
''' field can be set, so a handler can hand back changed values to the code that raised the event.
''' </summary>
Public Class VSDataGridViewListEventArg
    Inherits EventArgs


#Region "Déclaration"

    Private _intColumn As Integer
    Private _intRow As Integer
    Private _List As List(Of VSDataGridViewItemDataSource)
#End Region
    ''' <summary>
    ''' The list is a reference type, so the field holds the caller's own list, and items a handler
    ''' adds are seen by the code that raised the event.
    ''' </summary>
    Public Sub New(ByVal p_intColumn As Integer, ByVal p_intRow As Integer, ByRef p_List As List(Of VSDataGridViewItemDataSource))
        _intColumn = p_intColumn
        _intRow = p_intRow
        _List = p_List
    End Sub

#Region "Public"
    Public ReadOnly Property Column() As Integer
        Get
            Return _intColumn
        End Get

    End Property

    Public ReadOnly Property Row() As Integer
        Get
            Return _intRow
        End Get
    End Property
    ''' <summary>
    ''' Settable so a handler can supply a different list object.
    ''' </summary>
    Public Property p_List() As List(Of VSDataGridViewItemDataSource)
        Get
            Return _List
        End Get
        Set(ByVal value As List(Of VSDataGridViewItemDataSource))
            _List = value
        End Set
    End Property
#End Region

End Class


Public Class VSDatagridViewCodeChangedEventArg
    Inherits EventArgs

    Private _intColumn As Integer
    Private _intRow As Integer

    ''' <summary>
    ''' The code string is fixed at construction and exposed read-only together with its column and
    ''' row.
    ''' </summary>
    Private _strCode As String

    Public Sub New(ByVal p_intColumn As Integer, ByVal p_intRow As Integer, ByVal p_strCode As String)
        _intColumn = p_intColumn
        _intRow = p_intRow
        _strCode = p_strCode
    End Sub
    Public ReadOnly Property Column() As Integer
        Get
            Return _intColumn
        End Get
    End Property
    Public ReadOnly Property Row() As Integer
        Get
            Return _intRow
        End Get
    End Property
    Public ReadOnly Property Code() As String
        Get
            Return _strCode
        End Get
    End Property

End Class

''' <summary>
''' Every field is settable, so a handler can swap the menu or change the position and value it
''' refers to.
''' </summary>
Public Class VSDataGridViewContextMenuEventArg
    Inherits EventArgs

    Private _cm As ContextMenuStrip
    Private _TypeElement As DataGridViewHitTestType
    Private _intColumn As Integer
    Private _intRow As Integer
    Private _oCurrentValue As Object

    Public Property ContextMenu() As ContextMenuStrip
        Get
            Return _cm
        End Get
        Set(ByVal value As ContextMenuStrip)
            _cm = value
        End Set
    End Property
    Public Property TypeElement() As DataGridViewHitTestType
        Get
            Return _TypeElement
        End Get
        Set(ByVal value As DataGridViewHitTestType)
            _TypeElement = value
        End Set
    End Property
    Public Property ColumnIndex() As Integer
        Get
            Return _intColumn
        End Get
        Set(ByVal value As Integer)
            _intColumn = value
        End Set
    End Property
    Public Property RowIndex() As Integer
        Get
            Return _intRow
        End Get
        Set(ByVal value As Integer)
            _intRow = value
        End Set
    End Property
    Public Property Value() As Object
        Get
            Return _oCurrentValue
        End Get
        Set(ByVal value As Object)
            _oCurrentValue = value
        End Set
    End Property

    ''' <summary>
    ''' The menu is stored as passed. Replacing it through the `ContextMenu` property changes only
    ''' this object's field.
    ''' </summary>
    Public Sub New(ByRef p_cm As ContextMenuStrip, ByVal p_Type As DataGridViewHitTestType, ByVal p_Column As Integer, ByVal p_Row As Integer, ByVal p_Value As Object)
        _cm = p_cm
        _TypeElement = p_Type
        _intColumn = p_Column
        _intRow = p_Row
        _oCurrentValue = p_Value
    End Sub
End Class

''' <summary>
''' Carries the values a cell is painted with, from `getCellFormat` to the `CellFormating` and
''' `CellHeaderFormating` handlers.
''' </summary>
Public Class VSDataGridViewCellFormatEventArg
    Inherits EventArgs

    Private _cell As VsDataGridViewCell
    Private _intColumn As Integer
    Private _intRow As Integer
    Private _oValue As Object
    Private _cellStyle As DataGridViewCellStyle
    Private _advancedBorderStyle As DataGridViewAdvancedBorderStyle
    Private _cellState As DataGridViewElementStates

    ''' <summary>
    ''' The style and border objects are reference types, so a handler changing their properties
    ''' changes the objects the caller passed in. `cellState` is an enumeration value, copied at
    ''' construction.
    ''' </summary>
    Public Sub New(ByRef p_Cell As VsDataGridViewCell, ByVal p_ColumnIndex As Integer, ByVal p_rowindex As Integer, ByVal p_Value As Object, ByRef cellStyle As DataGridViewCellStyle, ByRef advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByRef cellState As DataGridViewElementStates)
        _cell = p_Cell
        _intColumn = p_ColumnIndex
        _intRow = p_rowindex
        _oValue = p_Value
        _cellStyle = cellStyle
        _cellState = cellState
        _advancedBorderStyle = advancedBorderStyle
    End Sub


#Region "Public"
    Public ReadOnly Property Cell() As VsDataGridViewCell
        Get
            Return _cell
        End Get
    End Property
    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return _intColumn
        End Get
    End Property
    Public ReadOnly Property RowIndex() As Integer
        Get
            Return _intRow
        End Get
    End Property
    Public ReadOnly Property Value() As Object
        Get
            Return _oValue
        End Get
    End Property
    Public ReadOnly Property CellStyle() As DataGridViewCellStyle
        Get
            Return _cellStyle
        End Get
    End Property
    Public ReadOnly Property CellState() As DataGridViewElementStates
        Get
            Return _cellState
        End Get
    End Property
    Public ReadOnly Property AdvancedBorderStyle() As DataGridViewAdvancedBorderStyle
        Get
            Return _advancedBorderStyle
        End Get

    End Property
#End Region
End Class

''' <summary>
''' Carries only the column and row of a modified cell, both read-only.
''' </summary>
Public Class VSDataGridViewCellModifiedEventArg
    Inherits EventArgs

#Region "declaration"
    Private _intColumn As Integer
    Private _intRow As Integer
#End Region

#Region "Public"
    Public Sub New(ByVal p_ColumnIndex As Integer, ByVal p_rowindex As Integer)
        _intColumn = p_ColumnIndex
        _intRow = p_rowindex
    End Sub

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return _intColumn
        End Get
    End Property
    Public ReadOnly Property RowIndex() As Integer
        Get
            Return _intRow
        End Get

    End Property
#End Region
End Class
