Option Strict On
''' <summary>
''' Column whose cell template has to be a check-box cell.
''' </summary>
Public Class VsDataGridViewCheckBoxColumn
    Inherits VSDataGridViewColumn
    ' The main constructor gives the column its cell template, header cell and defaults.
    Public Sub New()
        MyBase.New(New VsDataGridViewCheckBoxCell())
    End Sub
    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridViewCell)
            ' Ensure that the cell used for the template is a VsDataGridViewCheckBoxCell.
            If (Not value Is Nothing) AndAlso _
                Not GetType(VsDataGridViewCheckBoxCell).IsAssignableFrom(value.[GetType]()) Then
                ' Accepts Nothing, VsDataGridViewCheckBoxCell, or any type that
                ' derives from VsDataGridViewCheckBoxCell. Anything else throws before the base
                ' template is replaced.
                Throw New InvalidCastException("VsDataGridViewCheckBoxCel")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
