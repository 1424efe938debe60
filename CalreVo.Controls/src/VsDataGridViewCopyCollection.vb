' Records a copy of grid cells. Each copied cell is stored with its value and its column and row
' offset from an origin cell, and the collection also marks which edges of the copied block each
' cell should show. Point_Origine must set the origin before cells are added through the cell
' overload of Add, which refuses cells while the origin is -1. That overload also fills a
' row-then-column map of copied cells, which TestContigusAdd reads to clear CopyBorderStyle flags
' on edges shared by neighbouring copied cells. The IList members work on the element list only
' and leave the map and the origin alone.
Option Strict On
Option Explicit On

''' <summary>
''' Classe permettant d'enregistrer dans un port presse papy les données copier
''' </summary>
''' <remarks></remarks>
Public Class VsDataGridViewCopyCollection
    Implements IList(Of VsDataGridViewCopyElement)

    ''' <summary>
    ''' Origin column; it starts at 0 rather than -1, so the cell overload of Add accepts cells
    ''' before Point_Origine, Efface or Clear is ever called.
    ''' </summary>
    Dim _intPointOrigineX As Integer
    Dim _intPointOrigineY As Integer
    Dim _oList As List(Of VsDataGridViewCopyElement)
    ''' <summary>
    ''' Row index to (column index to cell). Lookups through getLigneContigu and getColonneContigu
    ''' add empty rows and Nothing entries as a side effect, so the map grows beyond the copied
    ''' cells.
    ''' </summary>
    Dim _oContigu As Dictionary(Of Integer, Dictionary(Of Integer, VsDataGridViewCell))
    Dim _eCopyType As eDataGridViewTypeSelection
    Dim _oDatagridView As VSDataGridView
    Public Sub New(ByRef p_DatagridView As VSDataGridView)
        _oDatagridView = p_DatagridView
        _oList = New List(Of VsDataGridViewCopyElement)
        _oContigu = New Dictionary(Of Integer, Dictionary(Of Integer, VsDataGridViewCell))
    End Sub

    ''' <summary>
    ''' Défini le type de données copiée
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CopyType() As eDataGridViewTypeSelection
        Get
            Return _eCopyType
        End Get
        Set(ByVal Value As eDataGridViewTypeSelection)
            _eCopyType = Value
        End Set
    End Property

    ''' <summary>
    ''' Contient l'index de la colonne à partir de laquelle la copie est réaliser.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OriginColumn() As Integer
        Get
            Return _intPointOrigineX
        End Get
    End Property

    ''' <summary>
    ''' Contient l'index de la ligne à partir de laquelle la copie est réaliser.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OriginRow() As Integer
        Get
            Return _intPointOrigineY
        End Get
    End Property

    Public Sub Point_Origine(ByRef p_Item As VsDataGridViewCell)
        Me._intPointOrigineX = p_Item.ColumnIndex
        Me._intPointOrigineY = p_Item.RowIndex
    End Sub
    ''' <summary>
    ''' Unlike Clear, this keeps the contiguity map and CopyType, so border flags from the previous
    ''' copy can still affect the next one.
    ''' </summary>
    Public Sub Efface()
        Me._oList.Clear()
        Me._intPointOrigineX = -1
        Me._intPointOrigineY = -1
    End Sub

    ''' <summary>
    ''' Retourne vrai si il y a une copie en cours
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Copie_En_Cours() As Boolean
        ' True as soon as one element is in the list, whichever Add put it there.
        Return Me._oList.Count > 0
    End Function

    Private Sub AddContigu(ByRef p_Cell As VsDataGridViewCell)
        ' Re-adding a cell at the same position replaces the earlier entry.
        If Me._oContigu.ContainsKey(p_Cell.RowIndex) = False Then
            Me._oContigu.Add(p_Cell.RowIndex, New Dictionary(Of Integer, VsDataGridViewCell))
        End If
        With Me._oContigu(p_Cell.RowIndex)
            If .ContainsKey(p_Cell.ColumnIndex) = False Then
                .Add(p_Cell.ColumnIndex, p_Cell)
            Else
                .Item(p_Cell.ColumnIndex) = p_Cell
            End If
        End With
    End Sub

    Private Function getLigneContigu(ByVal p_IntLigne As Integer) As Dictionary(Of Integer, VsDataGridViewCell)
        If Me._oContigu.ContainsKey(p_IntLigne) = False Then
            Me._oContigu.Add(p_IntLigne, New Dictionary(Of Integer, VsDataGridViewCell))
        End If
        Return Me._oContigu(p_IntLigne)
    End Function

    Private Function getColonneContigu(ByVal p_intColonne As Integer, ByRef p_lstColonne As Dictionary(Of Integer, VsDataGridViewCell)) As VsDataGridViewCell
        If p_lstColonne.ContainsKey(p_intColonne) = False Then
            p_lstColonne.Add(p_intColonne, Nothing)
        End If
        Return p_lstColonne.Item(p_intColonne)
    End Function

    ''' <summary>
    ''' Clears the flag of each edge that the new cell shares with an already copied neighbour, on
    ''' both cells. Left and right neighbours exchange flags 1 and 4, and the cells above and below
    ''' exchange 8 and 2. Example: the neighbour on the left at 15 becomes 15 And 14 = 14, and the
    ''' new cell becomes 15 And 11 = 11.
    ''' </summary>
    Private Sub TestContigusAdd(ByRef p_Cell As VsDataGridViewCell)
        Dim Cell As VsDataGridViewCell
        Dim intDecalage As Integer
        Dim x As Integer = p_Cell.ColumnIndex
        Dim y As Integer = p_Cell.RowIndex
        Dim ContiguLigne As Dictionary(Of Integer, VsDataGridViewCell)
        intDecalage = 1
        ContiguLigne = getLigneContigu(y)
        If x > 0 Then
            ' Skips columns that cannot be selected, so a cell in column 3 with column 2
            ' unselectable pairs with column 1.
            While x - intDecalage >= 0 AndAlso Me._oDatagridView.Columns(x - intDecalage).Selectable = False
                intDecalage += 1
            End While
            If x - intDecalage >= 0 Then
                Cell = getColonneContigu(x - intDecalage, ContiguLigne)
                If Cell IsNot Nothing Then
                    Cell.CopyBorderStyle = Cell.CopyBorderStyle And (15 - 1)
                    p_Cell.CopyBorderStyle = p_Cell.CopyBorderStyle And (15 - 4)
                End If
            End If
        End If
        intDecalage = 1
        ' The last column has no right neighbour to look at.
        If x < Me._oDatagridView.Columns.Count - 1 Then
            While x + intDecalage < Me._oDatagridView.Columns.Count AndAlso Me._oDatagridView.Columns(x + intDecalage).Selectable = False
                intDecalage += 1
            End While
            If x + intDecalage < Me._oDatagridView.Columns.Count Then
                Cell = getColonneContigu(x + intDecalage, ContiguLigne)
                If Cell IsNot Nothing Then
                    Cell.CopyBorderStyle = Cell.CopyBorderStyle And (15 - 4)
                    p_Cell.CopyBorderStyle = p_Cell.CopyBorderStyle And (15 - 1)
                End If
            End If
        End If
        If y > 0 Then
            ContiguLigne = getLigneContigu(y - 1)
            Cell = getColonneContigu(x, ContiguLigne)
            If Cell IsNot Nothing Then
                Cell.CopyBorderStyle = Cell.CopyBorderStyle And (15 - 8)
                p_Cell.CopyBorderStyle = p_Cell.CopyBorderStyle And (15 - 2)
            End If
        End If
        ' There is no bound check downward: row y + 1 is always looked up and created in the map
        ' if it is missing.
        ContiguLigne = getLigneContigu(y + 1)
        Cell = getColonneContigu(x, ContiguLigne)
        If Cell IsNot Nothing Then
            Cell.CopyBorderStyle = Cell.CopyBorderStyle And (15 - 2)
            p_Cell.CopyBorderStyle = p_Cell.CopyBorderStyle And (15 - 8)
        End If
    End Sub
    Public Function Add(ByRef p_Item As VsDataGridViewCell) As Boolean
        Dim CopyElement As New VsDataGridViewCopyElement
        ' Refuses cells until an origin is set again after Efface or Clear.
        If Me._intPointOrigineX = -1 OrElse Me._intPointOrigineY = -1 Then
            Return False
        End If
        CopyElement.Cell = p_Item
        ' Offsets are relative to the origin: with the origin at column 2, row 5, a cell at column
        ' 4, row 7 stores 2 and 2.
        CopyElement.Decalage_Reference_X = p_Item.ColumnIndex - Me._intPointOrigineX
        CopyElement.Decalage_Reference_Y = p_Item.RowIndex - Me._intPointOrigineY
        CopyElement.Value = p_Item.Value
        ' Sets all four flags first so that TestContigusAdd can clear only the shared edges;
        ' setting them afterwards would undo its work.
        p_Item.CopyBorderStyle = 15
        Me.TestContigusAdd(p_Item)
        ' The cell is registered only after the test, so later cells find it as a neighbour.
        Me.AddContigu(p_Item)
        Me._oList.Add(CopyElement)
        Return True
    End Function

    ''' <summary>
    ''' Adds the element as it is, with no offset computation, border flags or map entry.
    ''' </summary>
    Public Sub Add(ByVal item As VsDataGridViewCopyElement) Implements IList(Of VsDataGridViewCopyElement).Add
        Me._oList.Add(item)
    End Sub

    Public Sub Clear() Implements IList(Of VsDataGridViewCopyElement).Clear
        Me._oList.Clear()
        Me._oContigu.Clear()
        ' Resets everything the copy built, including the map and CopyType, and sets the origin to
        ' -1, so the cell overload of Add refuses cells until Point_Origine is called.
        Me._eCopyType = eDataGridViewTypeSelection.Aucun
        Me._intPointOrigineX = -1
        Me._intPointOrigineY = -1
    End Sub

    Public Function Contains(ByVal item As VsDataGridViewCopyElement) As Boolean Implements IList(Of VsDataGridViewCopyElement).Contains
        Return Me._oList.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As VsDataGridViewCopyElement, ByVal arrayIndex As Integer) Implements IList(Of VsDataGridViewCopyElement).CopyTo
        Me._oList.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property Count() As Integer Implements IList(Of VsDataGridViewCopyElement).Count
        Get
            Return Me._oList.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList(Of VsDataGridViewCopyElement).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(ByVal item As VsDataGridViewCopyElement) As Boolean Implements IList(Of VsDataGridViewCopyElement).Remove
        Return Me._oList.Remove(item)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of VsDataGridViewCopyElement) Implements IList(Of VsDataGridViewCopyElement).GetEnumerator
        Return Me._oList.GetEnumerator()
    End Function

    Public Function IndexOf(ByVal item As VsDataGridViewCopyElement) As Integer Implements IList(Of VsDataGridViewCopyElement).IndexOf
        Return Me._oList.IndexOf(item)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As VsDataGridViewCopyElement) Implements IList(Of VsDataGridViewCopyElement).Insert
        Me._oList.Insert(index, item)
    End Sub

    Public Property Item(ByVal index As Integer) As VsDataGridViewCopyElement Implements IList(Of VsDataGridViewCopyElement).Item
        Get
            Return Me._oList.Item(index)
        End Get
        Set(ByVal value As VsDataGridViewCopyElement)
            Me._oList.Item(index) = value
        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of VsDataGridViewCopyElement).RemoveAt
        Me._oList.RemoveAt(index)
    End Sub

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me._oList.GetEnumerator()
    End Function

