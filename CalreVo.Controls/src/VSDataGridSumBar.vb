' Shows a totals strip directly under a VSDataGrid. It holds one read-only VSTextBox per column
' style of the grid's first table style, placed under each VSDataGridTextBoxColumn, and Calculate
' fills each box with the SUM of that column's mapped data. Assigning DataGrid positions the bar
' and builds the boxes through f_Init_Boxes and f_Add_Box. It also subscribes to the grid's Resize
' and ColumnMoved events and to each text column's LocationChanged and WidthChanged events. Those
' handlers keep the _TextBox array index-aligned with GridColumnStyles and recompute each box's
' Left and Width from the column widths. Within this code only a column move calls Calculate, and
' Refresh rebuilds the boxes with "0".
Partial Public Class VSDataGridSumBar

    Private Const _ct_Indicateur_erreur As String = " (?)"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InitializeProperties()
    End Sub

    Private Sub InitializeProperties()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        ' 23 pixels is the same fixed height that f_OnDatagridResize and f_OnColumnWidthChanged
        ' force back on every grid resize.
        MyBase.Height = 23
        ' Starts as an empty array, so GetUpperBound(0) is -1 and every loop and indexer here does
        ' nothing until a grid with columns is assigned.
        _TextBox = New VSTextBox() {}
        _SyntaxError = False
        _SumBackColor = Drawing.Color.LemonChiffon
        _SumForeColor = Drawing.Color.Black
    End Sub

    '
    ' DataGrid
    '
    Private _DataGrid As VSDataGrid
    <System.ComponentModel.DefaultValueAttribute(GetType(VSDataGrid), Nothing)> _
    Public Property [DataGrid]() As VSDataGrid
        Get
            Return _DataGrid
        End Get

        Set(ByVal Value As VSDataGrid)
            ' The old grid is unhooked first so that it can no longer move or resize this bar.
            ' Only the first table style's columns were hooked, so only they are unhooked.
            If _DataGrid IsNot Nothing Then
                RemoveHandler _DataGrid.Resize, AddressOf f_OnDatagridResize
                RemoveHandler _DataGrid.ColumnMoved, AddressOf f_OnDataGridColumnMoved
                If _DataGrid.TableStyles.Count > 0 Then
                    For Each l_Col As DataGridColumnStyle In _DataGrid.TableStyles(0).GridColumnStyles
                        RemoveHandler l_Col.WidthChanged, AddressOf f_OnColumnWidthChanged
                        If TypeOf l_Col Is VSDataGridTextBoxColumn Then RemoveHandler CType(l_Col, VSDataGridTextBoxColumn).LocationChanged, AddressOf f_OnColumnLocationChanged
                    Next
                End If
            End If
            _DataGrid = Value
            ' Nothing disposes every box. A grid triggers positioning and a rebuild, and boxes are
            ' created only if its first table style has columns.
            If Value Is Nothing Then
                f_Clear()
            Else
                f_Init_Datagrid()
            End If

        End Set
    End Property

    '
    ' Proprietes de la collection de boxes
    '
    Private _TextBox() As VSTextBox
    Default Public ReadOnly Property SumText(ByVal Index As Integer) As String
        Get
            ' Out-of-range indexes and the Nothing slots left for non-text columns return an empty
            ' string instead of throwing.
            If Index >= 0 And Index <= _TextBox.GetUpperBound(0) AndAlso _TextBox(Index) IsNot Nothing Then
                Return _TextBox(Index).BoxText
            Else
                Return ""
            End If
        End Get
    End Property

    Public Sub SetSumText(ByVal index As Integer, ByVal Text As String)
        If index >= 0 And index <= _TextBox.GetUpperBound(0) AndAlso _TextBox(index) IsNot Nothing Then
            _SuspendUpdate = True
            _TextBox(index).BoxText = Text
            _SuspendUpdate = False
        End If
    End Sub

    '
    ' Souligner toute erreur
    '
    Private _SyntaxError As Boolean


    '
    ' Couleur de fond du control
    '
    Private _SumBackColor As Drawing.Color
    ''' <summary>
    ''' The colours are copied into a box only in f_Add_Box, so a new value shows only after the
    ''' boxes are rebuilt, for example by Refresh or by reassigning DataGrid.
    ''' </summary>
    <System.ComponentModel.DefaultValueAttribute(GetType(Drawing.Color), "LemonChiffon")> _
    Public Property SumBackColor() As System.Drawing.Color
        Get
            Return _SumBackColor

        End Get

        Set(ByVal Value As System.Drawing.Color)
            _SumBackColor = Value
        End Set
    End Property

    Private _SumForeColor As Drawing.Color
    <System.ComponentModel.DefaultValueAttribute(GetType(Drawing.Color), "Black")> _
    Public Property SumForeColor() As System.Drawing.Color
        Get
            Return _SumForeColor

        End Get

        Set(ByVal Value As System.Drawing.Color)
            _SumForeColor = Value
        End Set
    End Property
    Private _SuspendUpdate As Boolean = False

    '-----------------------------------------------------------------
    ' But : supprimer du controle l'ensemble des Boxes
    '-----------------------------------------------------------------
    Private Sub f_Clear()
        '
        ' suppression des textbox du control
        '
        Dim I As Integer
        ' Each box is removed from Controls and disposed before its slot is cleared, so rebuilding
        ' does not leave orphan child controls behind.
        For I = 0 To _TextBox.GetUpperBound(0)
            Me.Controls.Remove(_TextBox(I))
            If _TextBox(I) IsNot Nothing Then _TextBox(I).Dispose()
            _TextBox(I) = Nothing
        Next

        ' Resetting to an empty array keeps the "upper bound -1 means no boxes" rule used by
        ' SumText, SetSumText and Calculate.
        _TextBox = New VSTextBox() {}

    End Sub

    '-----------------------------------------------------------------
    ' But : tester s'il existe des colonnes
    '-----------------------------------------------------------------
    Private Function f_Existe_colonne() As Boolean
        If _DataGrid Is Nothing Then Return False
        If _DataGrid.TableStyles.Count = 0 Then Return False
        ' Only TableStyles(0) is ever used, so any other table style gets no sum boxes.
        Return _DataGrid.TableStyles(0).GridColumnStyles.Count > 0
    End Function

    '-----------------------------------------------------------------
    ' But : associer Texbox et colonnes d'un datagrid
    '-----------------------------------------------------------------
    Private Sub f_Init_Datagrid()
        '
        ' But : suivre le control pour ce position / dimension
        '
        f_OnDatagridResize(Me, New System.EventArgs)
        ' The bar is positioned under the grid even when the grid has no columns, and then it is
        ' emptied.
        f_Clear()

        If Not f_Existe_colonne() Then Exit Sub
        f_Init_Boxes()
    End Sub

    '-----------------------------------------------------------------
    ' But : Supprimer/Creer la collections de boxes associes au datagrid
    '-----------------------------------------------------------------
    Private Sub f_Init_Boxes()
        Dim ord As Integer = 0
        Dim C As DataGridColumnStyle
        Dim current As VSDataGridTextBoxColumn
        Dim large As Integer

        ' supprimer les textes de la collection
        f_Clear()

        If Not f_Existe_colonne() Then Exit Sub

        With _DataGrid.TableStyles(0)

            ' redimensionner le tableau
            ReDim _TextBox(.GridColumnStyles.Count - 1)
            ' recalculer le placement de toutes les colonnes
            large = 0

            ' The array has one slot per column style, so index ord always matches the column
            ' index that the move and location handlers receive. Slots of columns that are not
            ' VSDataGridTextBoxColumn stay Nothing.
            For ord = 0 To .GridColumnStyles.Count - 1

                C = .GridColumnStyles(ord)

                If TypeOf (C) Is VSDataGridTextBoxColumn Then
                    current = CType(C, VSDataGridTextBoxColumn)
                    f_Add_Box(ord, current, large)
                End If


                ' Every column's width is added, boxed or not, so later boxes line up. For
                ' example, with widths 50 and 80 the second column's box gets Left 52.
                large = large + C.Width
            Next
        End With


        '
        ' Supprimer
        '
        RemoveHandler _DataGrid.Resize, AddressOf f_OnDatagridResize
        ' Removing a handler before adding it keeps one subscription, because a second AddHandler
        ' would make each event run the handler twice.
        RemoveHandler _DataGrid.ColumnMoved, AddressOf f_OnDataGridColumnMoved

        '
        ' Ajouter
        '
        AddHandler _DataGrid.Resize, AddressOf f_OnDatagridResize
        AddHandler _DataGrid.ColumnMoved, AddressOf f_OnDataGridColumnMoved

    End Sub

    '-----------------------------------------------------------------
    ' But : Creer une nouveaux element de la collections
    '-----------------------------------------------------------------
    Private Sub f_Add_Box(ByVal p_idx As Integer, ByVal p_Column As VSDataGridTextBoxColumn, ByVal p_left As Integer)

        _TextBox(p_idx) = New VSTextBox
        With _TextBox(p_idx)

            ' A column without SumVisible gets an empty Tag, which makes Calculate skip it while
            ' its hidden box still holds its slot.
            .Tag = IIf(p_Column.SumVisible, p_Column.MappingName, "")
            .Visible = p_Column.SumVisible
            ' The 2-pixel offset and the width reduced by 1 keep a small gap between neighbouring
            ' boxes. The location and width handlers apply the same rule.
            .Left = p_left + 2
            .Top = 2

            .Width = p_Column.Width - 1
            .BoxWidth = .Width
            .Height = Me.Height
            .BoxRoBackColor = _SumBackColor
            .BoxRoForeColor = _SumForeColor
            .ReadOnly = True


            '
            '  utilise le format du datagrid
            '
            If p_Column.SumLeftText.Length > 0 Then
                ' Sum-specific unit text wins, and the column's own display units are the
                ' fallback.
                .LeftUnit = p_Column.SumLeftText
            Else
                .LeftUnit = p_Column.LeftUnit
            End If


            If p_Column.SumRightText.Length > 0 Then
                .RightUnit = p_Column.SumRightText
            Else
                .RightUnit = p_Column.RightUnit
            End If


            .DecimalDigits = p_Column.DecimalDigits

            .ThousandsVisible = p_Column.ThousandsVisible
            .ZeroValue = eTextBoxZero.ZeroYes
            ' Integer and MinTimeSpan columns keep their type, and every other column type is
            ' totalled as Decimal.
            Select Case p_Column.ColumnType
                Case eTextBoxColumnType.Integer
                    .BoxDataType = eTextBoxDataType.Integer
                Case eTextBoxColumnType.MinTimeSpan : .BoxDataType = eTextBoxDataType.MinTimeSpan
                Case Else
                    .BoxDataType = eTextBoxDataType.Decimal

            End Select

            ' StringAlignment Near, and any other value, falls to left alignment.
            Select Case p_Column.TextAlignment
                Case StringAlignment.Center
                    .TextAlign = HorizontalAlignment.Center
                Case StringAlignment.Far
                    .TextAlign = HorizontalAlignment.Right

                Case Else
                    .TextAlign = HorizontalAlignment.Left
            End Select

            ' A fresh box shows "0" until Calculate sets a real total.
            .BoxText = "0"

        End With

        Me.Controls.Add(_TextBox(p_idx))

        '
        ' Supprimer
        '
        RemoveHandler p_Column.LocationChanged, AddressOf f_OnColumnLocationChanged
        ' Boxes are recreated on every rebuild, but the column keeps its handlers, so the old ones
        ' are removed first to avoid duplicates.
        RemoveHandler p_Column.WidthChanged, AddressOf f_OnColumnWidthChanged

        '
        ' Ajouter
        '
        AddHandler p_Column.LocationChanged, AddressOf f_OnColumnLocationChanged
        AddHandler p_Column.WidthChanged, AddressOf f_OnColumnWidthChanged

    End Sub

    Public Overrides Sub Refresh()
        MyBase.Refresh()
        ' Mono refreshes a control whose Enabled changes (a modal window disables its owner): the totals stay.
        If _EnabledChanging Then Exit Sub
        ' Rebuilding resets every box to "0", so any computed totals are lost until Calculate runs
        ' again.
        f_Init_Boxes()
    End Sub

    Private _EnabledChanging As Boolean
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        ' The flag is cleared in Finally so that a throwing base handler cannot leave Refresh
        ' permanently skipping the rebuild.
        _EnabledChanging = True
        Try
            MyBase.OnEnabledChanged(e)
        Finally
            _EnabledChanging = False
        End Try
    End Sub

    Public Sub Calculate()
        Dim table_cible As DataTable
        Dim exp As String
        Dim filtre As String
        Dim dv As DataView
        Dim idx As Integer

        ' La source doit etre de type datasource ou dataview
        Dim current_table As String = ""
        filtre = ""

        If Not f_Existe_colonne() Then Exit Sub

        ' For a DataView, its RowFilter is passed to Compute so the totals cover only the rows the
        ' view shows.
        If TypeOf (_DataGrid.DataSource) Is DataView Then
            dv = CType(_DataGrid.DataSource, DataView)
            table_cible = dv.Table
            filtre = dv.RowFilter
        ElseIf TypeOf (_DataGrid.DataSource) Is DataTable Then
            table_cible = CType(_DataGrid.DataSource, DataTable)
            filtre = ""
        ElseIf TypeOf (_DataGrid.DataSource) Is DataSet Then
            current_table = _DataGrid.GetCurrentTableName()
            ' With a DataSet and no current table name there is nothing to total, so every box
            ' keeps its old text.
            If current_table.Length <= 0 Then Exit Sub
            table_cible = CType(_DataGrid.DataSource, DataSet).Tables(current_table)
            filtre = ""
        Else
            ' Any other source, including no source, leaves the boxes unchanged.
            Exit Sub
        End If


        For idx = 0 To _TextBox.GetUpperBound(0)

            If _TextBox(idx) IsNot Nothing AndAlso Not String.IsNullOrEmpty(_TextBox(idx).Tag) Then
                ' The brackets let mapping names that contain spaces or symbols work in the
                ' Compute expression.
                exp = "SUM([" & _TextBox(idx).Tag & "])"

                Dim value As Object = table_cible.Compute(exp, filtre)

                ' Compute returns DBNull when no row passes the filter. The box then shows 0
                ' instead of staying blank.
                If IsDBNull(value) Then
                    ' clear value
                    _TextBox(idx).SetValue(0)
                Else
                    _TextBox(idx).SetValue(value)
                End If

                _TextBox(idx).Refresh()
                ' appliquer le format si compute retourne un resultat
            End If

        Next
    End Sub

    Private Sub f_OnDatagridResize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Width and Left follow the grid, and Top is the grid's bottom edge. This dereferences
        ' _DataGrid, so it is only meaningful while a grid is assigned.
        MyBase.Width = _DataGrid.Width
        MyBase.Height = 23
        MyBase.Top = _DataGrid.Top + _DataGrid.Height
        MyBase.Left = _DataGrid.Left
    End Sub

    Public Sub f_OnDataGridColumnMoved(ByVal Sender As Object, ByVal e As VSGridColumnMovedEventArgs)
        Dim buf() As VSTextBox
        Dim idx As Integer = -1

        If Not f_Existe_colonne() Then Exit Sub

        With _DataGrid.TableStyles(0)
            ReDim buf(.GridColumnStyles.Count - 1)

            ' Rebuilds the array in the grid's new order. With boxes A B C D, ColumnIndex 3 and
            ' NewIndex 1 give A D B C. ColumnIndex 0 and NewIndex 2 give B C A D. This relies on
            ' the array length equalling the column count.
            For I As Integer = 0 To _TextBox.GetUpperBound(0)

                ' insertion de la box associee avant
                If I = e.NewIndex AndAlso e.NewIndex < e.ColumnIndex Then
                    idx = idx + 1
                    buf(idx) = _TextBox(e.ColumnIndex)
                End If

                ' insertion de la box courante
                If I <> e.ColumnIndex Then
                    idx = idx + 1
                    buf(idx) = _TextBox(I)
                End If

                ' insertion de la box associee apres
                If I = e.NewIndex AndAlso e.ColumnIndex < e.NewIndex Then
                    idx = idx + 1
                    buf(idx) = _TextBox(e.ColumnIndex)
                End If

            Next I

            _TextBox = buf
            ' Moved boxes still have their old Left values, so a full relayout runs, followed by a
            ' fresh total.
            f_OnColumnWidthChanged(Me, New System.EventArgs())
            Calculate()
        End With
    End Sub

    Public Sub f_OnColumnLocationChanged(ByVal Sender As Object, ByVal e As VSGridColumnMovedEventArgs)
        Dim C As DataGridColumnStyle
        Dim I As Integer
        Dim pos As Integer
        If Not f_Existe_colonne() Then Exit Sub

        With _DataGrid.TableStyles(0)
            ' recalculer le placement de la colonne qui a changee 
            With _TextBox(e.ColumnIndex)
                ' Sender is the column that moved, read late-bound for its Width. Only
                ' VSDataGridTextBoxColumn raises this event, so its slot holds a box.
                .Left = e.Left + 2
                .Width = Sender.Width - 1
                .BoxWidth = .Width
            End With

            ' Aller chercher les boxes dans les colonnes à gauche
            pos = e.Left

            ' Walks left, subtracting each width before placing the box. For example, if e.Left is
            ' 100 and the columns to the left have widths 60 and 40, their boxes land at Left 42
            ' and 2.
            For I = e.ColumnIndex - 1 To 0 Step -1
                C = .GridColumnStyles(I)
                pos = pos - C.Width

                If TypeOf (C) Is VSDataGridTextBoxColumn Then
                    With _TextBox(I)
                        .Left = pos + 2
                        .Width = C.Width - 1
                        .BoxWidth = .Width
                    End With
                End If
            Next I


            ' Aller chercher les boxes dans les colonnes à droite

            pos = e.Left + Sender.Width
            ' Walking right, pos starts at the moved column's right edge, and each box is placed
            ' before its width is added. Non-text columns still advance pos.
            For I = e.ColumnIndex + 1 To .GridColumnStyles.Count - 1
                C = .GridColumnStyles(I)
                If TypeOf (C) Is VSDataGridTextBoxColumn Then
                    With _TextBox(I)
                        .Left = pos + 2
                        .Width = C.Width - 1
                        .BoxWidth = .Width
                    End With
                End If
                pos = pos + C.Width
            Next

        End With
    End Sub
    '
    ' Le datagrid est responsable du dimensionnement
    '
    Public Sub f_OnColumnWidthChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim C As DataGridColumnStyle
        Dim I As Integer
        Dim pos As Integer

        MyBase.Width = _DataGrid.Width
        MyBase.Height = 23
        MyBase.Top = _DataGrid.Top + _DataGrid.Height
        MyBase.Left = _DataGrid.Left

        If Not f_Existe_colonne() Then Exit Sub

        With _DataGrid.TableStyles(0)

            ' The start is the Left of the first VSDataGridTextBoxColumn less the widths before it.
            pos = 0
            ' Finds where column 0 starts: the widths of the non-text columns before the first
            ' text column are subtracted from that column's Left. For example, a 30-wide plain
            ' column followed by a text column at Left 80 gives a start of 50.
            For I = 0 To .GridColumnStyles.Count - 1
                C = .GridColumnStyles(I)
                If TypeOf (C) Is VSDataGridTextBoxColumn Then
                    pos = CType(C, VSDataGridTextBoxColumn).Left - pos
                    Exit For
                End If
                pos = pos + C.Width
            Next

            ' Places every text column's box from that start by accumulating all column widths. If
            ' there is no text column, no box is touched.
            For I = 0 To .GridColumnStyles.Count - 1

                C = .GridColumnStyles(I)
                If TypeOf (C) Is VSDataGridTextBoxColumn Then
                    _TextBox(I).Width = C.Width - 1
                    _TextBox(I).BoxWidth = _TextBox(I).Width
                    _TextBox(I).Left = pos + 2
                    _TextBox(I).Height = Me.Height
                End If

                pos = pos + C.Width
            Next

        End With


    End Sub


End Class
