' Draws a header band that spans several column header cells, as one group among those held by a
' VSDatagridViewHeaderGroupCollection. Members are kept in a dictionary keyed by insertion order,
' and the band runs from the leftmost to the rightmost member that is visible and displayed, in a
' fixed strip 30 pixels high starting at y = 1. Paint records the drawn rectangle in
' CurrentBounds, and the next group reads it through the collection's getPrevious so groups never
' overlap. For that to take effect, a group must be painted after the group before it.
' Highlighting is passed to the collection, and changing the label invalidates the members' header
' cells.
Option Strict On
Option Explicit On
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class VSDatagridViewHeaderGroup
    Inherits DataGridViewColumnHeaderCell

    ''' <summary>
    ''' Keys run 0, 1, 2, … in the order AddColumn received the cells; ChangeIndex swaps values
    ''' between keys but never adds or removes any.
    ''' </summary>
    Private _tabColonneHeader As Dictionary(Of Integer, VsDataGridViewColumnHeaderCell) = New Dictionary(Of Integer, VsDataGridViewColumnHeaderCell)
    Private _FirstColumn As VsDataGridViewColumnHeaderCell
    Private _LastColumn As VsDataGridViewColumnHeaderCell
    Private _sSize As Rectangle = Rectangle.Empty
    Private _strNom As String
    Private _strLibelle As String
    Private _blnHighLight As Boolean
    Private _oVsCollection As VSDatagridViewHeaderGroupCollection
    Private _CurrentBounds As Rectangle
    Private _shtnumGroup As Short
    ''' <summary>
    ''' Held as Object so that Nothing can mean no colour chosen, which Paint tests before using it.
    ''' </summary>
    Dim _backColor As Object

    Public Sub New(ByVal p_strNom As String, ByVal p_strLibelle As String)
        MyBase.New()
        Me._strNom = p_strNom
        Me._strLibelle = p_strLibelle
        Me._CurrentBounds = Rectangle.Empty
        Me._backColor = Nothing
    End Sub

    Public Sub Dispose()
        Me._tabColonneHeader.Clear()
        ' Clears the whole collection this group belongs to, not only this group's members, so
        ' VsGroupeCollection must be set first.
        Me._oVsCollection.Clear()
        Me._FirstColumn = Nothing
        Me._LastColumn = Nothing
    End Sub

    Public Property BackColor() As Color
        Get
            ' Converting Nothing to the Color structure yields its default value, Color.Empty,
            ' when no colour has been set.
            Return CType(Me._backColor, Color)
        End Get
        Set(ByVal Value As Color)
            Me._backColor = Value
        End Set
    End Property

    Public Property HighLight() As Boolean
        Get
            Return Me._blnHighLight
        End Get
        Set(ByVal Value As Boolean)
            ' Acts only on an actual change, and only turning it on notifies the collection; this
            ' needs VsGroupeCollection to be set.
            If Me._blnHighLight <> Value Then
                Me._blnHighLight = Value
                If Value = True Then
                    Me._oVsCollection.ChangeHighLightGroup(Me)
                End If
            End If
        End Set
    End Property

    Public Property VsGroupeCollection() As VSDatagridViewHeaderGroupCollection
        Get
            Return Me._oVsCollection
        End Get
        Set(ByVal Value As VSDatagridViewHeaderGroupCollection)
            Me._oVsCollection = Value
        End Set
    End Property

    Public ReadOnly Property CurrentBounds() As Rectangle
        Get
            Return Me._CurrentBounds
        End Get
    End Property

    Public Overloads Property Libelle() As String
        Get
            Return Me._strLibelle
        End Get
        Set(ByVal Value As String)
            Me._strLibelle = Value
            ' Invalidates the members' header cells so the new label is redrawn.
            Me.Invalidate()
        End Set
    End Property

    Public ReadOnly Property Nom() As String
        Get
            Return Me._strNom
        End Get
    End Property

    Public Property NumGroup() As Short
        Get
            Return Me._shtnumGroup
        End Get
        Set(ByVal Value As Short)
            Me._shtnumGroup = Value
        End Set
    End Property

    Public ReadOnly Property ColumnsCount() As Integer
        Get
            Return Me._tabColonneHeader.Count
        End Get
    End Property

    Public Overloads Sub Paint(ByVal graphics As Graphics, _
                    ByVal clipBounds As Rectangle, _
                    ByVal cellBounds As Rectangle, _
                    ByVal cellStyle As DataGridViewCellStyle, _
                    ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle)
        Dim LingrBrush As LinearGradientBrush
        Dim solb As SolidBrush

        ' Si c'est le premier groupe il débute au niveau de la première colonne sinon au niveau de fin du groupe précédent
        Dim intMin As Integer = 0
        Dim head As VsDataGridViewColumnHeaderCell

        Dim group As VSDatagridViewHeaderGroup
        ' getPrevious can return this group itself, so intMin stays 0 for the first group or when
        ' the previous group is not displayed.
        group = Me._oVsCollection.getPrevious(Me)
        If group IsNot Me AndAlso group.Displayed Then
            intMin = group.CurrentBounds.Right
        End If

        Me._FirstColumn = Me.getFirstColumn()
        head = Me.getFirstColumnText
        Me._LastColumn = Me.getLastColumn()

        ' Si la premiere ou la dernière ligne son caché il n'y aura pas d'affichage.
        If Me._FirstColumn IsNot Nothing Then
            ' Starts at the first displayed member but never left of the previous group's right
            ' edge: with the previous group ending at 250 and the first member starting at 240, X
            ' is 250. With no displayed member, the bounds passed in are kept as they are.
            cellBounds.X = Math.Max(Me._FirstColumn.CurrentBounds.Left, intMin)
            cellBounds.Y = 1
            cellBounds.Height = 30
        End If

        If Me._LastColumn IsNot Nothing AndAlso Me._FirstColumn IsNot Nothing Then
            ' Example: X = 250 and the last member's right edge at 420 give a width of 170.
            cellBounds.Width = Me._LastColumn.CurrentBounds.Right - cellBounds.X
        End If

        ' A width of zero or less draws nothing and leaves CurrentBounds at its last painted
        ' value.
        If cellBounds.Width > 0 Then
            Me._CurrentBounds = cellBounds

            ' Colour priority is highlight, then the chosen BackColor, then light grey, each a
            ' vertical gradient to white.
            If Me._blnHighLight Then
                LingrBrush = New LinearGradientBrush(cellBounds, Color.FromArgb(189, 237, 255), Color.White, 90.0!, False)
            ElseIf Me._backColor IsNot Nothing Then
                LingrBrush = New LinearGradientBrush(cellBounds, CType(Me._backColor, Color), Color.White, 90.0!, False)
            Else
                LingrBrush = New LinearGradientBrush(cellBounds, Color.FromArgb(255, 240, 240, 240), Color.White, 90.0!, False)
            End If
            graphics.FillRectangle(LingrBrush, cellBounds)

            If Me._oVsCollection.Scrolling Then

            End If
            graphics.DrawRectangle(Pens.Gray, cellBounds)

            ' When the first member is partly scrolled off to the left, the label moves to the
            ' first member that getFirstColumnText accepts, so it is not drawn under the hidden
            ' part.
            If head IsNot Nothing AndAlso head IsNot Me._FirstColumn Then
                cellBounds.X = head.CurrentBounds.X
            End If

            solb = New SolidBrush(cellStyle.ForeColor)
            ' The text sits 3 pixels right of the band's left edge, at a height of one third of
            ' the band (10 for a height of 30).
            graphics.DrawString(Me._strLibelle, cellStyle.Font, solb, New Point(cellBounds.Left + 3, CInt(cellBounds.Height / 3)))

            solb.Dispose()
            LingrBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shared helper that fills a 30-pixel strip starting at y = 1, shifted one pixel right, with a
    ''' gradient from the cell style's back colour to white, for a header area that has no group.
    ''' </summary>
    Overloads Shared Sub Paint_Blank_Header(ByVal graphics As Graphics, _
                    ByVal clipBounds As Rectangle, _
                    ByVal cellBounds As Rectangle, _
                    ByVal cellStyle As DataGridViewCellStyle, _
                    ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle)


        cellBounds.X = cellBounds.Left + 1
        cellBounds.Y = 1
        cellBounds.Height = 30
        cellBounds.Width = cellBounds.Width
        ' -- ajout de la gestion des couleurs 
        Dim LingrBrush As LinearGradientBrush = New LinearGradientBrush(cellBounds, cellStyle.BackColor, Color.White, 90.0!, False)
        graphics.FillRectangle(LingrBrush, cellBounds)

        LingrBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Height is always 30; width is the larger of the label's text width and the summed widths of
    ''' visible members' columns. For example, members 80 and 60 wide with a 100-pixel label give
    ''' 140.
    ''' </summary>
    Public Overloads Function GetPreferredSize(ByVal graphics As Graphics, _
                   ByVal cellStyle As DataGridViewCellStyle, _
                   ByVal rowIndex As Integer, _
                   ByVal constraintSize As Size) As Size
        Dim oSize As Size
        Dim intTextWidth As Integer
        Dim header As VsDataGridViewColumnHeaderCell

        oSize.Height = 30

        ' A group with no members asks for no space at all.
        If Me._tabColonneHeader.Count = 0 Then Return Size.Empty

        intTextWidth = DataGridViewCell.MeasureTextWidth(graphics, _
                                                         Me._strLibelle, _
                                                         cellStyle.Font, _
                                                         30, _
                                                         TextFormatFlags.Default)
        For Each header In Me._tabColonneHeader.Values
            If header.Visible Then
                oSize.Width = oSize.Width + header.OwningColumn.Width
            End If
        Next

        oSize.Width = Math.Max(intTextWidth, oSize.Width)

        Return oSize

    End Function

    Protected Overrides Function GetContentBounds(ByVal graphics As Graphics, ByVal cellStyle As DataGridViewCellStyle, ByVal rowIndex As Integer) As Rectangle
        GetContentBounds = MyBase.GetContentBounds(graphics, cellStyle, rowIndex)
        ' Keeps the content height in line with the 30-pixel band that Paint draws.
        GetContentBounds.Height = 30
    End Function

    Public Sub Invalidate()
        Dim colonne As VsDataGridViewColumnHeaderCell
        For Each colonne In Me._tabColonneHeader.Values
            ' Members whose column is not yet in a grid are skipped, since there is no grid to
            ' invalidate.
            If colonne.VSDataGridView IsNot Nothing Then
                colonne.VSDataGridView.InvalidateCell(colonne.OwningColumn.HeaderCell)
            End If
        Next
    End Sub

    Public Function AddColumn(ByRef p_Column As VsDataGridViewColumnHeaderCell) As Integer

        ' Using the current count as the key keeps keys contiguous; the same cell can be added
        ' twice under two keys.
        Me._tabColonneHeader.Add(Me._tabColonneHeader.Count, p_Column)
        Me._sSize.Width = p_Column.Size.Width()
        Me._FirstColumn = Me.getFirstColumn()
        Me._LastColumn = Me.getLastColumn()
        ' Returns the count after adding, so the first member added returns 1.
        Return Me._tabColonneHeader.Count

    End Function

    Public Function getColumn(ByVal p_shtNum As Short) As VsDataGridViewColumnHeaderCell

        ' Looks up by insertion key, not display index; a key that was never added throws
        ' KeyNotFoundException.
        Return Me._tabColonneHeader.Item(p_shtNum)

    End Function

    ''' <summary>
    ''' Lowest DisplayIndex among members that are visible, displayed and attached to a grid.
    ''' Returns Nothing when there is none.
    ''' On Mono a header cell has no OwningColumn until its column is in a grid, so such members
    ''' are passed over, as .NET passes them over for not being displayed.
    ''' </summary>
    Public Function getFirstColumn() As VsDataGridViewColumnHeaderCell
        Dim header As VsDataGridViewColumnHeaderCell
        Dim intMini As Integer = Integer.MaxValue
        getFirstColumn = Nothing

        For Each header In Me._tabColonneHeader.Values
            If header.OwningColumn IsNot Nothing AndAlso header.OwningColumn.Visible AndAlso header.OwningColumn.Displayed Then
                If header.OwningColumn.DisplayIndex < intMini Then
                    If header.OwningColumn.DataGridView IsNot Nothing Then
                        intMini = header.OwningColumn.DisplayIndex
                        getFirstColumn = header
                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Same search as getFirstColumn, except that it skips a member that is the grid's first
    ''' displayed scrolling column while part of its width is scrolled out of view, unless it is the
    ''' group's only member.
    ''' </summary>
    Public Function getFirstColumnText() As VsDataGridViewColumnHeaderCell
        Dim header As VsDataGridViewColumnHeaderCell
        Dim intMini As Integer = Integer.MaxValue
        getFirstColumnText = Nothing

        For Each header In Me._tabColonneHeader.Values
            If header.OwningColumn IsNot Nothing AndAlso header.OwningColumn.Visible AndAlso header.OwningColumn.Displayed Then
                If header.OwningColumn.DisplayIndex < intMini Then
                    If header.OwningColumn.DataGridView IsNot Nothing Then
                        If header.OwningColumn.DataGridView.FirstDisplayedScrollingColumnIndex <> header.ColumnIndex OrElse _
                           header.OwningColumn.DataGridView.FirstDisplayedScrollingColumnHiddenWidth = 0 OrElse _
                           Me._tabColonneHeader.Count <= 1 Then

                            intMini = header.OwningColumn.DisplayIndex
                            getFirstColumnText = header

                        End If

                    End If
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Highest DisplayIndex among visible, displayed members that have an owning column; Nothing
    ''' when there is none.
    ''' </summary>
    Public Function getLastColumn() As VsDataGridViewColumnHeaderCell
        Dim header As VsDataGridViewColumnHeaderCell
        Dim intMaxi As Integer = Integer.MinValue
        getLastColumn = Nothing

        For Each header In Me._tabColonneHeader.Values
            If header.OwningColumn IsNot Nothing AndAlso header.OwningColumn.Visible AndAlso header.OwningColumn.Displayed Then
                If header.OwningColumn.DisplayIndex > intMaxi Then
                    intMaxi = header.OwningColumn.DisplayIndex
                    getLastColumn = header
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' Swaps p_head's dictionary slot with the last member found whose DisplayIndex equals
    ''' p_head's. When p_head is the only member with that index, the swap is with itself and
    ''' nothing changes. Every member needs an owning column, because the inner loop reads its
    ''' DisplayIndex.
    ''' </summary>
    Public Sub ChangeIndex(ByVal p_head As VsDataGridViewColumnHeaderCell)

        Dim colonne As VsDataGridViewColumnHeaderCell
        Dim update As VsDataGridViewColumnHeaderCell = Nothing
        Dim intIndexUpdate As Integer
        Dim intIndex As Integer = -1
        intIndexUpdate = -1
        If p_head.Groupe Is Nothing Then
            p_head.Groupe = Me
        End If
        For Each intKey As Integer In Me._tabColonneHeader.Keys
            colonne = Me._tabColonneHeader.Item(intKey)
            If colonne Is p_head Then
                intIndex = intKey
                For Each intKeyTmp As Integer In Me._tabColonneHeader.Keys
                    Dim header As VsDataGridViewColumnHeaderCell
                    header = Me._tabColonneHeader.Item(intKeyTmp)
                    ' p_head matches itself here, so intIndexUpdate always ends at least at
                    ' p_head's own key when p_head is a member.
                    If header.OwningColumn.DisplayIndex = p_head.OwningColumn.DisplayIndex Then
                        intIndexUpdate = intKeyTmp

                    End If

                Next
                If intIndexUpdate <> -1 Then
                    update = Me._tabColonneHeader.Item(intIndexUpdate)
                End If

            End If
        Next

        ' The swap runs after both loops because changing the dictionary while enumerating its
        ' keys would throw. If p_head is not a member, intIndex stays -1 and nothing moves.
        If intIndex <> -1 AndAlso update IsNot Nothing Then
            Me._tabColonneHeader(intIndexUpdate) = p_head
            Me._tabColonneHeader(intIndex) = update
        End If

    End Sub

End Class