End Class

''' <summary>
''' Element de la collection servant a enregistrer les données copier
''' </summary>
''' <remarks></remarks>
Public Class VsDataGridViewCopyElement

    ''' <summary>
    ''' Offsets are stored by the cell overload of Add as the cell's position minus the origin's.
    ''' </summary>
    Dim _intDecalageReferenceX As Integer = 0
    Dim _intDecalageReferenceY As Integer = 0
    ''' <summary>
    ''' Holds the value read when the cell was added, so later edits to the cell do not change what
    ''' was copied.
    ''' </summary>
    Dim _oValue As Object = Nothing
    Dim _oCell As VsDataGridViewCell

    Public Property Decalage_Reference_X() As Integer
        Get
            Return Me._intDecalageReferenceX
        End Get
        Set(ByVal Value As Integer)
            Me._intDecalageReferenceX = Value
        End Set
    End Property

    Public Property Decalage_Reference_Y() As Integer
        Get
            Return Me._intDecalageReferenceY
        End Get
        Set(ByVal Value As Integer)
            Me._intDecalageReferenceY = Value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return Me._oValue
        End Get
        Set(ByVal Value As Object)
            Me._oValue = Value
        End Set
    End Property

    Public Property Cell() As VsDataGridViewCell
        Get
            Return Me._oCell
        End Get
        Set(ByVal Value As VsDataGridViewCell)
            Me._oCell = Value
        End Set
    End Property

End Class
