''' <summary>
''' Holds two read-only argument types, neither of which derives from EventArgs. VSGridDragEventArgs
''' carries a drag's data string and where it hit a grid. Its data-only constructor sets no grid,
''' row and column -1, and HitTestType.None.
''' </summary>
Public Class VSGridDragEventArgs
	Private _Grid As VSDataGrid
	Private _Row, _Column As Integer
	Private _HitType As DataGrid.HitTestType
	Private _Data As String

	Public Sub New(ByVal Grid As VSDataGrid, ByVal Row As Integer, ByVal Column As Integer, ByVal HitType As DataGrid.HitTestType, ByVal Data As String)
		_Grid = Grid
		_Row = Row
		_Column = Column
		_HitType = HitType
		_Data = Data
	End Sub

	Public Sub New(ByVal Data As String)
		_Grid = Nothing
		_Row = -1
		_Column = -1
		_HitType = DataGrid.HitTestType.None
		_Data = Data
	End Sub

	Public ReadOnly Property Grid() As VSDataGrid
		Get
			Return _Grid
		End Get
	End Property

	Public ReadOnly Property Row() As Integer
		Get
			Return _Row
		End Get
	End Property

	Public ReadOnly Property Column() As Integer
		Get
			Return _Column
		End Get
	End Property

	Public ReadOnly Property HitType() As DataGrid.HitTestType
		Get
			Return _HitType
		End Get
	End Property

	Public ReadOnly Property Data() As String
		Get
			Return _Data
		End Get
	End Property

   End Class

   ''' <summary>
   ''' Carries a column move: the old index, the new index and the new left edge. The filter bar
   ''' uses the indexes to reorder its boxes and Left to place them.
   ''' </summary>
   Public Class VSGridColumnMovedEventArgs
       Private _ColumnIndex, _NewIndex, _Left As Integer

       Public Sub New(ByVal p_ColumnIndex As Integer, ByVal p_NewIndex As Integer, ByVal p_Left As Integer)
           _ColumnIndex = p_ColumnIndex
           _NewIndex = p_NewIndex
           _Left = p_Left
       End Sub

       Public ReadOnly Property ColumnIndex() As Integer
           Get
               Return _ColumnIndex
           End Get
       End Property

       Public ReadOnly Property NewIndex() As Integer
           Get
               Return _NewIndex
           End Get
       End Property

       Public ReadOnly Property Left() As Integer
           Get
               Return _Left
           End Get
       End Property

   End Class
