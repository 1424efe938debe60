Option Strict On
Option Explicit On

''' <summary>
''' Keys give the left-to-right group order. getPrevious and getNext look only at key - 1 and key +
''' 1, so keys must be consecutive.
''' </summary>
Public Class VSDatagridViewHeaderGroupCollection
    Implements IDictionary(Of Integer, VSDatagridViewHeaderGroup)

    ''' <summary>
    ''' Grid these groups belong to; only the constructor sets it.
    ''' </summary>
    Dim _oGrid As VSDataGridView
    ''' <summary>
    ''' Groups are stored by reference, so the Is tests in getPrevious, getNext and
    ''' ChangeHighLightGroup compare against these same instances.
    ''' </summary>
    Dim _tabGroupes As Dictionary(Of Integer, VSDatagridViewHeaderGroup)
    ''' <summary>
    ''' Read by each group's Paint.
    ''' </summary>
    Dim _blnScrolling As Boolean

    ''' <summary>
    ''' Only the reference is kept. The collection starts empty with Scrolling False, and groups
    ''' attach themselves when added through Add or Item.
    ''' </summary>
    Public Sub New(ByRef p_VSDatagridView As VSDataGridView)
        Me._oGrid = p_VSDatagridView
        Me._tabGroupes = New Dictionary(Of Integer, VSDatagridViewHeaderGroup)
    End Sub

    ''' <summary>
    ''' The setter only stores the flag. It triggers no repaint, so callers must invalidate
    ''' separately if the painted result should change.
    ''' </summary>
    Public Property Scrolling() As Boolean
        Get
            Return Me._blnScrolling
        End Get
        Set(ByVal Value As Boolean)
            Me._blnScrolling = Value
        End Set
    End Property

    ''' <summary>
    ''' Each group repaints the header cells of its member columns, so this refreshes the whole
    ''' group band. On an empty collection it does nothing.
    ''' </summary>
    Public Sub Invalidate()
        Dim group As VSDatagridViewHeaderGroup
        For Each group In Me._tabGroupes.Values
            group.Invalidate()
        Next
    End Sub

    ''' <summary>
    ''' Only turns highlights off; the group passed in keeps its own state.
    ''' </summary>
    Public Sub ChangeHighLightGroup(ByVal p_group As VSDatagridViewHeaderGroup)
        Dim group As VSDatagridViewHeaderGroup
        ' Setting HighLight to False re-enters the group's setter, which calls back here only for
        ' True. So there is no recursion, and only property values change, not the dictionary
        ' being enumerated.
        For Each group In Me._tabGroupes.Values
            If group IsNot p_group AndAlso group.HighLight Then
                group.HighLight = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns p_Value itself when there is no key - 1, not Nothing. A group not in the collection
    ''' is treated as key 0.
    ''' </summary>
    Public Function getPrevious(ByRef p_Value As VSDatagridViewHeaderGroup) As VSDatagridViewHeaderGroup
        Dim intTmp As Integer
        ' Linear scan by reference. The first matching key in enumeration order wins, and a group
        ' that is not found leaves intTmp at 0.
        For Each intKey As Integer In Me.Keys
            If Me(intKey) Is p_Value Then
                intTmp = intKey
                Exit For
            End If
        Next
        ' Example: a group at key 3 looks up key 2. A group at key 0, or one not in the
        ' collection, looks up key -1, which is missing.
        intTmp = intTmp - 1
        If Me.ContainsKey(intTmp) = False Then
            Return p_Value
        End If
        Return Me(intTmp)
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no key + 1. A group not in the collection is treated as key 0,
    ''' so the group at key 1 is returned.
    ''' </summary>
    Public Function getNext(ByRef p_Value As VSDatagridViewHeaderGroup) As VSDatagridViewHeaderGroup
        ' Same reference scan as getPrevious, with the same 0 default when nothing matches.
        Dim intTmp As Integer
        For Each intKey As Integer In Me.Keys
            If Me(intKey) Is p_Value Then
                intTmp = intKey
                Exit For
            End If
        Next
        ' Example: a group at key 2 looks up key 3. For the group with the highest key the lookup
        ' misses.
        intTmp = intTmp + 1
        If Me.ContainsKey(intTmp) = False Then
            Return Nothing
        End If
        Return Me(intTmp)
    End Function

    Public Sub Add(ByVal item As System.Collections.Generic.KeyValuePair(Of Integer, VSDatagridViewHeaderGroup)) Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Add
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Clear
        ' Only the dictionary is emptied. Removed groups keep their VsGroupeCollection reference
        ' to this collection.
        Me._tabGroupes.Clear()
    End Sub

    Public Function Contains(ByVal item As System.Collections.Generic.KeyValuePair(Of Integer, VSDatagridViewHeaderGroup)) As Boolean Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Contains
    End Function

    Public Sub CopyTo(ByVal array() As System.Collections.Generic.KeyValuePair(Of Integer, VSDatagridViewHeaderGroup), ByVal arrayIndex As Integer) Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).CopyTo
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Count
        Get
            Return Me._tabGroupes.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).IsReadOnly
        Get
        End Get
    End Property

    Public Function Remove(ByVal item As System.Collections.Generic.KeyValuePair(Of Integer, VSDatagridViewHeaderGroup)) As Boolean Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Remove
    End Function

    Public Sub Add(ByVal key As Integer, ByVal value As VSDatagridViewHeaderGroup) Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Add
        ' The back-reference is needed by HighLight and Paint to reach sibling groups. The Item
        ' setter sets it as well.
        value.VsGroupeCollection = Me
        ' A duplicate key makes Dictionary.Add throw ArgumentException, after the back-reference
        ' above has already been set.
        Me._tabGroupes.Add(key, value)
    End Sub

    Public Function ContainsKey(ByVal key As Integer) As Boolean Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).ContainsKey
        Return Me._tabGroupes.ContainsKey(key)
    End Function

    Default Public Property Item(ByVal key As Integer) As VSDatagridViewHeaderGroup Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Item
        Get
            ' A missing key throws KeyNotFoundException. Use ContainsKey or TryGetValue when the
            ' key may be absent.
            Return Me._tabGroupes.Item(key)
        End Get
        Set(ByVal value As VSDatagridViewHeaderGroup)
            value.VsGroupeCollection = Me
            ' Adds the key or replaces the group already there. A replaced group keeps its
            ' back-reference to this collection.
            Me._tabGroupes.Item(key) = value
        End Set
    End Property

    Public ReadOnly Property Keys() As System.Collections.Generic.ICollection(Of Integer) Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Keys
        Get
            ' This is the backing dictionary's own key collection. Its enumeration order is not
            ' sorted by key, so group order comes from the key arithmetic in getPrevious and
            ' getNext.
            Return Me._tabGroupes.Keys
        End Get
    End Property

    Public Function Remove(ByVal key As Integer) As Boolean Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Remove
        ' Removing a middle key leaves a gap. Example: with keys 0..3, removing 2 makes getNext on
        ' key 1 return Nothing and getPrevious on key 3 return that group itself.
        Return Me._tabGroupes.Remove(key)
    End Function

    Public Function TryGetValue(ByVal key As Integer, ByRef value As VSDatagridViewHeaderGroup) As Boolean Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).TryGetValue
        ' On a miss, value is set to Nothing and False is returned.
        Return Me._tabGroupes.TryGetValue(key, value)
    End Function

    Public ReadOnly Property Values() As System.Collections.Generic.ICollection(Of VSDatagridViewHeaderGroup) Implements System.Collections.Generic.IDictionary(Of Integer, VSDatagridViewHeaderGroup).Values
        Get
            Return Me._tabGroupes.Values
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of Integer, VSDatagridViewHeaderGroup)) Implements System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of Integer, VSDatagridViewHeaderGroup)).GetEnumerator
        ' Adding or removing groups while enumerating makes the dictionary enumerator throw
        ' InvalidOperationException.
        Return Me._tabGroupes.GetEnumerator
    End Function

    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' The non-generic enumerator comes from the same dictionary and yields the same key/value
        ' pairs.
        Return Me._tabGroupes.GetEnumerator
    End Function
End Class
