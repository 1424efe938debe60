' Wraps the grid's own column collection so it can be used as a typed collection of custom
' columns. Removal and clearing also reset the owning grid's selection, copy buffer, groups and
' row headers. The wrapped collection must be assigned through Columns before any member is used.
' Enumeration goes through a separate enumerator that casts each grid column.
Imports System.Collections.Generic
Imports System.Windows.Forms


Public Class VSDataGridViewColumnCollection
    Implements ICollection(Of VSDataGridViewColumn)
    Private _Columns As DataGridViewColumnCollection
    Private _DataGridView As VSDataGridView

#Region "Constructeurs"
    Public Sub New(ByRef p_DataGrid As VSDataGridView)
        _DataGridView = p_DataGrid
    End Sub

    ''' <summary>
    ''' Disposes every column through the typed enumerator before clearing; the grid reference is
    ''' dropped first, as nothing in the loop needs it.
    ''' </summary>
    Public Sub Dispose()
        _DataGridView = Nothing

        For Each c As VSDataGridViewColumn In Me
            c.Dispose()
        Next c
        _Columns.Clear()
        _Columns = Nothing

    End Sub
#End Region


    Public Property Columns() As DataGridViewColumnCollection
        Get
            Return _Columns
        End Get
        Set(ByVal val As DataGridViewColumnCollection)
            _Columns = val
        End Set
    End Property

    Public Sub Add(ByVal item As VSDataGridViewColumn) Implements ICollection(Of VSDataGridViewColumn).Add
        _Columns.Add(item)
    End Sub

    ''' <summary>
    ''' The selection and copy buffer are emptied before the columns go, then the groups and the row
    ''' header entries tied to them.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of VSDataGridViewColumn).Clear
        _DataGridView.ClearSelection()
        _DataGridView.GetCopieEnCours.Clear()
        _Columns.Clear()
        _DataGridView.Groupes.Clear()
        _DataGridView.RowTemplate.HeaderCell.RemoveHeaders()

    End Sub

    Public Function Contains(ByVal item As VSDataGridViewColumn) As Boolean Implements ICollection(Of VSDataGridViewColumn).Contains
        Return _Columns.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As VSDataGridViewColumn, ByVal arrayIndex As Integer) Implements ICollection(Of VSDataGridViewColumn).CopyTo
        _Columns.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of VSDataGridViewColumn).Count
        Get
            Return _Columns.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of VSDataGridViewColumn).IsReadOnly
        Get
            Return _Columns.IsReadOnly()
        End Get
    End Property

    Public Function Remove(ByVal item As VSDataGridViewColumn) As Boolean Implements ICollection(Of VSDataGridViewColumn).Remove
        ' Uses the column's index while it is still in the grid, since removal detaches it; the
        ' method reports True whatever the outcome.
        _DataGridView.ColumnSelectionRemove(item.Index)
        _DataGridView.GetCopieEnCours.Clear()
        _Columns.Remove(item)
        Return True
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of VSDataGridViewColumn) Implements System.Collections.Generic.IEnumerable(Of VSDataGridViewColumn).GetEnumerator
        Return New VsDataGridViewColumnEnumerator(Me)
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New VsDataGridViewColumnEnumerator(Me)
    End Function
End Class
