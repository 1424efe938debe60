Imports System.Windows.Forms

''' <summary>
''' Column edited by choosing an entry of its list, without typing (eDataGridViewTypeSaisie.Liste).
''' It uses the combo box cell with AllowUserInput off, so the editor is a drop-down list.
''' </summary>
Public Class VsDataGridViewListeColumn
    Inherits VSDataGridViewColumn

    Public Sub New()
        MyBase.New(New VsDataGridViewComboBoxCell())
        AllowUserInput = False
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            If value IsNot Nothing AndAlso Not GetType(VsDataGridViewComboBoxCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("VsDataGridViewComboBoxCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
