''' <summary>
''' Holds two event argument types for grid cells. VSCellPositionEventArgs carries a row, a column
''' and an X/Y point, all writable. VSFormatCellEventArgs carries the drawing settings of one cell,
''' all writable so a handler can change them before the cell is drawn. Its constructor takes the
''' position, font and brushes and gives the other settings fixed defaults.
''' </summary>
Public Class VSCellPositionEventArgs
	Inherits EventArgs

	Private _Row As Integer
	Private _Column As Integer
	Private _X As Integer
	Private _Y As Integer

	Public Sub New(ByVal Row As Integer, ByVal Column As Integer, ByVal X As Integer, ByVal Y As Integer)
		_Row = Row
		_Column = Column
		_X = X
		_Y = Y
	End Sub

	Public Property Row() As Integer
		Get
			Return _Row
		End Get
		Set(ByVal Value As Integer)
			_Row = Value
		End Set
	End Property
	Public Property Column() As Integer
		Get
			Return _Column
		End Get
		Set(ByVal Value As Integer)
			_Column = Value
		End Set
	End Property
	Public Property X() As Integer
		Get
			Return _X
		End Get
		Set(ByVal Value As Integer)
			_X = Value
		End Set
	End Property
	Public Property Y() As Integer
		Get
			Return _Y
		End Get
		Set(ByVal Value As Integer)
			_Y = Value
		End Set
	End Property

End Class

''' <summary>
''' The colour column's f_DrawCell reads BackBrush, ForeBrush, TextFont and ValueVisible from this
''' object.
''' </summary>
Public Class VSFormatCellEventArgs
	Inherits EventArgs

	Private _Table As Integer
	Private _Column As Integer
	Private _Row As Integer
	Private _Font As Font
	Private _BackBrush As Brush
	Private _ForeBrush As Brush
	Private _ImageIndex As Integer
	Private _RowState As eDataGridRowState
	Private _UseBaseClassDrawing As Boolean
	Private _ValueVisible As Boolean
	Private _BorderWidth As Integer

	''' <summary>
	''' The Font1 argument is exposed as TextFont. The defaults are ImageIndex -1, RowState Normal,
	''' base drawing off, value visible and border width 0.
	''' </summary>
	Public Sub New(ByVal Table As Integer, ByVal Column As Integer, ByVal Row As Integer, ByVal Font1 As Font, ByVal BackBrush As Brush, ByVal ForeBrush As Brush)
		_Row = Row
		_Column = Column
		_Table = Table
		_Font = Font1
		_BackBrush = BackBrush
		_ForeBrush = ForeBrush
		_ImageIndex = -1
		_RowState = eDataGridRowState.Normal
		_UseBaseClassDrawing = False
		_ValueVisible = True
		_BorderWidth = 0
	End Sub

	Public Property Table() As Integer
		Get
			Return _Table
		End Get
		Set(ByVal Value As Integer)
			_Table = Value
		End Set
	End Property
	Public Property Column() As Integer
		Get
			Return _Column
		End Get
		Set(ByVal Value As Integer)
			_Column = Value
		End Set
	End Property
	Public Property Row() As Integer
		Get
			Return _Row
		End Get
		Set(ByVal Value As Integer)
			_Row = Value
		End Set
	End Property
	Public Property TextFont() As Font
		Get
			Return _Font
		End Get
		Set(ByVal Value As Font)
			_Font = Value
		End Set
	End Property
	Public Property BackBrush() As Brush
		Get
			Return _BackBrush
		End Get
		Set(ByVal Value As Brush)
			_BackBrush = Value
		End Set
	End Property
	''' <summary>
	''' The colour column compares this brush's colour with the one its Paint received. A different
	''' colour turns its word highlighting off.
	''' </summary>
	Public Property ForeBrush() As Brush
		Get
			Return _ForeBrush
		End Get
		Set(ByVal Value As Brush)
			_ForeBrush = Value
		End Set
	End Property
	Public Property ImageIndex() As Integer
		Get
			Return _ImageIndex
		End Get
		Set(ByVal Value As Integer)
			_ImageIndex = Value
		End Set
	End Property
	Public Property RowState() As eDataGridRowState
		Get
			Return _RowState
		End Get
		Set(ByVal Value As eDataGridRowState)
			_RowState = Value
		End Set
	End Property
	Public Property UseBaseClassDrawing() As Boolean
		Get
			Return _UseBaseClassDrawing
		End Get
		Set(ByVal Value As Boolean)
			_UseBaseClassDrawing = Value
		End Set
	End Property
	''' <summary>
	''' When False, the colour column fills the background and draws no text.
	''' </summary>
	Public Property ValueVisible() As Boolean
		Get
			Return _ValueVisible
		End Get
		Set(ByVal Value As Boolean)
			_ValueVisible = Value
		End Set
	End Property
	Public Property BorderWidth() As Integer
		Get
			Return _BorderWidth
		End Get
		Set(ByVal Value As Integer)
			_BorderWidth = Value
		End Set
	End Property

End Class
