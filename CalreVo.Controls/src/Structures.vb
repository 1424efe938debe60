''' <summary>
''' A cell of a VSDataGridView; -1 means no row or no column.
''' </summary>
Public Structure sDataGridViewCellCoordinate
    Public Row As Integer
    Public Column As Integer
End Structure

''' <summary>
''' The last selection made in a VSDataGridView: its kind and the cell it started from.
''' </summary>
Public Structure sDataGridViewLastSelection
    Public Type As eDataGridViewTypeSelection
    Public Reference As sDataGridViewCellCoordinate
End Structure
