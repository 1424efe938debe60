' Walks a typed column collection by index, casting each entry of its wrapped grid collection to
' the custom column type. MoveNext must be called before Current, and Reset starts the walk over.
Imports System.Collections.Generic

Public Class VsDataGridViewColumnEnumerator
    Implements IEnumerator(Of VSDataGridViewColumn)

    Dim _collection As VSDataGridViewColumnCollection
    Dim curIndex As Integer
    Dim curColumn As VSDataGridViewColumn

    ''' <summary>
    ''' Starts before the first column, so Current throws until MoveNext has been called.
    ''' </summary>
    Sub New(ByVal collection As VSDataGridViewColumnCollection)
        _collection = collection
        curIndex = -1
        curColumn = Nothing
    End Sub

    Public ReadOnly Property Current() As VSDataGridViewColumn Implements IEnumerator(Of Global.CalreVo.Controls.VSDataGridViewColumn).Current
        Get
            If curColumn Is Nothing Then
                Throw New InvalidOperationException
            Else
                Return curColumn
            End If

        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            If curColumn Is Nothing Then
                Throw New InvalidOperationException
            Else
                Return curColumn
            End If
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        curIndex += 1
        ' Compares against the live count on each step, so columns added during enumeration are
        ' visited.
        If curIndex = _collection.Count Then
            Return False
        Else
            ' The cast throws if the grid holds a column that is not of the custom type.
            curColumn = CType(_collection.Columns(curIndex), VSDataGridViewColumn)
            Return True
        End If

    End Function


    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        ' The next MoveNext returns the first column again; curColumn is not cleared, so Current
        ' still returns the last column until then.
        curIndex = -1
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' The enumerator owns no resources; this only records that disposal happened.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
