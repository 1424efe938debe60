Imports System.Windows.Forms

''' <summary>
''' Integer column whose value is an index into the column's List; the cell shows that entry's
''' text (eDataGridViewTypeSaisie.ImageComboBox). It is edited with the image combo box editor.
''' </summary>
Public Class VsDataGridViewTextImageColumn
    Inherits VSDataGridViewColumn

    Public Sub New()
        MyBase.New(New VsDataGridViewTextImageCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            If value IsNot Nothing AndAlso Not GetType(VsDataGridViewTextImageCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("VsDataGridViewTextImageCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

''' <summary>
''' Cell of VsDataGridViewTextImageColumn: shows the text of List(value).
''' </summary>
Public Class VsDataGridViewTextImageCell
    Inherits VsDataGridViewComboBoxCell

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
        Dim col As VSDataGridViewColumn = TryCast(OwningColumn, VSDataGridViewColumn)
        If col IsNot Nothing AndAlso col.List IsNot Nothing AndAlso IsNumeric(value) Then
            Dim index As Integer = CInt(value)
            If index >= 0 AndAlso index < col.List.Count Then Return col.List(index).ToString
        End If
        Return value.ToString
    End Function
End Class
