Imports System.Windows.Forms
Imports system.Drawing

Public Class VsDataGridViewDateTimeColumn
    Inherits VsDataGridViewColumn
    ' The main constructor gives the column its cell template, header cell and defaults.
    Public Sub New()
        MyBase.New(New VsDataGridViewDateTimeCell())
    End Sub
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Nothing is accepted. Otherwise the template's type must be the date/time cell type
            ' or one of its base types.
            If value IsNot Nothing AndAlso Not value.[GetType]().IsAssignableFrom(GetType(VsDataGridViewDateTimeCell)) Then
                Throw New InvalidCastException("VsDataGridViewDateTimeCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
