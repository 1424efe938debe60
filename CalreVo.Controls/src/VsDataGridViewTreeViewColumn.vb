Imports System.Windows.Forms

''' <summary>
''' Column whose cells are edited with the tree view editor (eDataGridViewTypeSaisie.TreeView).
''' </summary>
Public Class VsDataGridViewTreeViewColumn
    Inherits VSDataGridViewColumn

    Public Sub New()
        MyBase.New(New VsDataGridViewTreeViewCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            If value IsNot Nothing AndAlso Not GetType(VsDataGridViewTreeViewCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("VsDataGridViewTreeViewCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

''' <summary>
''' List cell edited by VsDataGridViewTreeViewEditingControl; the value is the chosen entry's Code.
''' </summary>
Public Class VsDataGridViewTreeViewCell
    Inherits VsDataGridViewComboBoxCell

    Public Overrides ReadOnly Property EditType As Type
        Get
            Return GetType(VsDataGridViewTreeViewEditingControl)
        End Get
    End Property
End Class

''' <summary>
''' Editor of the tree view columns. It is a combo box editor, so the grid reads its
''' SelectedValue as the code chosen.
''' </summary>
Public Class VsDataGridViewTreeViewEditingControl
    Inherits VsDataGridViewComboBoxEditingControl
End Class
