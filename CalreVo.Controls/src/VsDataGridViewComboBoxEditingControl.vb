' Provides an owner-drawn combo box that edits a grid cell by picking from a list of items shown
' by their Libelle and valued by their Code. The list comes from the grid's getEditControlDataList
' for the current column and row, loaded either by the cell or in PrepareEditingControlForEdit.
' Setting the list, the grid, the row or the column each calls SetSelectedValue. That method does
' nothing until all four are set, then selects the item that matches the cell's text. Each value
' change marks the cell dirty and passes the cell's column and row to the grid's
' EditSelectedValueChange.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Windows.Forms.DataGridViewCell
Imports calreVo.Tools

Public Class VsDataGridViewComboBoxEditingControl
    Inherits ComboBox
    Implements IDataGridViewEditingControl
    ''' <summary>
    ''' Both indices start at -1 until a cell is assigned. SetSelectedValue and the cell's
    ''' first-edit test depend on that value.
    ''' </summary>
    Protected _RowIndex As Integer
    Protected _ColumnIndex As Integer
    ''' <summary>
    ''' Held as VSDataGridView so the control can call getEditControlDataList and
    ''' EditSelectedValueChange. It is set through EditingControlDataGridView.
    ''' </summary>
    Protected dataGridView As VSDataGridView
    Protected valueChanged As Boolean = False
    ''' <summary>
    ''' This list is also the DataSource, so an index into Items is used as the same index into this
    ''' list when drawing.
    ''' </summary>
    Private _oList As List(Of VSDataGridViewItemDataSource)
    ''' <summary>
    ''' Item text is left-aligned, vertically centred, kept on one line and cut with an ellipsis
    ''' when it is too long.
    ''' </summary>
    Private _ItemFormat As New StringFormat
    Public Sub New()
        ' Owner drawing lets OnDrawItem paint an optional image in front of each item's text.
        DrawMode = DrawMode.OwnerDrawFixed
        With _ItemFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _RowIndex = -1
        _ColumnIndex = -1
        DoubleBuffered = True
        Sorted = False
    End Sub

    Public ReadOnly Property SelectedText As String
        Get
            Return MyBase.SelectedText
        End Get
    End Property

    Public ReadOnly Property SelectedCode As String
        Get
            ' Gives the selected item's Code, because ValueMember is Code.
            Return SelectedValue
        End Get
    End Property

    Public Property Column As Integer
        Get
            Return _ColumnIndex
        End Get
        Set(value As Integer)
            _ColumnIndex = value
            SetSelectedValue()
        End Set
    End Property
    Public Property Liste As List(Of VSDataGridViewItemDataSource)
        Get
            Return _oList
        End Get
        Set(value As List(Of VSDataGridViewItemDataSource))
            _oList = value
            ' The members are named before DataSource is assigned, so the binding uses Code as the
            ' value and Libelle as the display text.
            DisplayMember = "Libelle"
            ValueMember = "Code"
            DataSource = _oList
            SetSelectedValue()
        End Set
    End Property

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return dataGridView
        End Get
        Set(ByVal value As DataGridView)
            dataGridView = value
            DisplayMember = "Libelle"
            ValueMember = "Code"
            DataSource = _oList
            SetSelectedValue()
        End Set
    End Property

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return SelectedValue
        End Get
        Set(ByVal value As Object)
            ' Assigning a Code selects the matching item. The grid is notified every time, even
            ' when the value did not change.
            SelectedValue = value
            NotifyDataGridViewOfValueChange()
        End Set
    End Property

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _RowIndex
        End Get
        Set(ByVal value As Integer)
            _RowIndex = value
            SetSelectedValue()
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

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursors.Arrow
        End Get
    End Property

    Public Overridable ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return True
        End Get
    End Property
    Protected Overrides Sub OnValidated(e As EventArgs)
        MyBase.OnValidated(e)
        ' Validation notifies the grid again, so leaving the box commits the current choice.
        NotifyDataGridViewOfValueChange()
    End Sub
    Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        Try
            Dim Width As Integer = 2
            ' An index of -1 means there is no item to draw.
            If e.Index = -1 Then Exit Sub
            Width = f_DrawImage(e)
            Width = f_DrawItem(e, Width)
            ' The drop-down can only grow: it becomes at least the end of the text plus 20 pixels.
            ' For example, text ending at x = 150 makes it at least 170 pixels wide.
            Me.DropDownWidth = Math.Max(Width + 20, Me.DropDownWidth)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub NotifyDataGridViewOfValueChange()
        ' dataGridView must be set before this runs. It marks the cell dirty, then reports the
        ' column and row to EditSelectedValueChange.
        valueChanged = True
        dataGridView.NotifyCurrentCellDirty(True)
        dataGridView.EditSelectedValueChange(New DataGridViewCellEventArgs(_ColumnIndex, _RowIndex))
    End Sub

    ''' <summary>
    ''' Paints the background, using the highlight colour when the item is selected. It then draws
    ''' the item's image at full size at the top-left, raising ItemHeight if the image is taller. It
    ''' returns the x at which the text starts: the image width plus 2, or 2 when there is no image.
    ''' For example, a 16-pixel image puts the text at x = 18.
    ''' </summary>
    Private Function f_DrawImage(e As System.Windows.Forms.DrawItemEventArgs) As Integer
        Dim g As Graphics = e.Graphics
        Dim r As Rectangle = e.Bounds
        Dim i As Integer = e.Index
        Dim backBrush As SolidBrush
        Dim imgSource As Image
        Dim rect As New Rectangle
        e.DrawBackground()
        If e.State And DrawItemState.Selected Then
            backBrush = New SolidBrush(SystemColors.Highlight)
            e.Graphics.FillRectangle(backBrush, e.Bounds)
        Else
            backBrush = New SolidBrush(BackColor)
            e.Graphics.FillRectangle(backBrush, e.Bounds)
        End If
        backBrush.Dispose()
        If _oList(i).Image Is Nothing Then Return 2
        imgSource = _oList(i).Image
        rect.X = r.X
        rect.Y = r.Y
        rect.Size = imgSource.Size
        If Me.ItemHeight < imgSource.Height Then Me.ItemHeight = imgSource.Height
        g.DrawImage(imgSource, rect)
        Return imgSource.Width + 2
    End Function
    ''' <summary>
    ''' Draws Libelle from TextX to the right edge of the item. A selected item gets a highlight
    ''' fill and highlight-coloured text. It returns TextX plus the measured text width, which
    ''' OnDrawItem uses to widen the drop-down.
    ''' </summary>
    Private Function f_DrawItem(e As System.Windows.Forms.DrawItemEventArgs, TextX As Integer) As Integer
        Dim textBrush As SolidBrush
        Dim r As Rectangle = New Rectangle
        Dim itemIndex As Integer
        Dim itemText
        r.X = TextX
        r.Y = e.Bounds.Y
        r.Width = e.Bounds.Width - TextX
        r.Height = e.Bounds.Height
        ' When the background passed in is AliceBlue, the text is drawn in the control's BackColor
        ' instead of its ForeColor.
        If Not e.BackColor.Equals(Color.AliceBlue) Then
            textBrush = New SolidBrush(ForeColor)
        Else
            textBrush = New SolidBrush(BackColor)
        End If

        itemIndex = e.Index
        itemText = Me.Items(itemIndex)
        If e.State And DrawItemState.Selected Then
            textBrush = New SolidBrush(SystemColors.Highlight)
            e.Graphics.FillRectangle(textBrush, r)
            textBrush.Dispose()
            textBrush = New SolidBrush(SystemColors.HighlightText)
            e.Graphics.DrawString(_oList(itemIndex).Libelle, Font, textBrush, r, _ItemFormat)
            textBrush.Dispose()
        Else
            e.Graphics.DrawString(_oList(itemIndex).Libelle, Font, textBrush, r, _ItemFormat)
            textBrush.Dispose()
        End If
        Return CInt(TextX + e.Graphics.MeasureString(_oList(itemIndex).Libelle, Font).Width)
    End Function
    Private Sub VsDataGridViewComboBoxEditingControl_Enter(sender As System.Object, e As System.EventArgs) Handles Me.Enter
        ' Entering the control opens the list at once, so the choices show as soon as the cell is
        ' entered.
        If Me.DroppedDown = False Then
            Me.DroppedDown = True
        End If
        Me.Focus()
    End Sub
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl

    End Sub

    Public Function EditingControlWantsInputKey(keyData As System.Windows.Forms.Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey

    End Function

    Public Function GetEditingControlFormattedValue(context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
        Dim sRes As Object = DirectCast(dataGridView.EditingControl, VsDataGridViewComboBoxEditingControl).SelectedValue
        Return SelectedValue
    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' The list for the current cell is fetched again each time editing starts, because one
        ' control instance serves many cells. DisplayMember and ValueMember were already set by
        ' EditingControlDataGridView or Liste.
        _oList = dataGridView.getEditControlDataList(_ColumnIndex, _RowIndex)
        DataSource = _oList
        SetSelectedValue()
    End Sub
    ''' <summary>
    ''' Compares the string form of the cell value with each item in turn, checking Code first and
    ''' then Libelle, and the first item that matches either wins. For example, the value "B"
    ''' selects an item whose Code is "B", or an item whose Libelle is "B". If nothing matches, the
    ''' selection is left as it was.
    ''' </summary>
    Public Sub SetSelectedValue()
        Dim sTemp As String
        Dim oItem As VSDataGridViewItemDataSource

        ' These early returns let the setters run in any order: the cell can only be read once the
        ' list, the grid, the row and the column are all known.
        If _oList Is Nothing Then Return
        If dataGridView Is Nothing Then Return
        If _RowIndex = -1 Then Return
        If _ColumnIndex = -1 Then Return
        sTemp = Convert.ToString(dataGridView.Item(_ColumnIndex, _RowIndex).Value)
        For Each oItem In _oList
            If oItem.Code = sTemp Then
                SelectedValue = oItem.Code
                SelectedItem = oItem
                Return
            Else
                If oItem.Libelle = sTemp Then
                    SelectedValue = oItem.Code
                    SelectedItem = oItem
                    Return
                End If
            End If
        Next
    End Sub
    Private Sub VsDataGridViewComboBoxEditingControl_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles Me.SelectedIndexChanged
        If SelectedItem IsNot Nothing Then
            Console.Write("VsDataGridViewComboBoxEditingControl_SelectedIndexChanged : " & DirectCast(SelectedItem, VSDataGridViewItemDataSource).ToString)
        Else
            Console.WriteLine("VsDataGridViewComboBoxEditingControl_SelectedIndexChanged")
        End If
    End Sub
End Class
