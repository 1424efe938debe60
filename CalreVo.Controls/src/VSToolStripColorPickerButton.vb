' Provides a drop-down button whose menu is a palette of colour swatches built from the Colors
' list. Setting Colors, IsHorizontal, RowCount or ColumnCount changes nothing on screen until
' InitializeColorPicker is called. That method builds a fresh drop-down, lays it out from those
' settings and creates one VSToolStripColorPickerItem per colour. Each swatch's Click goes through
' Item_Click, which raises ColorClick with that swatch's colour.
Imports System.ComponentModel

Public Class VSToolStripColorPickerButton
    Inherits System.Windows.Forms.ToolStripDropDownButton

    Friend WithEvents _DropDownControl As System.Windows.Forms.ToolStripDropDown

        Private _Colors As New List(Of Color)
        Private _IsHorizontal As Boolean = False
        Private _RowCount As Integer = 1
        Private _ColumnCount As Integer = 1

        Public Event ColorClick As VSToolStripColorClickEventHandler

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Colors() As List(Of Color)
            Get
                Return _Colors
            End Get
            Set(ByVal value As List(Of Color))
                _Colors = value
            End Set
        End Property

        <Category("Color Picker")> _
        <Description("L'affichage des items sera horizontal.")> _
        <DefaultValue(False)> _
        Public Property IsHorizontal() As Boolean
            Get
                Return _IsHorizontal
            End Get
            Set(ByVal value As Boolean)
                _IsHorizontal = value
            End Set
        End Property

        <DefaultValue(1), Category("Color Picker"), Description("Nombre de lignes si l'affichage est horizontal.")> _
        Public Property RowCount() As Integer
            Get
                Return _RowCount
            End Get
            Set(ByVal value As Integer)
                _RowCount = value
            End Set
        End Property

        <DefaultValue(1), Category("Color Picker"), Description("Nombre de colonnes si l'affichage est vertical.")> _
        Public Property ColumnCount() As Integer
            Get
                Return _ColumnCount
            End Get
            Set(ByVal value As Integer)
                _ColumnCount = value
            End Set
        End Property


    Public Sub InitializeColorPicker()

        ' Définit la disposition des items sur la palette.
        Dim l_OldDropDown As ToolStripDropDown = _DropDownControl
        ' A new drop-down is built on every call, and the previous one is kept in a local until
        ' the new one is attached, so that it can be released afterwards.
        _DropDownControl = New ToolStripDropDown
        Dim l_TableLayout As TableLayoutSettings
        If _IsHorizontal Then
            ' A count below 2, including zero or a negative value, gives a single overflowing
            ' line; otherwise a table keeps the row count fixed and adds columns as the items need
            ' them.
            If _RowCount < 2 Then
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow
            Else
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.Table
                ' LayoutSettings returns table settings only once LayoutStyle is Table, so this
                ' assignment must come after the line above.
                l_TableLayout = _DropDownControl.LayoutSettings
                l_TableLayout.GrowStyle = TableLayoutPanelGrowStyle.AddColumns
                l_TableLayout.RowCount = _RowCount
            End If
        Else
            If _ColumnCount < 2 Then
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow
            Else
                _DropDownControl.LayoutStyle = ToolStripLayoutStyle.Table
                l_TableLayout = _DropDownControl.LayoutSettings
                l_TableLayout.GrowStyle = TableLayoutPanelGrowStyle.AddRows
                l_TableLayout.ColumnCount = _ColumnCount
            End If
        End If

        ' Créer les items qui composent la palette.
        For Each l_Color As Color In _Colors
            Dim l_item As New VSToolStripColorPickerItem(l_Color)
            ' Duplicate colours give separate swatches, and an empty Colors list gives an empty
            ' palette.
            AddHandler l_item.Click, AddressOf Item_Click
            _DropDownControl.Items.Add(l_item)
        Next

        ' Ajoute la palette comme menu déroulant du ToolStripButton.
        Me.DropDown = _DropDownControl
        ' Libère la palette précédente et ses items.
        If l_OldDropDown IsNot Nothing Then
            l_OldDropDown.Dispose()
        End If
    End Sub

    Private Sub Item_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender is always a swatch here, because this handler is only attached to the items
        ' created in InitializeColorPicker.
        RaiseEvent ColorClick(Me, DirectCast(sender, VSToolStripColorPickerItem).ItemColor)
    End Sub

End Class
