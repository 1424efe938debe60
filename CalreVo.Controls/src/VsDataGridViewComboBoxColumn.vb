Imports System.Windows.Forms
Imports system.Drawing

Public Class VsDataGridViewComboBoxColumn
    Inherits VsDataGridViewColumn
    ' The main constructor gives the column its cell template, header cell and defaults.
    Public Sub New()
        MyBase.New(New VsDataGridViewComboBoxCell())
    End Sub
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is accepted. Otherwise the template's type must be the combo box cell type
            ' or a type derived from it.
            If value IsNot Nothing AndAlso Not GetType(VsDataGridViewComboBoxCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("VsDataGridViewComboBoxCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
