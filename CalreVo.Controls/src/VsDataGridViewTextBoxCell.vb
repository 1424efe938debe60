' A text box cell and its column for VSDataGridView: the cell picks an editing data type and a
' display format from the column's value type, and the column accepts only this cell type as its
' template. Editing goes through InitializeEditingControl, which loads the current value into a
' VsDataGridViewTextBoxEditingControl. Display goes through GetFormattedValue, which builds
' decimal formats from the column's unit and digit settings.
Imports System.Windows.Forms

Public Class VsDataGridViewTextBoxCell
    Inherits VsDataGridViewCell

    Public Sub New()
        MyBase.New()

        ' The format stays empty until editing begins; InitializeEditingControl then sets it per
        ' value type.
        Me.Style.Format = ""
    End Sub

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, _
            ByVal initialFormattedValue As Object, _
            ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Set the value of the editing control to the current cell value.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, _
            dataGridViewCellStyle)

        ' EditType names this control type, so the grid's editing control is expected to be one;
        ' TryCast gives Nothing otherwise.
        Dim ctl As VsDataGridViewTextBoxEditingControl = _
            TryCast(DataGridView.EditingControl, VsDataGridViewTextBoxEditingControl)

        ' Byte, Integer and Single edit as integers, Decimal as a decimal with two places,
        ' TimeSpan as minutes shown as hours:minutes, and any other type as free text.
        Select Case ValueType
            Case GetType(Byte), GetType(Integer), GetType(Single)
                ctl.BoxDataType = eTextBoxDataType.Integer
                Me.Style.Format = "G"
            Case GetType(Decimal)
                ctl.BoxDataType = eTextBoxDataType.Decimal
                Me.Style.Format = "#0.00"
            Case GetType(TimeSpan)
                ctl.BoxDataType = eTextBoxDataType.MinTimeSpan
                Me.Style.Format = "hh':'mm"
            Case Else
                ctl.BoxDataType = eTextBoxDataType.String
        End Select

        ' A DBNull value loads an empty box.
        If Not (IsDBNull(Value)) Then
            ctl.BoxText = CType(Value, String)
        Else
            ctl.BoxText = [String].Empty
        End If
        ' The box spans the column's width, starting at the control's left edge.
        ctl.BoxWidth = OwningColumn.Width  ' MAJ 03/06/2013
        ' MAJ 14/06/2013
        ctl.BoxLeft = 0
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return GetType(VsDataGridViewTextBoxEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Without an owning column, for example on a template cell, the cell reports String.
            If Me.OwningColumn Is Nothing Then
                Return GetType(String)
            Else
                Return OwningColumn.ValueType
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' New rows start with an empty string, which GetFormattedValue shows as 0 in decimal
            ' columns.
            Return [String].Empty
        End Get
    End Property

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        Dim col As VSDataGridViewColumn
        Dim FormatString As String
        Dim decimalValue As Decimal

        Select Case (Me.ValueType)
            Case GetType(Byte), GetType(Integer), GetType(Single)
                ' Numbers show as plain text: the template's "D" or "hh':'mm" does not fit every number type.
                Return Convert.ToString(value)
            Case GetType(Decimal)

                ' gestion du format
                FormatString = String.Empty
                ' Decimal format from column settings: with thousands and 2 digits, "#,0." padded
                ' to 6 gives "#,0.00"; without thousands, "0." padded to 4 gives "0.00". Units are
                ' added in quotes so they print literally.
                col = Me.OwningColumn
                If (col.ThousandsVisible) Then
                    FormatString = "#,0.".PadRight(col.DecimalDigits + 4, "0")
                Else
                    FormatString = "0.".PadRight(col.DecimalDigits + 2, "0")
                End If

                If col.LeftUnit.Length > 0 Then FormatString = """" & col.LeftUnit & """ " & FormatString
                If col.RightUnit.Length > 0 Then FormatString &= " """ & col.RightUnit & """"

                ' DBNull and empty string are formatted as 0.
                decimalValue = CType(IIf(IsDbNull(value) OrElse String.Empty.Equals(value), 0, value), Decimal)
                Return decimalValue.ToString(FormatString)

            Case GetType(TimeSpan)
                ' TimeSpan sets the format and falls through to String.Format below, so 1h05 shows
                ' as "01:05" and DBNull as an empty string.
                Me.Style.Format = "hh':'mm"
            Case Else
                Return value
        End Select

        If IsDbNull(value) Then
            Return String.Format("", Me.Style.Format)
        Else
            Return [String].Format("{0:" & Me.Style.Format & "}", _
                value)
        End If
    End Function
End Class

Public Class VsDataGridViewTextBoxColumn
    Inherits VSDataGridViewColumn

    ' The main constructor gives the column its cell template, header cell and defaults.
    Public Sub New()
        MyBase.New(New VsDataGridViewTextBoxCell())
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell

        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)

            ' Ensure that the cell used for the template is a VsDataGridViewTextBoxCell.
            If Not (value Is Nothing) AndAlso _
                    Not GetType(VsDataGridViewTextBoxCell).IsAssignableFrom(value.GetType()) Then
                Throw New InvalidCastException("VsDataGridViewTextBoxCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class
