' Adapts the VSDateTimeBox date/time box to serve as a grid editing control. The cell sets
' BoxDataType and BoxDate. This class hands BoxDate back to the grid, as HH:mm text in time mode.
' It marks the cell dirty when its value is set and when it is validated. It commits the edit when
' a vertical, paging or Enter key is pressed. It also copies the cell style's font and colours
' onto the box.
Imports System.Windows.Forms
Public Class VsDataGridViewDateTimeEditingControl
    Inherits VSDateTimeBox
    Implements IDataGridViewEditingControl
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
            Return BoxDate
        End Get
        Set(ByVal value As Object)
            ' Nothing leaves BoxDate unchanged, but the grid is still told of a change. Any other
            ' value is converted through its string form with CDate.
            If value Is Nothing = False Then
                BoxDate = CDate(value.ToString)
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
        NotifyDataGridViewOfValueChange()
    End Sub
    Private Sub NotifyDataGridViewOfValueChange()
        valueChanged = True
        ' Unlike the combo box control, this only marks the cell dirty.
        dataGridView.NotifyCurrentCellDirty(True)
    End Sub
    Public Overridable Function GetEditingControlFormattedValue( _
       ByVal context As DataGridViewDataErrorContexts) Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue

        Select Case BoxDataType
            Case eDateTimeBoxDataType.Time
                ' Time mode returns only the 24-hour hours and minutes, such as "13:05". Other
                ' modes return the default date string.
                Return BoxDate.ToString("HH':'mm")
            Case Else
                Return BoxDate.ToString
        End Select

    End Function

    Public Function EditingControlWantsInputKey(ByVal key As Keys, _
       ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Left, Right, Home and End stay in the box so its text can be edited. Up, Down, Page Up,
        ' Page Down and Enter validate the box and end the grid's edit, then return False so the
        ' grid still handles the key. Every other key also returns False.
        Select Case key And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Home, Keys.End
                Return True
            Case Keys.Down, Keys.Up, Keys.PageDown, Keys.PageUp, Keys.Enter
                Me.Validate()
                dataGridView.EndEdit()
                Return False
            Case Else
                Return False
        End Select
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) _
       Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public Overridable ReadOnly Property RepositionEditingControlOnValueChange() _
       As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' The editor keeps its position when the value changes.
            Return False
        End Get
    End Property
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Font = dataGridViewCellStyle.Font
        BoxForeColor = dataGridViewCellStyle.ForeColor
        BoxBackColor = dataGridViewCellStyle.BackColor
    End Sub
End Class
