' Provides a check-box cell built on the project's text cell: it keeps the base cell's background
' coloring and copy marks, draws a check box over them, and edits through
' VsDataGridViewCheckBoxEditingControl. InitializeEditingControl loads the editor from the cell
' value and places its box according to the cell style's alignment. ParseFormattedValue reads the
' result straight from the editor's Checked state, so committing requires that editor to still be
' the grid's editing control. Formatted values are the raw values, so a Boolean travels unchanged
' between cell, editor and data.
Option Strict On
Public Class VsDataGridViewCheckBoxCell
    Inherits VsDataGridViewCell
    Implements IDataGridViewEditingCell
    Public Sub New()
        MyBase.New()
        Me.Style.Format = String.Empty
    End Sub

#Region " IDataGridViewEditingCell "
    Public Property EditingCellFormattedValue As Object Implements System.Windows.Forms.IDataGridViewEditingCell.EditingCellFormattedValue

    Public Property EditingCellValueChanged As Boolean Implements System.Windows.Forms.IDataGridViewEditingCell.EditingCellValueChanged

    Public Function GetEditingCellFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingCell.GetEditingCellFormattedValue
        ' Reports the value stored for the cell's row, not any pending change in the editor.
        Return GetValue(RowIndex)
    End Function

    Public Sub PrepareEditingCellForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingCell.PrepareEditingCellForEdit
    End Sub
#End Region

#Region " GetFormattedValue "
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
        ' Returns the value unchanged, bypassing both the base cell's relation branch and its text
        ' formatting, so Paint and the editor receive the Boolean itself.
        Return value
    End Function
#End Region 'GetFormattedValue
#Region " InitializeEditingControl "

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim dataGridViewEditingControl As VsDataGridViewCheckBoxEditingControl
        Dim checkedValue As Object = Nothing

        ' The editor is expected to be of EditType. The base InitializeEditingControl puts one in
        ' place when the grid created some other kind.
        dataGridViewEditingControl = TryCast(DataGridView.EditingControl, VsDataGridViewCheckBoxEditingControl)
        ' DataGridViewContentAlignment and ContentAlignment use the same numbers for the same
        ' positions, so the cast keeps the position; for example, MiddleCenter (32) stays
        ' MiddleCenter.
        dataGridViewEditingControl.CheckAlign = CType(dataGridViewCellStyle.Alignment, ContentAlignment)

        ' A 2-pixel pad on the side the box hugs keeps it off the cell border. Centered boxes get
        ' no pad.
        Select Case dataGridViewCellStyle.Alignment
            Case DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.TopLeft
                dataGridViewEditingControl.Padding = New Padding(2, 0, 0, 0)
            Case DataGridViewContentAlignment.BottomRight, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.TopRight
                dataGridViewEditingControl.Padding = New Padding(0, 0, 2, 0)
            Case Else
                dataGridViewEditingControl.Padding = New Padding(0, 0, 0, 0)
        End Select

        ' A shared row (-1) or a failing read starts the editor unchecked.
        If rowIndex < 0 Then
            checkedValue = False
        Else
            Try
                checkedValue = Me.Value
            Catch ex As Exception
                checkedValue = False
            End Try
        End If
        ' CBool turns Nothing into False. DBNull skips the conversion and counts as unchecked.
        dataGridViewEditingControl.Checked = (Not IsDBNull(checkedValue)) AndAlso CBool(checkedValue)
    End Sub

    Public Overrides Sub PositionEditingControl(ByVal setLocation As Boolean, ByVal setSize As Boolean, ByVal cellBounds As System.Drawing.Rectangle, ByVal cellClip As Rectangle, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal singleVerticalBorderAdded As Boolean, ByVal singleHorizontalBorderAdded As Boolean, ByVal isFirstDisplayedColumn As Boolean, ByVal isFirstDisplayedRow As Boolean)

        MyBase.PositionEditingControl(setLocation, setSize, cellBounds, cellClip, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow)
    End Sub

    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(VsDataGridViewCheckBoxEditingControl)
        End Get
    End Property
    Public Overrides ReadOnly Property ValueType() As System.Type
        Get
            Return GetType(Boolean)
        End Get
    End Property

    ''' <summary>
    ''' New rows start unchecked (False) instead of holding a null value.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return False
        End Get
    End Property

    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
        Dim cntrl As VsDataGridViewCheckBoxEditingControl = TryCast(Me.DataGridView.EditingControl, VsDataGridViewCheckBoxEditingControl)
        ' The arguments are ignored: the committed value is whatever the grid's current editing
        ' control shows.
        Return cntrl.Checked
    End Function
#End Region

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        ' The base paints the background and any copy marks first, so the box is drawn on top of
        ' them. No formatted text is passed: .NET's text cell draws none for a Boolean, Mono's would
        ' write True or False under the box.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, Nothing, errorText, cellStyle, advancedBorderStyle, paintParts)
        Dim state As System.Windows.Forms.VisualStyles.CheckBoxState
        ' Uses the same null rule as the editor, so a DBNull value paints as an unchecked box.
        If (Not IsDBNull(value)) AndAlso CBool(value) Then
            state = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal
        Else
            state = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal
        End If

        ' The check box is drawn according to the column's text alignment.
        Select Case OwningColumn.TextAlignment
            ' For a cell 100 pixels wide at X = 0, Center puts the box at X = 42 (50 - 8), Far at
            ' 84 (100 - 16) and Near at 2. In every case the box sits 2 pixels below the top.
            Case System.Drawing.StringAlignment.Center
                System.Windows.Forms.CheckBoxRenderer.DrawCheckBox(graphics, New Point(CInt(cellBounds.X + cellBounds.Width / 2 - 8), cellBounds.Y + 2), state)
            Case System.Drawing.StringAlignment.Far
                System.Windows.Forms.CheckBoxRenderer.DrawCheckBox(graphics, New Point(cellBounds.X + cellBounds.Width - 16, cellBounds.Y + 2), state)
            Case System.Drawing.StringAlignment.Near
                System.Windows.Forms.CheckBoxRenderer.DrawCheckBox(graphics, New Point(cellBounds.X + 2, cellBounds.Y + 2), state)
        End Select
    End Sub
End Class
