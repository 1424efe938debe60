' Adds multi-selection to a TreeView: the control keeps its own list of selected nodes and paints
' them with highlight colours. OnBeforeSelect and OnAfterSelect read Ctrl and Shift to toggle a
' node, add a run of siblings from an anchor node, or fall back to a single selection. Every list
' change sits between f_RemovePaintFromNodes, which restores saved back colours, and
' f_PaintSelectedNodes, which saves colours by FullPath and highlights again.
Imports System.ComponentModel
Imports System.Collections.Generic

Partial Public Class VSTreeView
    Inherits System.Windows.Forms.TreeView

    Private _SelectedNodesList As System.Collections.Generic.List(Of System.Windows.Forms.TreeNode)
    Private _EnableMultiSelection As Boolean
    ''' <summary>
    ''' Anchor for Shift ranges: set by a plain or Ctrl click, moved to the clicked node after a
    ''' range, and cleared when Ctrl removes a node.
    ''' </summary>
    Private _FirstNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Back colour each highlighted node had before painting, keyed by FullPath, so it can be
    ''' restored.
    ''' </summary>
    Private _SelectedNodesColor As Dictionary(Of String, Color)

#Region " Constructeur "

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#End Region

#Region " Propriétés "
    Public Property SelectedNodesList() As System.Collections.Generic.List(Of System.Windows.Forms.TreeNode)
        Get
            Return _SelectedNodesList
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of System.Windows.Forms.TreeNode))
            ' Unpainting the old list first restores its saved colours before the new list is
            ' highlighted.
            Me.f_RemovePaintFromNodes()
            _SelectedNodesList = Value
            Me.f_PaintSelectedNodes()
        End Set
    End Property

    <Category("Special"), _
    DefaultValue(False), _
    Description("Autorise la multi-sélection de nodes.")> _
    Public Property EnableMultiSelection() As Boolean
        Get
            Return _EnableMultiSelection
        End Get
        Set(ByVal Value As Boolean)
            _EnableMultiSelection = Value
        End Set
    End Property
    Public Overloads Property SelectedNode() As System.Windows.Forms.TreeNode
        Get
            Return MyBase.SelectedNode
        End Get
        Set(ByVal Value As System.Windows.Forms.TreeNode)
            MyBase.SelectedNode = Value

            ' A node already in the list is not repainted; OnAfterSelect relies on this when it
            ' sets SelectedNode to a node it has just added.
            If _SelectedNodesList.Contains(Value) = False Then
                Me.f_RemovePaintFromNodes()
                If _EnableMultiSelection = False Then _SelectedNodesList.Clear()
                If Value IsNot Nothing Then _SelectedNodesList.Add(Value)
                Me.f_PaintSelectedNodes()
            End If
        End Set
    End Property

