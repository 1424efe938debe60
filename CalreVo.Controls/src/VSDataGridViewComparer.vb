''' <summary>
''' Orders DataGridView rows by their first cell's value, through a typed generic comparer and an
''' untyped non-generic one.
''' </summary>
Public Class VSDataGridViewRowComparer
    Implements System.Collections.Generic.IComparer(Of DataGridViewRow)

    Public Function Compare(ByVal x As System.Windows.Forms.DataGridViewRow, ByVal y As System.Windows.Forms.DataGridViewRow) As Integer Implements System.Collections.Generic.IComparer(Of System.Windows.Forms.DataGridViewRow).Compare
        ' Comparer.Default uses IComparable, so Nothing sorts first and values of unlike types
        ' that can't compare raise ArgumentException.
        Return System.Collections.Comparer.Default.Compare(x.Cells(0).Value, y.Cells(0).Value)
    End Function
End Class

''' <summary>
''' Arguments are late-bound. Both objects must expose Cells, or a runtime error is raised.
''' </summary>
Public Class VSDataGridViewRowComparer1
    Implements System.Collections.IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Same first-cell rule as the typed comparer; this non-generic form is what
        ' DataGridView.Sort(IComparer) accepts.
        Return System.Collections.Comparer.Default.Compare(x.Cells(0).Value, y.Cells(0).Value)
    End Function
End Class
