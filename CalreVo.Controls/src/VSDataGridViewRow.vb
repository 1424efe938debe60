' Extends the grid row so each row carries a VSDataGridViewRowHeaderCell, exposes its cells typed
' as VsDataGridViewCell, and keeps its own selection and copy flags. The row collection's
' parameterless Add creates these rows, so rows added that way get the custom header cell that
' HeaderCell and Dispose rely on.
Imports System

Public Class VSDataGridViewRow
    Inherits DataGridViewRow

    Dim _blnSelected As Boolean = False
    Dim _blnCopied As Boolean

    Public Sub New()
        MyBase.New()
        ' Installing the custom header cell here is what lets the shadowed HeaderCell getter cast
        ' without failing.
        Me.HeaderCell = New VSDataGridViewRowHeaderCell()
    End Sub

    ''' <summary>
    ''' Disposes the header cell, then each cell up to the grid's column count; cells are walked
    ''' only when the row belongs to a VSDataGridView.
    ''' </summary>
    Public Sub Dispose()
        MyBase.HeaderCell.Dispose()
        MyBase.HeaderCell = Nothing

        If Me.VsDataGridView IsNot Nothing Then
            Dim intTmp As Int32

            For intTmp = 0 To Me.VsDataGridView.Columns.Count - 1
                MyBase.Cells.Item(intTmp).Dispose()
            Next
        End If
    End Sub

    Public Shadows Property HeaderCell() As VSDataGridViewRowHeaderCell
        Get
            Return CType(MyBase.HeaderCell, VSDataGridViewRowHeaderCell)
        End Get
        Set(ByVal Value As VSDataGridViewRowHeaderCell)
            MyBase.HeaderCell = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept in its own field; reading or setting it does not touch the base row's selection state.
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return _blnSelected
        End Get
        Set(ByVal Value As Boolean)
            _blnSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Casts the base cell at that column index; a cell of another type makes the cast throw.
    ''' </summary>
    Default Public Overloads ReadOnly Property Cells(ByVal p_intColumn As Integer) As VsDataGridViewCell
        Get
            Cells = CType(MyBase.Cells.Item(p_intColumn), VsDataGridViewCell)
        End Get
    End Property

    Public ReadOnly Property Item(ByVal p_intColumn As Integer) As VsDataGridViewCell
        Get
            Return Cells(p_intColumn)
        End Get
    End Property

    ''' <summary>
    ''' Nothing while the row is outside a grid.
    ''' </summary>
    Public ReadOnly Property VsDataGridView() As VSDataGridView
        Get
            Return CType(Me.DataGridView, VSDataGridView)
        End Get
    End Property

    Public Property Copied() As Boolean
        Get
            Return _blnCopied
        End Get
        Set(ByVal Value As Boolean)
            _blnCopied = Value
        End Set
    End Property

    ''' <summary>
    ''' Scans columns in index order, not display order, and returns the first whose column is
    ''' selectable and whose cell is visible, or Nothing.
    ''' </summary>
    Public Function GetFirstVisibleCell() As VsDataGridViewCell
        Dim i As Integer
        For i = 0 To Me.DataGridView.ColumnCount - 1
            If Me.VsDataGridView.Columns(i).Selectable AndAlso _
               Me.Cells(i).Visible = True Then
                Return Me.Cells(i)
            End If
        Next
        Return Nothing
    End Function
End Class


Public Class VSDataGridViewRowCollection
    Inherits DataGridViewRowCollection

    Public Sub New(ByRef p_VsDataGridView As VSDataGridView)
        MyBase.New(p_VsDataGridView)

    End Sub

    Public Shadows Sub Dispose()

        MyBase.Clear()
    End Sub

    ''' <summary>
    ''' Builds a VSDataGridViewRow so that rows added without arguments get the custom header cell.
    ''' </summary>
    Public Overrides Function Add() As Integer
        Dim NewRow As New VSDataGridViewRow
        Return Me.Add(NewRow)
    End Function

End Class
