' Defines a grid cell whose values are strings and whose editor is the combo box editing control.
' When editing starts, the cell takes the grid's editing control and selects the item that matches
' the cell value. It reloads the item list from the grid only when the control moves to another
' column. It opens the drop-down when the control was not yet tied to a row or column. Parsing
' reads the control's selected value back, so the value stored in the cell is the chosen item's
' Code.
Imports System.Windows.Forms
Imports System.Windows.Forms.DataGridViewCell

Public Class VsDataGridViewComboBoxCell
    Inherits VsDataGridViewCell
    Public Sub New()

        Style.Format = ""
    End Sub
    Public Overrides ReadOnly Property EditType As Type
        Get
            Return GetType(VsDataGridViewComboBoxEditingControl)
        End Get
    End Property
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return GetType(String)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return String.Empty
        End Get
    End Property
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object

        If value Is Nothing Then Return String.Empty

        Return value.ToString

    End Function
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)

        Dim dRowEmpty As Boolean = False
        Dim oBox As VsDataGridViewComboBoxEditingControl

        oBox = TryCast(DataGridView.EditingControl, VsDataGridViewComboBoxEditingControl)

        ' This is recorded before the base call. A row or column of -1 marks a control not yet
        ' tied to any cell, and only in that case is the drop-down opened below.
        If oBox.EditingControlRowIndex = -1 OrElse oBox.Column = -1 Then dRowEmpty = True

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        oBox = TryCast(DataGridView.EditingControl, VsDataGridViewComboBoxEditingControl)

        ' The list is reloaded only on a change of column, so moving to another row of the same
        ' column keeps the list already loaded. Setting Column and setting Liste each run
        ' SetSelectedValue again.
        If oBox.Column <> OwningColumn.Index Then

            oBox.Column = OwningColumn.Index
            oBox.Liste = VsDataGridView.getEditControlDataList(OwningColumn.Index, rowIndex)
        End If

        oBox.SetSelectedValue()

        If dRowEmpty = True Then oBox.DroppedDown = True

        ' Columns that forbid free input turn the box into a pick-list with append completion. If
        ' no item matched the cell value, the first item is selected, so Liste must hold at least
        ' one item.
        If OwningColumn.AllowUserInput = False Then
            oBox.DropDownStyle = ComboBoxStyle.DropDownList
            oBox.AutoCompleteSource = AutoCompleteSource.ListItems
            oBox.AutoCompleteMode = AutoCompleteMode.Append
            If oBox.SelectedValue Is Nothing Then
                oBox.SelectedItem = oBox.Liste(0)
                oBox.Text = oBox.SelectedValue
            End If
        End If
    End Sub
    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object

        Dim oBox As VsDataGridViewComboBoxEditingControl
        oBox = TryCast(DataGridView.EditingControl, VsDataGridViewComboBoxEditingControl)

        ' When nothing is selected, the result is an empty string, the same as DefaultNewRowValue.
        If oBox.SelectedValue Is Nothing Then Return String.Empty

        Return oBox.SelectedValue
    End Function
End Class
