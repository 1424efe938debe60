''' <summary>
''' Keeps an undo/redo history of cell edits in a VSDataGridView as a doubly linked chain of steps.
''' The collection's Add creates a step. Callers then pass each cell to AddModification before
''' changing it, which records its current value once, and call Valider after the edits to capture
''' the new values and mark the step applied. Undo writes a step's before values back and Redo
''' writes its after values, moving the current pointer along Precedent and Follower. A step's
''' StartPosition is True while its changes are not applied, and that tells the collection which way
''' to move.
''' </summary>
Public Class VSDataGridViewUndoRedo
  Private _oPrecedent As VSDataGridViewUndoRedo = Nothing
  Private _oFollower As VSDataGridViewUndoRedo = Nothing
  Private _oListModification As New List(Of VSDataGridViewUndoRedoModification)
  ''' <summary>
  ''' True until Valider runs and again after Undo; False while the step's after values are in the
  ''' grid.
  ''' </summary>
  Private _oStartPosition As Boolean = True
  Private _oVsDataGridview As VSDataGridView

  Public Sub New(ByRef p_Grid As VSDataGridView)
    _oVsDataGridview = p_Grid
  End Sub

  Public Property Precedent() As VSDataGridViewUndoRedo
    Get
      Return _oPrecedent
    End Get
    Set(ByVal value As VSDataGridViewUndoRedo)
      _oPrecedent = value
    End Set
  End Property

  Public Property Follower() As VSDataGridViewUndoRedo
    Get
      Return _oFollower
    End Get
    Set(ByVal value As VSDataGridViewUndoRedo)
      _oFollower = value
    End Set
  End Property

  Public ReadOnly Property Modifications() As List(Of VSDataGridViewUndoRedoModification)
    Get
      Return _oListModification
    End Get
  End Property

  Public Property StartPosition() As Boolean
    Get
      Return _oStartPosition
    End Get
    Set(ByVal value As Boolean)
      _oStartPosition = value
    End Set
  End Property

  ''' <summary>
  ''' Undo is possible if this step is applied, or if it is undone but an earlier step exists;
  ''' otherwise the function falls through to the default False.
  ''' </summary>
  Public Function UndoPossible() As Boolean
    If Not _oStartPosition Then
      Return True
    End If
    If Not _oPrecedent Is Nothing Then
      Return True
    End If
  End Function

  ''' <summary>
  ''' Mirrors UndoPossible: an undone step can be redone, and an applied one only if a later step
  ''' exists.
  ''' </summary>
  Public Function RedoPossible() As Boolean
    If _oStartPosition Then
      Return True
    End If
    If Not _oFollower Is Nothing Then
      Return True
    End If
  End Function

  Public Function AddModification(ByVal p_Cell As VsDataGridViewCell) As Boolean
    If Not p_Cell Is Nothing Then
      ' Only the first capture per cell is kept, so ValueBefore stays the value from before the
      ' step's first edit of that cell.
      If Me.f_Modification_Existe(p_Cell) = False Then
        _oListModification.Add(New VSDataGridViewUndoRedoModification(p_Cell.ColumnIndex, p_Cell.RowIndex, p_Cell.Value))
      End If
    End If
  End Function

  Public Function Valider() As Boolean
    Dim p_Cell As VsDataGridViewCell
    For Each p_UndoRedoMod As VSDataGridViewUndoRedoModification In _oListModification
      ' Reads the grid by row, then column, the same indexing Undo and Redo use when writing back.
      p_Cell = _oVsDataGridview(p_UndoRedoMod.Row)(p_UndoRedoMod.Column)
      p_UndoRedoMod.ValueAfter = p_Cell.Value
    Next
    ' Marks the step applied, so the next Undo restores this step rather than its predecessor.
    _oStartPosition = False
  End Function

  Private Function f_Modification_Existe(ByRef p_Cell As VsDataGridViewCell) As Boolean
    For Each mod2 As VSDataGridViewUndoRedoModification In _oListModification
      If mod2.Row = p_Cell.RowIndex AndAlso mod2.Column = p_Cell.ColumnIndex Then
        Return True
      End If
    Next
    Return False
  End Function

End Class

''' <summary>
''' The history lives only in _oCurrent and the links between steps.
''' </summary>
Public Class vsDataGridViewUndoRedoCollection
  Private _oList As List(Of VSDataGridViewUndoRedo)
  Private _oCurrent As VSDataGridViewUndoRedo
  Private _oGrid As VSDataGridView

  Public Sub New(ByRef p_vsDataGridView As VSDataGridView)
    _oGrid = p_vsDataGridView
    _oCurrent = Nothing
  End Sub

  Public ReadOnly Property CurrentModification() As VSDataGridViewUndoRedo
    Get
      Return _oCurrent
    End Get
  End Property

  ''' <summary>
  ''' The new step replaces the last applied step's Follower, so steps that were undone beyond it can no
  ''' longer be redone.
  ''' </summary>
  Public Function Add() As VSDataGridViewUndoRedo
    Dim p_new As New VSDataGridViewUndoRedo(_oGrid)
    ' If the current step was never applied or was undone, the new step links after that step's
    ' predecessor instead; with no predecessor, the new step starts a new chain.
    If Not _oCurrent Is Nothing AndAlso _oCurrent.StartPosition Then
      _oCurrent = _oCurrent.Precedent
    End If
    If _oCurrent Is Nothing Then
      _oCurrent = p_new
    Else
      p_new.Precedent = _oCurrent
      _oCurrent.Follower = p_new
      _oCurrent = p_new
    End If
    Return p_new
  End Function

  Public Function Undo() As Boolean
    If _oCurrent Is Nothing Then
      Return False
    End If
    If Not _oCurrent.UndoPossible Then
      Return False
    End If
    ' The current step is already undone, so move back to the earlier, applied step before
    ' restoring it; UndoPossible guarantees that step exists.
    If _oCurrent.StartPosition Then
      _oCurrent = _oCurrent.Precedent
      _oCurrent.StartPosition = False
    End If
    ' Writes back each cell's value as captured by AddModification.
    For Each mod2 As VSDataGridViewUndoRedoModification In _oCurrent.Modifications
      _oGrid(mod2.Row)(mod2.Column).Value = mod2.ValueBefore
    Next
    ' The pointer stays on the step just undone, so Redo can reapply it without moving.
    _oCurrent.StartPosition = True
    Return True
  End Function

  Public Function Redo() As Boolean
    If _oCurrent Is Nothing Then
      Return False
    End If
    If Not _oCurrent.RedoPossible Then
      Return False
    End If
    ' The current step is already applied, so move to the next step; RedoPossible guarantees it
    ' exists.
    If Not _oCurrent.StartPosition Then
      _oCurrent = _oCurrent.Follower
      _oCurrent.StartPosition = True
    End If
    For Each mod2 As VSDataGridViewUndoRedoModification In _oCurrent.Modifications
      _oGrid(mod2.Row)(mod2.Column).Value = mod2.ValueAfter
    Next
    ' The pointer stays on the step just redone, so Undo can restore it without moving.
    _oCurrent.StartPosition = False
    Return True
  End Function

  Public Function UndoPossible() As Boolean
    If _oCurrent Is Nothing Then
      Return False
    End If
    Return _oCurrent.UndoPossible()
  End Function

  Public Function RedoPossible() As Boolean
    If _oCurrent Is Nothing Then
      Return False
    End If
    Return _oCurrent.RedoPossible
  End Function

