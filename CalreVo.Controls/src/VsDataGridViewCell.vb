''' <summary>
''' Draws a grid text cell whose background can come from a color value in the bound data, and marks
''' cells taking part in a copy with dashed edges and a corner triangle. It also toggles its value
''' on click, through a list or as a Boolean, and can show a value read from a parent row through a
''' data relation. Paint copies the incoming style, applies the selection colors, lets the owning
''' grid adjust the style through getCellFormat, then replaces the back color when the column asks
''' for automatic coloring. The copy state (Copied, CopyReference, CopyBorderStyle) is set from
''' outside and read by Paint, and clearing Copied also clears CopyReference and asks the grid to
''' repaint. SetValue brackets each write with the grid's Modification_Cellule and
''' Valide_Modification calls, except while a paste is running.
''' </summary>
Public Class VsDataGridViewCell
    Inherits DataGridViewTextBoxCell


    Public Sub New()
        ' Caches the owning column's image list when a column is already known. The ImageList
        ' getter reloads it on every read anyway.
        If OwningColumn IsNot Nothing Then _lstImage = OwningColumn.ListeImage
    End Sub
    Public ReadOnly Property VsDataGridView As VSDataGridView
        Get
            ' While the cell is not in a grid, DataGridView is Nothing and so is this result. When
            ' it is in a grid, CType throws if that grid is not a VSDataGridView.
            Return CType(DataGridView, VSDataGridView)
        End Get
    End Property

#Region "cellule courante"
    Private _lstImage As ImageList
    Public Property ImageList As ImageList
        Get
            ' Whenever the cell has a column, the column's list replaces any value given through
            ' the setter, so the setter only has an effect on a cell that has no column.
            If OwningColumn IsNot Nothing Then _lstImage = OwningColumn.ListeImage
            Return _lstImage
        End Get
        Set(ByVal value As ImageList)
            _lstImage = value
        End Set
    End Property
    Public ReadOnly Property OwningColumn() As VSDataGridViewColumn
        Get
            ' Shadows the base OwningColumn with the project's column type. The cast throws if the
            ' cell sits in a column of another type.
            Return CType(MyBase.OwningColumn, VSDataGridViewColumn)
        End Get
    End Property

    ''' <summary>
    ''' Set to True by the first click after the cell is entered, and reset to False by OnEnter and
    ''' OnLeave.
    ''' </summary>
    Private _blnClicked As Boolean = False
    Public ReadOnly Property Clicked() As Boolean
        Get
            Return _blnClicked
        End Get
    End Property
#End Region

#Region "cellule Copy"
    Private _blnCopied As Boolean = False
    Public Property Copied() As Boolean
        Get
            Return _blnCopied
        End Get

        Set(ByVal value As Boolean)
            _blnCopied = value
            ' Un-marking a cell also drops its reference mark, so a later Copied = True starts
            ' without the corner triangle. Setting True leaves CopyReference as it was.
            If Not value Then
                _blnCopyReference = value
            End If
            If VsDataGridView IsNot Nothing Then
                ' Repaints the cell at once so its dashed edges appear or vanish without waiting
                ' for another repaint.
                VsDataGridView.InvalidateCell(Me)
            End If

        End Set
    End Property
    Private _eTypeCopy As eDataGridViewTypeSelection
    ''' <summary>
    ''' donne le type de la selection(cellule, colonne ou ligne)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Type_Copy() As eDataGridViewTypeSelection
        Get
            Return _eTypeCopy
        End Get
        Set(ByVal value As eDataGridViewTypeSelection)
            _eTypeCopy = value
        End Set
    End Property
    Private _blnCopyReference As Boolean = False
    ''' <summary>
    ''' savoir si cette cellule est color correspond  la cellule de reference
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CopyReference() As Boolean
        Get
            Return _blnCopyReference
        End Get
        Set(ByVal value As Boolean)
            _blnCopyReference = value
        End Set
    End Property
    ''' <summary>
    ''' Bit flags tested with And in Paint. For example, 12 = 4 + 8 draws only the left and bottom
    ''' edges, and 15 draws all four.
    ''' </summary>
    Private _intCopyBorderStyle As Integer
    ''' <summary>
    ''' donne la position du/des bord(s) color(s)
    ''' 1 =>right
    ''' 2 => top
    ''' 4 => left
    ''' 8 => bottom
    ''' on peut avoir joind 2 position
    '''     par exemple 3 signifie: right+top
    ''' <remarks></remarks>
    Public Property CopyBorderStyle() As Integer
        Get
            Return _intCopyBorderStyle
        End Get
        Set(ByVal value As Integer)
            _intCopyBorderStyle = value
        End Set
    End Property

