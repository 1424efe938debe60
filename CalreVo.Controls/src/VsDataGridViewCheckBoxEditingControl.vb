' Acts as a CheckBox editor for the check-box cell. The grid gives it its row and owning grid,
' loads and reads its value through EditingControlFormattedValue, and applies the cell's font and
' colors to it. The settingFormattedValue flag separates loading from user toggles, so only a
' toggle by the user sets valueChanged and tells the grid the current cell is dirty. Arrow, Home,
' End and page keys stay with the control, and every other key goes to the grid.
Option Strict On
Imports System.Windows.Forms
Public Class VsDataGridViewCheckBoxEditingControl
    Inherits CheckBox
    Implements IDataGridViewEditingControl


#Region " Create "
    Public Sub New()
        ' Default left pad only. The cell's InitializeEditingControl sets the padding again
        ' according to the alignment.
        Me.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
    End Sub

#End Region

    ''' <summary>
    ''' rowIndex and dataGridView are filled by the grid through the EditingControlRowIndex and
    ''' EditingControlDataGridView properties.
    ''' </summary>
    Protected rowIndex As Integer
    Protected dataGridView As DataGridView
    Protected valueChanged As Boolean = False
    ''' <summary>
    ''' True only while the grid loads a value, so OnCheckedChanged can tell a load from a user
    ''' toggle.
    ''' </summary>
    Private settingFormattedValue As Boolean = False


#Region " Property IDataGridViewEditingControl "

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursors.IBeam
        End Get
    End Property

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridView
        End Get
        Set(ByVal value As DataGridView)
            dataGridView = value
        End Set
    End Property


    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Checked
        End Get
        Set(ByVal value As Object)
            ' Setting the value from the grid loads the control and does not mark the cell dirty.
            settingFormattedValue = True
            Try
                ' CBool throws on DBNull or on text that is not a Boolean. The Finally block still
                ' clears the flag, so later toggles are reported.
                Me.Checked = CBool(value)
            Finally
                settingFormattedValue = False
            End Try
        End Set
    End Property

    Public Overridable ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' False because a toggle never changes the editor's size, so the grid need not
            ' reposition it.
            Return False
        End Get
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return rowIndex
        End Get
        Set(ByVal value As Integer)
            rowIndex = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return valueChanged
        End Get
        Set(ByVal value As Boolean)
            valueChanged = value
        End Set
    End Property

#End Region

    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        MyBase.OnCheckedChanged(e)
        ' A toggle by the user marks the cell dirty; the grid writes the value when the edit is
        ' committed.
        If Not settingFormattedValue AndAlso dataGridView IsNot Nothing Then
            NotifyDataGridViewOfValueChange()
        End If
    End Sub

    Public Overridable Function GetEditingControlFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.Checked
    End Function


    Private Sub NotifyDataGridViewOfValueChange()
        valueChanged = True
        ' Setting valueChanged first and then notifying the grid marks the current cell as holding
        ' an uncommitted change. The caller has already checked dataGridView for Nothing.
        dataGridView.NotifyCurrentCellDirty(True)
    End Sub


    Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Let the DataGridView handle all the other keys, like pageup/down etc.
        Select Case key And Keys.KeyCode
            Case Keys.Right, Keys.Left, Keys.Down, Keys.Up, Keys.Home, Keys.[End], Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' No preparation needs to be done.
    End Sub

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        ' Copies only font and colors; the box position comes from CheckAlign, which the cell sets
        ' in InitializeEditingControl.
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub

End Class