#End Region

    Public Sub SetNodeBackColor(ByRef p_Node As Windows.Forms.TreeNode, ByVal p_BackColor As Color)
        ' For a highlighted node, the new colour replaces the saved one and appears once the node
        ' is deselected.
        If Not p_Node.TreeView Is Nothing AndAlso _SelectedNodesColor.ContainsKey(p_Node.FullPath) Then
            _SelectedNodesColor(p_Node.FullPath) = p_BackColor
        Else
            p_Node.BackColor = p_BackColor
            p_Node.ForeColor = Me.ForeColor
        End If
    End Sub

    Protected Overloads Overrides Sub OnBeforeSelect(ByVal e As Windows.Forms.TreeViewCancelEventArgs)
        MyBase.OnBeforeSelect(e)

        Dim CTRL_KEY As Boolean
        CTRL_KEY = System.Windows.Forms.Control.ModifierKeys = Keys.Control

        ' Ctrl on an already selected node cancels the base selection and just drops the node from
        ' the list.
        If CTRL_KEY And _SelectedNodesList.Contains(e.Node) Then
            e.Cancel = True
            Me.SuspendLayout()
            Me.f_RemovePaintFromNodes()
            _SelectedNodesList.Remove(e.Node)
            Me.f_PaintSelectedNodes()
            Me.ResumeLayout()
            _FirstNode = Nothing
        End If
    End Sub

    Protected Overloads Overrides Sub OnAfterSelect(ByVal e As Windows.Forms.TreeViewEventArgs)
        MyBase.OnAfterSelect(e)

        Dim Node As Windows.Forms.TreeNode
        Dim CTRL_KEY As Boolean
        Dim SHIFT_KEY As Boolean
        CTRL_KEY = System.Windows.Forms.Control.ModifierKeys = Keys.Control
        SHIFT_KEY = System.Windows.Forms.Control.ModifierKeys = Keys.Shift

        Me.SuspendLayout()
        If CTRL_KEY AndAlso _EnableMultiSelection = True Then
            ' [OPTION] Ajout d'un élément à la multi-sélection
            If Not _SelectedNodesList.Contains(e.Node) Then
                _SelectedNodesList.Add(e.Node)
                _FirstNode = e.Node
            Else
                ' Unpainting before removal gives the removed node its colour back; the rest are
                ' repainted at the end.
                Me.f_RemovePaintFromNodes()
                _SelectedNodesList.Remove(e.Node)
                _FirstNode = Nothing
            End If

        ElseIf SHIFT_KEY AndAlso _EnableMultiSelection = True AndAlso _FirstNode IsNot Nothing Then

            ' Ranges are built only between siblings, either both roots or children of the
            ' anchor's parent; anything else acts as a plain click.
            If (_FirstNode.Parent Is Nothing AndAlso e.Node.Parent Is Nothing) OrElse _
                    (Not _FirstNode.Parent Is Nothing AndAlso _FirstNode.Parent.Nodes.Contains(e.Node)) Then

                ' On ajoute tous les éléments compris entre le premier sélectionné (_FirstNode) et le dernier (e.Node)
                Dim Ind1, Ind2 As Integer
                Dim StartNode, EndNode As System.Windows.Forms.TreeNode
                StartNode = _FirstNode
                EndNode = e.Node
                Ind1 = StartNode.Index
                Ind2 = EndNode.Index

                ' The walk runs from the lower to the higher Index along NextNode; e.g. anchor at
                ' 3 and click at 0 swap ends and add nodes 0 to 3, skipping nodes already listed.
                If Ind2 < Ind1 Then
                    ' On inverse
                    Node = StartNode
                    StartNode = EndNode
                    EndNode = Node

                    Ind1 = StartNode.Index
                    Ind2 = EndNode.Index
                End If

                Node = StartNode
                While Ind1 <= Ind2
                    If Not _SelectedNodesList.Contains(Node) Then _SelectedNodesList.Add(Node)
                    Node = Node.NextNode
                    Ind1 = Ind1 + 1
                End While
                _FirstNode = e.Node
            Else
                ' Tout comportement non autorisé est remplacé par un Click
                Me.f_RemovePaintFromNodes()
                _SelectedNodesList.Clear()
                _SelectedNodesList.Add(e.Node)
                _FirstNode = e.Node
                Me.SelectedNode = e.Node
            End If
        Else
            ' [CLICK] Clic sur un item
            Me.f_RemovePaintFromNodes()
            _SelectedNodesList.Clear()
            _SelectedNodesList.Add(e.Node)
            _FirstNode = e.Node
            Me.SelectedNode = e.Node
        End If

        Me.f_PaintSelectedNodes()
        Me.ResumeLayout()
    End Sub
    Protected Sub f_PaintSelectedNodes()
        For Each Node As System.Windows.Forms.TreeNode In _SelectedNodesList
            ' The colour is recorded only once, so repainting a highlighted node never saves
            ' Highlight as its own colour.
            If Node.TreeView Is Nothing = False AndAlso _SelectedNodesColor.ContainsKey(Node.FullPath) = False Then _SelectedNodesColor.Add(Node.FullPath, Node.BackColor)
            Node.BackColor = System.Drawing.SystemColors.Highlight
            ' Mono paints the tree's own selected node on the tree's back color while the tree is
            ' not focused: that node keeps the tree's text color, or it turned blank.
            Node.ForeColor = If(Node Is MyBase.SelectedNode, Me.ForeColor, System.Drawing.SystemColors.HighlightText)
        Next
    End Sub
    Protected Sub f_RemovePaintFromNodes()
        For Each Node As System.Windows.Forms.TreeNode In _SelectedNodesList
            If Node.TreeView Is Nothing = False Then
                ' Restores the recorded colour, or the tree's BackColor when none was recorded; a
                ' node outside any tree only gets its text colour reset.
                If _SelectedNodesColor.TryGetValue(Node.FullPath, Node.BackColor) = False Then Node.BackColor = Me.BackColor
            End If
            Node.ForeColor = Me.ForeColor
        Next

        ' Every unpaint must therefore be followed by f_PaintSelectedNodes to record colours
        ' again.
        _SelectedNodesColor.Clear()
    End Sub
End Class