#End Region

    Private _oImageSup As Object = Nothing
    Public Property ImageSup() As Image
        Get
            Return CType(_oImageSup, Image)
        End Get
        Set(ByVal value As Image)
            _oImageSup = value
        End Set
    End Property
    Private _oTextSup As Object = Nothing
    Public Property TextSup() As String
        Get
            Return CStr(_oTextSup)
        End Get

        Set(ByVal value As String)
            _oTextSup = value
        End Set
    End Property

    Public Shadows Property Selected() As Boolean
        Get
            Return MyBase.Selected
        End Get
        Set(ByVal value As Boolean)
            MyBase.Selected = value
        End Set
    End Property


    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, _
     ByVal clipBounds As System.Drawing.Rectangle, _
     ByVal cellBounds As System.Drawing.Rectangle, _
     ByVal rowIndex As Integer, _
     ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
     ByVal value As Object, _
     ByVal formattedValue As Object, _
     ByVal errorText As String, _
     ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
     ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
     ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        ' Works on a copy, so no color change made here reaches the style object the grid passed
        ' in.
        Dim cellStyleCourant As New System.Windows.Forms.DataGridViewCellStyle(cellStyle)
        ' Selection colors are applied before getCellFormat so that the grid's formatting hook can
        ' still override them.
        If Selected Then
            cellStyleCourant.BackColor = VsDataGridView.DefaultCellStyle.SelectionBackColor
            cellStyleCourant.ForeColor = VsDataGridView.DefaultCellStyle.SelectionForeColor
        End If

        VsDataGridView.getCellFormat(Me, Me.ColumnIndex, rowIndex, value, cellStyleCourant, advancedBorderStyle, cellState)

        ' In automatic mode the color value comes either from this cell's own value (Column
        ' reference) or from a named field of the data source, possibly on a parent row reached
        ' through a named relation.
        If OwningColumn.BackgroundColorType = VSDataGridViewBackGroundColorType.Automatique Then
            Dim oValeurCouleur As Object = Nothing
            Dim icolor As Color
            If OwningColumn.BackgroundColorReference = VSDataGridViewBackGroundColorReference.Column Then
                oValeurCouleur = DataGridView.Rows(rowIndex).Cells(ColumnIndex).Value
            Else
                ' Each type test accepts the exact class or a direct subclass only. A data source
                ' of any other type leaves oValeurCouleur as Nothing, so the back color is left
                ' unchanged.
                If VsDataGridView.Datasource.[GetType]() Is GetType(DataView) OrElse VsDataGridView.Datasource.[GetType]().BaseType Is GetType(DataView) Then
                    If CType(VsDataGridView.Datasource, DataView).Table.Columns.Contains(OwningColumn.BackgroundColorFieldReference) Then
                        ' With a relation name, the field is read from the parent of the row at
                        ' position rowIndex in the view. A row without a parent leaves the color
                        ' unset.
                        If OwningColumn.BackGroundColorRelationReference.Trim.Length > 0 Then
                            'dans la table active 
                            Dim odrwParent As DataRow = CType(VsDataGridView.Datasource, DataView).Item(rowIndex).Row.GetParentRow(OwningColumn.BackGroundColorRelationReference)
                            If odrwParent IsNot Nothing Then
                                oValeurCouleur = odrwParent(OwningColumn.BackgroundColorFieldReference)
                            End If
                        Else
                            oValeurCouleur = CType(VsDataGridView.Datasource, DataView).Item(rowIndex).Item(OwningColumn.BackgroundColorFieldReference)
                        End If
                    Else
                        oValeurCouleur = Color.White
                    End If
                ElseIf VsDataGridView.Datasource.[GetType]() Is GetType(DataTable) OrElse VsDataGridView.Datasource.[GetType]().BaseType Is GetType(DataTable) Then
                    If CType(VsDataGridView.Datasource, DataTable).Columns.Contains(OwningColumn.BackgroundColorFieldReference) Then
                        ' DefaultView(rowIndex) follows the sorted or filtered order shown in the
                        ' grid.
                        oValeurCouleur = CType(VsDataGridView.Datasource, DataTable).DefaultView(rowIndex).Item(OwningColumn.BackgroundColorFieldReference)
                    Else
                        oValeurCouleur = Color.White
                    End If
                ElseIf VsDataGridView.Datasource.[GetType]() Is GetType(DataSet) OrElse VsDataGridView.Datasource.[GetType]().BaseType Is GetType(DataSet) Then
                    ' For a DataSet, the table is chosen by the grid's DataMember. The row is
                    ' reached through the grid row's DataBoundItem instead of by position, and the
                    ' named relation must exist among that table's parent relations.
                    If CType(VsDataGridView.Datasource, DataSet).Tables(VsDataGridView.DataMember).Columns.Contains(OwningColumn.BackgroundColorFieldReference) Then
                        If OwningColumn.BackGroundColorRelationReference.Trim.Length > 0 Then
                            If CType(VsDataGridView.Datasource, DataSet).Tables(VsDataGridView.DataMember).ParentRelations(OwningColumn.BackGroundColorRelationReference) IsNot Nothing Then
                                Dim odrwParent As DataRow = CType(VsDataGridView.Rows(rowIndex).DataBoundItem, DataRowView).Row.GetParentRow(OwningColumn.BackGroundColorRelationReference)
                                If odrwParent IsNot Nothing Then
                                    oValeurCouleur = odrwParent(OwningColumn.BackgroundColorFieldReference)
                                End If
                            End If
                        Else
                            oValeurCouleur = CType(VsDataGridView.Rows(rowIndex).DataBoundItem, DataRowView).Item(OwningColumn.BackgroundColorFieldReference)
                        End If
                    Else
                        oValeurCouleur = Color.White
                    End If
                End If
            End If
            If oValeurCouleur IsNot Nothing Then
                ' Integer types and Decimal are read as packed ARGB, and strings as color names.
                ' Any other type, such as DBNull or the Color.White set above, leaves icolor
                ' empty, so the back color is not changed. Int64 or Decimal values outside the
                ' Int32 range make CInt throw.
                Select Case oValeurCouleur.[GetType]
                    Case GetType([Int16]), GetType([Int32]), GetType([Int64]), GetType(Decimal)
                        icolor = Color.FromArgb(CInt(oValeurCouleur))
                    Case GetType(String)
                        icolor = Color.FromName(CStr(oValeurCouleur))
                End Select
                If Not icolor.IsEmpty Then
                    ' A value with no alpha byte would paint transparent. For example, 16711680
                    ' (0x00FF0000) gives A = 0, R = 255, and forcing A to 255 turns it into opaque
                    ' red.
                    If icolor.A = 0 Then
                        icolor = Color.FromArgb(255, icolor)
                    End If
                    cellStyleCourant.BackColor = icolor
                End If
            End If
            oValeurCouleur = Nothing
        End If

        ' The base draws background, text and borders with the adjusted style. The copy marks are
        ' drawn afterwards so they sit on top.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyleCourant, advancedBorderStyle, paintParts)
        If _blnCopied Then
            Dim boxPen As New Pen(Brushes.Blue)
            boxPen.DashStyle = Drawing2D.DashStyle.Dash
            ' Shrinks the rectangle by one pixel on each side, so the dashed lines fall just
            ' inside the cell's edges.
            cellBounds.Inflate(-1, -1)
            If (_intCopyBorderStyle And 1) > 0 Then graphics.DrawLine(boxPen, New Point(cellBounds.Right, cellBounds.Top), New Point(cellBounds.Right, cellBounds.Bottom))
            If (_intCopyBorderStyle And 2) > 0 Then graphics.DrawLine(boxPen, New Point(cellBounds.Right, cellBounds.Top), New Point(cellBounds.Left, cellBounds.Top))
            If (_intCopyBorderStyle And 4) > 0 Then graphics.DrawLine(boxPen, New Point(cellBounds.Left, cellBounds.Top), New Point(cellBounds.Left, cellBounds.Bottom))
            If (_intCopyBorderStyle And 8) > 0 Then graphics.DrawLine(boxPen, New Point(cellBounds.Right, cellBounds.Bottom), New Point(cellBounds.Left, cellBounds.Bottom))
            If _blnCopyReference Then
                Dim path As New System.Drawing.Drawing2D.GraphicsPath()
                Try
                    ' The four points, with the first repeated, close a 5-pixel right triangle in
                    ' the top-right corner that marks the reference cell of the copy.
                    path.AddPolygon(New Point() {New Point(cellBounds.Right - 5, cellBounds.Top), New Point(cellBounds.Right, cellBounds.Top), New Point(cellBounds.Right, cellBounds.Top + 5), New Point(cellBounds.Right - 5, cellBounds.Top)})
                    graphics.FillPath(Brushes.Green, path)
                Finally
                    If path IsNot Nothing Then path.Dispose()
                End Try
            End If
            boxPen.Dispose()
            boxPen = Nothing
        End If
        If cellStyleCourant IsNot Nothing Then cellStyleCourant = Nothing
    End Sub

    ''' <summary>
    ''' Toggles the value. With a list, the value moves to the entry that GetNextIndexList gives
    ''' after the current one, and that entry's Code is converted to the cell's ValueType. For a
    ''' Boolean column, the value is negated. Read-only cells are left alone.
    ''' </summary>
    Public Sub Bascule()
        If [ReadOnly] Then Return
        ' Goes on only if this cell is selected and not being edited, or if the grid uses full-row
        ' selection and its current row exists, is selected and its cell in this column is not
        ' being edited.
        If Not (Selected AndAlso Not IsInEditMode) AndAlso _
            (VsDataGridView.SelectionMode <> DataGridViewSelectionMode.FullRowSelect OrElse _
            VsDataGridView.CurrentRow Is Nothing OrElse _
            Not VsDataGridView.CurrentRow.Selected OrElse _
            VsDataGridView.CurrentRow.Cells(OwningColumn.Index).IsInEditMode) Then Return
        If OwningColumn.Bascule Then
            If OwningColumn.List IsNot Nothing AndAlso OwningColumn.List.Count > 0 Then
                ' RowIndex -1 marks a shared cell instance, so the value is read and written
                ' through the current row's cell in the same column.
                If Me.RowIndex = -1 Then
                    Dim indexCourant As Integer = OwningColumn.FindIndexList(VsDataGridView.CurrentRow.Cells(OwningColumn.Index).Value)
                    indexCourant = OwningColumn.GetNextIndexList(indexCourant)
                    ' Convert.ChangeType throws if the list entry's Code cannot be converted to
                    ' ValueType.
                    VsDataGridView.CurrentRow.Cells(OwningColumn.Index).Value = Convert.ChangeType(OwningColumn.List(indexCourant).Code, ValueType)
                Else
                    Dim indexCourant As Integer = OwningColumn.FindIndexList(Me.Value)
                    indexCourant = OwningColumn.GetNextIndexList(indexCourant)
                    Me.Value = Convert.ChangeType(OwningColumn.List(indexCourant).Code, ValueType)
                End If
            ElseIf OwningColumn.ColumnType = eTextBoxColumnType.Boolean Then
                If Me.RowIndex = -1 Then
                    VsDataGridView.CurrentRow.Cells(OwningColumn.Index).Value = Not VsDataGridView.CurrentRow.Cells(OwningColumn.Index).Value
                Else
                    Me.Value = Not Me.Value
                End If
            End If
        End If
    End Sub

    Private _blnBascule As Boolean = False
    Protected Overrides Sub OnClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' While the grid is suspended, a click does nothing at all, not even the base click
        ' handling.
        If VsDataGridView.Suspended Then Return
        Bascule()
        If Not _blnClicked Then _blnClicked = True
        MyBase.OnClick(e)
    End Sub


    ''' <summary>
    ''' Mono's text cell puts its own text box in the grid in place of the editor the cell asks for
    ''' (EditType); .NET's only sets up an editor that is a TextBox. An editor of the EditType is then
    ''' put back, through the grid's internal setter, before the cells below set it up.
    ''' </summary>
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The replacement editor is built with EditType's parameterless constructor.
        If EditType IsNot Nothing AndAlso DataGridView.EditingControl.GetType() IsNot EditType Then
            GetType(DataGridView).GetProperty("EditingControlInternal", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(DataGridView, Activator.CreateInstance(EditType), Nothing)
        End If
    End Sub

    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object
        ' When the column shows a related value, the text already produced by GetValue is returned
        ' as it is, with no formatting.
        If OwningColumn.RelationActive Then Return value
        Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
    End Function
    Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
        ' A shared row (-1) gives no value instead of reaching the base lookup.
        If rowIndex = -1 Then Return Nothing
        If OwningColumn.RelationActive Then Return f_GetValueRelation(rowIndex)
        Return MyBase.GetValue(rowIndex)
    End Function

    Protected Overrides Sub OnLeave(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        ' Leaving resets the click flag, so the next entry starts with Clicked = False.
        _blnClicked = False
        _blnBascule = False
        MyBase.OnLeave(rowIndex, throughMouseClick)
    End Sub

    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        _blnClicked = False
        MyBase.OnEnter(rowIndex, throughMouseClick)
    End Sub

    ''' <summary>
    ''' Modification_Cellule runs before the base write and Valide_Modification after it, even when
    ''' the base write returns False. During a paste neither one runs.
    ''' </summary>
    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
        If VsDataGridView IsNot Nothing Then
            If Not VsDataGridView.PasteInProgress Then
                VsDataGridView.Modification_Cellule(Me)
            End If
        End If
        Dim blnReturn As Boolean = MyBase.SetValue(rowIndex, value)
        If VsDataGridView IsNot Nothing Then
            If Not VsDataGridView.PasteInProgress Then
                VsDataGridView.Valide_Modification()
            End If
        End If

        Return blnReturn
    End Function
    Public Overrides Property [ReadOnly]() As Boolean
        Get
            ' A read-only row makes every one of its cells read-only, whatever the cell's own flag
            ' says. The setter changes only the cell's own flag.
            If Me.OwningRow.[ReadOnly] Then Return True
            Return MyBase.[ReadOnly]
        End Get
        Set(ByVal value As Boolean)
            MyBase.[ReadOnly] = value
        End Set
    End Property
    ''' <summary>
    ''' Reads ColumnRelationName from the parent row reached through RelationName, using
    ''' DataBoundItem late-bound as a data row view. An unbound row returns Nothing. Any exception,
    ''' such as an unknown relation or a row with no parent, returns the text "Unknow relation"
    ''' instead.
    ''' </summary>
    Private Function f_GetValueRelation(ByVal rowIndex As Integer) As Object
        Dim vreturn As Object = Nothing
        Try
            Dim orow As DataGridViewRow = VsDataGridView.Rows(rowIndex)
            If orow.DataBoundItem IsNot Nothing Then
                vreturn = orow.DataBoundItem.Row.GetParentRow(OwningColumn.RelationName)(OwningColumn.ColumnRelationName)
            End If
            Return vreturn
        Catch
            Return "Unknow relation"
        End Try
    End Function
End Class
