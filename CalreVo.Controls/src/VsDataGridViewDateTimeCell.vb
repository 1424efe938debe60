' Defines a grid cell that stores dates, date-times or durations and edits them with the date/time
' editing control. The owning column's ColumnType chooses the editor mode, the editor width and
' the display format. Dates at or below the column's MinDate show as blank. Durations are
' formatted as a TimeSpan or from a number of minutes. For editing, a duration becomes an offset
' from the box's MinDate. Parsing reads durations back from the control's TextBox2 text and leaves
' dates to the base parser.
Imports System.Windows.Forms
Imports system.Drawing
Imports CalreVo.Tools
Public Class VsDataGridViewDateTimeCell
    Inherits VsDataGridViewCell
    Public Sub New()

        ' The colon is quoted so it is written literally. HH is the 24-hour clock for dates.
        Style.Format = "dd/MM/yyyy HH':'mm"
    End Sub
    Public Overrides ReadOnly Property EditType As Type
        Get
            Return GetType(VsDataGridViewDateTimeEditingControl)
        End Get
    End Property
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' A cell with no owning column, such as a bare template, uses Date.
            If OwningColumn IsNot Nothing Then
                Return OwningColumn.ValueType
            End If
            Return GetType(Date)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start at the current time. The same value is the fallback when there is
            ' nothing to edit.
            Return Date.Now
        End Get
    End Property
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)

        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)

        Dim box As VsDataGridViewDateTimeEditingControl = TryCast(DataGridView.EditingControl, VsDataGridViewDateTimeEditingControl)
        Dim oTime As Object = Nothing
        Dim oDate As Date


        Try
            ' In a real row the stored value is used as it is. Otherwise the initial text is
            ' parsed according to the value type. Integer types hold minutes, so "01:30" gives 90.
            If rowIndex >= 0 Then
                oTime = Value
            Else
                Select Case ValueType.FullName
                    Case "System.Date"
                        oTime = Date.Parse(initialFormattedValue)
                    Case "System.DateTime"
                        oTime = Date.Parse(initialFormattedValue)
                    Case "System.TimeSpan"
                        oTime = TimeSpan.Parse(initialFormattedValue)
                    Case "System.Int32", "System.Int64", "System.Int"
                        oTime = TimeSpan.Parse(initialFormattedValue).TotalMinutes
                End Select
            End If
        Catch ex As Exception
            Select Case ValueType.FullName
                Case "System.Date"
                    oTime = Date.Parse(initialFormattedValue)
                Case "System.DateTime"
                    oTime = Date.Parse(initialFormattedValue)
                Case "System.TimeSpan"
                    oTime = TimeSpan.Parse(initialFormattedValue)
                Case "System.Int32", "System.Int64", "System.Int"
                    oTime = TimeSpan.Parse(initialFormattedValue).TotalMinutes
            End Select
        End Try

        ' ColumnType decides both the editor mode and how oTime becomes BoxDate.
        Select Case OwningColumn.ColumnType
            Case eTextBoxColumnType.Date
                box.BoxDataType = eDateTimeBoxDataType.Date
                ' No initial text or an empty stored value starts a new entry at the current date and time.
                If initialFormattedValue Is Nothing OrElse IsDBNull(oTime) Then
                    oDate = DefaultNewRowValue
                Else
                    oDate = oTime
                End If
                box.BoxDate = oDate
            Case eTextBoxColumnType.DateTime
                box.BoxDataType = eDateTimeBoxDataType.DateTime
                If initialFormattedValue Is Nothing OrElse IsDBNull(oTime) Then
                    oDate = DefaultNewRowValue
                Else
                    oDate = oTime
                End If
                box.BoxDate = oDate
            ' A duration is shown as a time offset from MinDate: a TimeSpan of 1:30 and the
            ' integer 90 both give MinDate plus 90 minutes. DBNull gives MinDate itself.
            Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.TimeSpan
                box.BoxDataType = eDateTimeBoxDataType.Time
                box.BoxDate = If(IsDBNull(oTime), box.MinDate, box.MinDate.AddMinutes(oTime.TotalMinutes))
            Case eTextBoxColumnType.IntTimeSpan
                box.BoxDataType = eDateTimeBoxDataType.Time
                box.BoxDate = If(IsDBNull(oTime), box.MinDate, box.MinDate.AddMinutes(oTime))
        End Select

    End Sub
    ''' <summary>
    ''' Gives the editor a fixed width for its type: 100 pixels for dates, 160 for date-times and 60
    ''' for durations. If that width would pass the grid's right edge, the editor is aligned to the
    ''' right edge of the clip instead. For example, with a clip at X = 500 and width 80, a
    ''' date-time editor starts at 500 - 160 + 80 = 420.
    ''' </summary>
    Public Overrides Sub PositionEditingControl(ByVal setLocation As Boolean, ByVal setSize As Boolean, ByVal cellBounds As System.Drawing.Rectangle, ByVal cellClip As System.Drawing.Rectangle, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal singleVerticalBorderAdded As Boolean, ByVal singleHorizontalBorderAdded As Boolean, ByVal isFirstDisplayedColumn As Boolean, ByVal isFirstDisplayedRow As Boolean)

        Select Case OwningColumn.ColumnType
            Case eTextBoxColumnType.Date
                cellBounds.Width = 100
            Case eTextBoxColumnType.DateTime
                cellBounds.Width = 160
            Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.TimeSpan, eTextBoxColumnType.IntTimeSpan
                cellBounds.Width = 60
        End Select
        If cellBounds.Left + cellBounds.Width > VsDataGridView.Width Then
            Select Case OwningColumn.ColumnType
                Case eTextBoxColumnType.Date
                    cellBounds.X = cellClip.X - 100 + cellClip.Width
                    cellBounds.Width = 100
                Case eTextBoxColumnType.DateTime
                    cellBounds.X = cellClip.X - 160 + cellClip.Width
                    cellBounds.Width = 160
                Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.TimeSpan, eTextBoxColumnType.IntTimeSpan
                    cellBounds.X = cellClip.X - 60 + cellClip.Width
                    cellBounds.Width = 60
            End Select
        End If
        ' The clip is set to the new bounds so the base places the wider editor without cutting it
        ' down to the cell's width.
        cellClip.X = cellBounds.X
        cellClip.Width = cellBounds.Width
        MyBase.PositionEditingControl(setLocation, setSize, cellBounds, cellClip, cellStyle, singleVerticalBorderAdded, singleHorizontalBorderAdded, isFirstDisplayedColumn, isFirstDisplayedRow)
    End Sub
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object

        ' Both DBNull and Nothing show as empty text.
        If Not IsDBNull(value) AndAlso value IsNot Nothing Then
            Select Case OwningColumn.ColumnType
                Case eTextBoxColumnType.Date
                    ' A date at or before the column's MinDate counts as unset and shows blank.
                    If CDate(value) <= OwningColumn.MinDate Then
                        Return String.Empty
                    Else
                        ' The format comes from the column's cell template, which is "dd/MM/yyyy
                        ' HH':'mm" unless the column changes it.
                        Return CDate(value).ToString(OwningColumn.CellTemplate.Style.Format)
                    End If
                Case eTextBoxColumnType.DateTime
                    If CDate(value) <= OwningColumn.MinDate Then
                        Return String.Empty
                    Else
                        Return CDate(value).ToString(OwningColumn.CellTemplate.Style.Format)
                    End If
                Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.TimeSpan
                    Dim tmptimea As TimeSpan = value
                    Return tmptimea.ToString(OwningColumn.CellTemplate.Style.Format)
                Case eTextBoxColumnType.IntTimeSpan
                    ' Stored minutes are turned into a TimeSpan first, so 90 is formatted as 1:30.
                    Return TimeSpan.FromMinutes(CInt(value)).ToString(OwningColumn.CellTemplate.Style.Format)
                Case Else
                    Return value.ToString
            End Select

        Else
            Return String.Empty
        End If

    End Function
    Public Overrides Function ParseFormattedValue(ByVal formattedValue As Object, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal valueTypeConverter As System.ComponentModel.TypeConverter) As Object
        Dim oBox As VsDataGridViewDateTimeEditingControl = TryCast(DataGridView.EditingControl, VsDataGridViewDateTimeEditingControl)
        ' Duration types are read from the editor's TextBox2 text rather than from formattedValue.
        ' Integer types get the total minutes, so "02:15" gives 135. Every other type uses the
        ' base parse of formattedValue.
        Select Case ValueType.FullName
            Case "System.Int32", "System.Int64", "System.Int"
                Return TimeSpan.Parse(oBox.TextBox2.Text).TotalMinutes
            Case "System.TimeSpan"
                Return TimeSpan.Parse(oBox.TextBox2.Text)
            Case Else
                Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
        End Select
    End Function
End Class
