' Displays a value taken from a parent row instead of the grid row's own value. Each row is
' followed through a named DataRelation to ParentField. Results are cached by row position in a
' sorted list. A row is read again only when it is not cached or its state is Modified or Added.
' Refresh empties the cache.
Imports System.Windows.Forms

Public Class VSDataGridJoinTextBoxColumn
    Inherits VSDataGridTextBoxColumn

    Private _RelationName As String
    Private _ParentField As DataColumn
    ''' <summary>
    ''' Keyed by row index in the current view, not by row identity.
    ''' </summary>
    Private _colData As New SortedList(Of Integer, String)

    Public Sub New(ByVal Table As Integer, ByVal Column As Integer, ByVal RelationName As String, ByVal ParentField As DataColumn)
        MyBase.New(Table, Column)
        _RelationName = RelationName
        _ParentField = ParentField
    End Sub

Public Sub New(ByVal p_ColumnIndex As Integer, ByVal RelationName As String, ByVal ParentField As DataColumn)
MyBase.New(p_ColumnIndex)
        _RelationName = RelationName
        _ParentField = ParentField
    End Sub

    Public Property RelationName() As String
        Get
            Return _RelationName
        End Get
        Set(ByVal Value As String)
            _RelationName = Value
        End Set
    End Property

    Public Property ParentField() As DataColumn
        Get
            Return _ParentField
        End Get
        Set(ByVal Value As DataColumn)
            _ParentField = Value
        End Set
    End Property

    Protected Overrides Function GetColumnValueAtRow(ByVal cm As CurrencyManager, ByVal RowNum As Integer) As Object
        Dim ChildRow As DataRow
        Dim ParentRow As DataRow
        Dim RetVal As String
        Try
            ' cm.List must be a DataView. Any cast or index failure lands in the Catch.
            ChildRow = CType(CType(cm.List, DataView)(RowNum), DataRowView).Row
            If _colData.ContainsKey(RowNum) = False Or _
            ChildRow.RowState = DataRowState.Modified OrElse _
            ChildRow.RowState = DataRowState.Added Then
                ParentRow = ChildRow.GetParentRow(_RelationName)
                RetVal = ParentRow.Item(_ParentField).ToString
                _colData(RowNum) = RetVal
                Return RetVal
            Else
                Return _colData(RowNum)
            End If
        Catch
            _colData(RowNum) = ""
            Return ""
        End Try
    End Function

''' <summary>
''' Because entries are keyed by position, a re-sorted or re-filtered view keeps showing old values
''' for unchanged rows until this runs.
''' </summary>
Friend Overrides Sub Refresh()
_colData.Clear()
End Sub

End Class