End Class


Public Class VSDataGridViewUndoRedoModification
  ''' <summary>
  ''' -1 means no cell when the parameterless constructor is used.
  ''' </summary>
  Private _intColumn As Integer = -1
  Private _intRow As Integer = -1
  Private _oValueBefore As Object = Nothing
  Private _oValueAfter As Object

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Captures the value before the edit; ValueAfter stays Nothing until Valider fills it.
  ''' </summary>
  Public Sub New(ByVal p_intColumn As Integer, ByVal p_intRow As Integer, ByVal p_oValue As Object)
    _intColumn = p_intColumn
    _intRow = p_intRow
    _oValueBefore = p_oValue
  End Sub

  Public Property Column() As Integer
    Get
      Return _intColumn
    End Get
    Set(ByVal value As Integer)
      _intColumn = value
    End Set
  End Property

  Public Property Row() As Integer
    Get
      Return _intRow
    End Get
    Set(ByVal value As Integer)
      _intRow = value
    End Set
  End Property

  Public Property ValueBefore() As Object
    Get
      Return _oValueBefore
    End Get
    Set(ByVal value As Object)
      _oValueBefore = value
    End Set
  End Property

  Public Property ValueAfter() As Object
    Get
      Return _oValueAfter
    End Get
    Set(ByVal value As Object)
      _oValueAfter = value
    End Set
  End Property

End Class
