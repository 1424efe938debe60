Imports System.Windows.Forms

''' <summary>
''' Top-left header cell of VSDataGridView (the corner above the row headers).
''' </summary>
Public Class VSDataGridViewTolLeftHeaderCell
    Inherits DataGridViewTopLeftHeaderCell
End Class
