Imports System.Windows.Forms
''' <summary>
''' Text box used as the grid editor of text and number cells. It exchanges BoxText with the grid.
''' </summary>
Public Class VsDataGridViewTextBoxEditingControl
    Inherits VSTextBox
    Implements IDataGridViewEditingControl
    ''' <summary>
    ''' rowIndex and dataGridView are only stored and returned through the interface properties;
    ''' valueChanged is set by NotifyDataGridViewOfValueChange, and the grid can clear it through
    ''' EditingControlValueChanged.
    ''' </summary>
    Protected rowIndex As Integer
    Protected dataGridView As DataGridView
    Protected valueChanged As Boolean = False

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursors.IBeam
        End Get
    End Property

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridView
        End Get
        Set(ByVal value As DataGridView)
            dataGridView = value
        End Set
    End Property

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return BoxText
        End Get
        Set(ByVal value As Object)
            ' A Nothing value leaves BoxText as it is, but the grid is still told that the cell
            ' changed.
            If value IsNot Nothing Then
                BoxText = value.ToString
            End If
            NotifyDataGridViewOfValueChange()
        End Set
    End Property

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndex
        End Get
        Set(ByVal value As Integer)
            rowIndex = value
        End Set
    End Property

    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueChanged
        End Get
        Set(ByVal value As Boolean)
            valueChanged = value
        End Set
    End Property

    Protected Overrides Sub OnValidated(e As EventArgs)
        MyBase.OnValidated(e)
        ' After validation the grid marks the current cell dirty, so it treats the cell as edited
        ' and reads BoxText back.
        NotifyDataGridViewOfValueChange()
    End Sub

    Private Sub NotifyDataGridViewOfValueChange()
        ' The flag is raised even when no grid is attached yet.
        valueChanged = True
        If dataGridView IsNot Nothing Then dataGridView.NotifyCurrentCellDirty(True)
    End Sub

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return BoxText
    End Function

    Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Caret keys stay in the box; the other keys go to the grid.
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Home, Keys.End
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Nothing is done when editing starts: the text is neither selected nor changed, whatever
    ''' selectAll is.
    ''' </summary>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' The grid neither moves nor resizes the editor when its value changes.
            Return False
        End Get
    End Property

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' The cell style's colours go to the inner box colours, BoxForeColor and BoxBackColor. Of
        ' the style, only the font and these two colours are applied.
        Font = dataGridViewCellStyle.Font
        BoxForeColor = dataGridViewCellStyle.ForeColor
        BoxBackColor = dataGridViewCellStyle.BackColor
    End Sub
End Class
