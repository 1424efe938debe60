Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

Partial Public Class VSTriStateTreeview
    Inherits System.Windows.Forms.TreeView

#Region " Type Declarations "
    ''' <summary>
    ''' Values double as indexes into _TriStateImages, in the order the images are added; a node's
    ''' ImageIndex is its check state.
    ''' </summary>
    Public Enum eCheckState
        GreyChecked
        Unchecked
        Checked
    End Enum

#Region "sTreeViewHitTestInfo structure"
    ''' <summary>
    ''' Layout must match the native TVHITTESTINFO: point, flags, item handle.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure sTreeViewHitTestInfo
        Public pt As Point
        Public flags As eTreeViewHit
        Public hItem As IntPtr
    End Structure
#End Region

#Region "eTreeViewHit enumeration"
    ''' <summary>
    ''' Values mirror the native TVHT_ hit-test flags.
    ''' </summary>
    <Flags()> _
    Private Enum eTreeViewHit
        NoWhere = 1
        OnItemIcon = 2
        OnItemLabel = 4
        OnItemIndent = 8
        OnItemButton = 16
        OnItemRight = 32
        OnItemStateIcon = 64
        OnItem = OnItemIcon Or OnItemLabel Or OnItemStateIcon
        Above = 256
        Below = 512
        ToRight = 1024
        ToLeft = 2048
    End Enum
#End Region

#Region "eTreeViewMessages enumeration"
    Private Enum eTreeViewMessages
        TV_FIRST = &H1100
        TVM_HITTEST = TV_FIRST + 17
    End Enum
#End Region
#End Region

    Public Sub New()
        MyBase.new()
        Me.InitializeComponent()
        ' Nodes with no ImageIndex of their own show the unchecked image.
        Me.ImageList = Me._TriStateImages
        Me.ImageIndex = CInt(eCheckState.Unchecked)
        Me.SelectedImageIndex = CInt(eCheckState.Unchecked)
    End Sub

#Region "OnClick event override"
    ''' <summary>
    ''' Click arguments do not tell which part of a node was hit, so a native hit test on the
    ''' current mouse position decides. Only a click on the icon toggles the state.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)

        Dim info As sTreeViewHitTestInfo
        info = New sTreeViewHitTestInfo

        ' Get the point clicked
        info.pt = Me.PointToClient(Control.MousePosition)

        ' Check for a hit test
        SendMessage(Me.Handle, eTreeViewMessages.TVM_HITTEST, 0, info)
        ' Without user32 (Mono), the message leaves the flags empty: the managed hit test answers.
        If info.flags = 0 AndAlso Me.HitTest(info.pt).Location = TreeViewHitTestLocations.Image Then info.flags = eTreeViewHit.OnItemIcon
        If (info.flags And eTreeViewHit.OnItemIcon) = eTreeViewHit.OnItemIcon Then
            ' Change the state of the node
            Dim tr As TreeNode = Me.GetNodeAt(info.pt)
            If Not tr Is Nothing Then
                f_SwitchNodeState(tr, TreeViewAction.ByMouse)
            End If
        End If
    End Sub
#End Region

#Region "f_SwitchNodeState sub"
    Private Sub f_SwitchNodeState(ByVal node As System.Windows.Forms.TreeNode, ByVal action As TreeViewAction)
        Dim state As eCheckState
        ' A negative ImageIndex counts as unchecked. Grey goes to unchecked, as checked does.
        If node.ImageIndex = CInt(eCheckState.Unchecked) OrElse node.ImageIndex < 0 Then
            ' Node is unchecked; change to checked
            state = eCheckState.Checked
        Else
            ' Node is checked or grey; change to unchecked
            state = eCheckState.Unchecked
        End If

        ' Set the check state
        f_SetNodeState(node, state, action)
    End Sub
#End Region

#Region "f_SetNodeState sub"
    Private Sub f_SetNodeState(ByVal node As System.Windows.Forms.TreeNode, _
                             ByVal state As eCheckState, _
                             ByVal action As TreeViewAction)

        ' Cancel redraw
        Me.BeginUpdate()

        ' Create the event args and call the event
        Dim tr1 As New TreeViewCancelEventArgs(node, False, action)
        Dim priorImage As Integer = node.ImageIndex
        Dim priorSelected As Integer = node.SelectedImageIndex
        MyBase.OnBeforeCheck(tr1)
        If tr1.Cancel Then
            ' Set the state back to what the node had before the event
            node.ImageIndex = priorImage
            node.SelectedImageIndex = priorSelected
            ' Both exits must call EndUpdate to match BeginUpdate, or drawing stays suspended.
            Me.EndUpdate()
            Exit Sub
        End If

        ' Change the node and children
        f_ChangeNode(node, state, action)

        ' Change the parents
        f_ChangeParent(node.Parent)

        ' Redraw
        Me.EndUpdate()
    End Sub
#End Region

#Region "f_ChangeNode sub"
    Private Sub f_ChangeNode(ByVal node As System.Windows.Forms.TreeNode, _
                        ByVal state As eCheckState, _
                        ByVal action As TreeViewAction)

        ' For the affected node and its children, apply changes
        node.ImageIndex = CInt(state)
        node.SelectedImageIndex = CInt(state)

        ' Apply changes to the children
        Dim tr As TreeNode
        For Each tr In node.Nodes
            f_ChangeNode(tr, state, action)
        Next

        ' Call the After Node Method
        Dim tr1 As New TreeViewEventArgs(node, action)
        ' Raised after the children, so AfterCheck fires for every node of the subtree, deepest
        ' first.
        MyBase.OnAfterCheck(tr1)
    End Sub
#End Region

#Region "f_InternalCheckNode sub"
    ''' <summary>
    ''' Sets the image without raising BeforeCheck or AfterCheck.
    ''' </summary>
    Private Sub f_InternalCheckNode(ByVal node As TreeNode, ByVal state As eCheckState)
        'Performs the actual checking
        node.ImageIndex = CInt(state)
        node.SelectedImageIndex = CInt(state)
    End Sub
#End Region

#Region "f_ChangeParent sub"
    Private Sub f_ChangeParent(ByVal node As System.Windows.Forms.TreeNode)
        ' If top level do nothing
        If node Is Nothing Then Exit Sub

        ' Get the current state of the parent
        Dim curstate As eCheckState = GetNodeCheckState(node)

        ' Get the state of the first child
        Dim state As eCheckState = GetNodeCheckState(node.FirstNode)

        ' Examine all child nodes
        Dim tr As TreeNode
        For Each tr In node.Nodes
            ' Bitwise And of the states: Checked(2) And Checked(2) = 2, Unchecked(1) And
            ' Unchecked(1) = 1, Checked(2) And Unchecked(1) = 0, which is grey, and grey And
            ' anything stays 0. Counting the first child twice changes nothing. The node always
            ' has a child here, since it is reached as a parent.
            state = state And GetNodeCheckState(tr)
        Next

        ' Set the new node state
        f_InternalCheckNode(node, state)

        ' If they are different, call the AfterCheck event
        If curstate <> state Then
            ' AfterCheck is raised for a parent only when its state changed; the walk still goes
            ' on to the root.
            Me.OnAfterCheck(New TreeViewEventArgs(node, TreeViewAction.Unknown))
        End If

        ' Propagate to the next level
        f_ChangeParent(node.Parent)
    End Sub
#End Region

#Region "f_GetGroupCheckedCount function"
    ''' <summary>
    ''' Counts checked leaves only; a node with children adds its leaves' count instead of its own
    ''' state. A parent with two of three children checked adds 2.
    ''' </summary>
    Private Function f_GetGroupCheckedCount(ByVal p_ColNodes As System.Windows.Forms.TreeNodeCollection) As Integer
        Dim MyCount As Integer = 0
        For Each tr As TreeNode In p_ColNodes
            If tr.Nodes.Count > 0 Then
                MyCount = MyCount + f_GetGroupCheckedCount(tr.Nodes)
            ElseIf IsNodeChecked(tr) Then
                MyCount = MyCount + 1
            End If
        Next
        Return MyCount
    End Function

#End Region

#Region "Public Methods"
    Public Function GetNodeCheckedCount() As Integer
        Return f_GetGroupCheckedCount(Me.Nodes)
    End Function
    ''' <summary>
    ''' The image index is returned as the enum; outside 0 to 2 it is no defined member.
    ''' </summary>
    Public Function GetNodeCheckState(ByVal node As TreeNode) As eCheckState
        If node.ImageIndex < 0 Then Return eCheckState.Unchecked
        Return CType(node.ImageIndex, eCheckState)
    End Function

    Public Function IsNodeChecked(ByVal node As TreeNode) As Boolean
        If node.ImageIndex < 0 Then Return False
        ' Return true if checked state is true
        Return (node.ImageIndex = CInt(eCheckState.Checked))
    End Function

    Public Sub CheckNode(ByVal node As TreeNode)
        ' Default method just checks the node
        f_SetNodeState(node, eCheckState.Checked, TreeViewAction.Unknown)
    End Sub

    Public Sub UncheckNode(ByVal node As TreeNode)
        ' Default method just unchecks the node
        f_SetNodeState(node, eCheckState.Unchecked, TreeViewAction.Unknown)
    End Sub

#End Region

#Region "OnKeyDown event override"
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Space toggles the selected node, as a click on its icon does.
        If e.KeyCode = Keys.Space AndAlso Me.SelectedNode IsNot Nothing Then
            f_SwitchNodeState(Me.SelectedNode, TreeViewAction.ByKeyboard)
        End If
    End Sub
#End Region

    ' Win32 API Type Declarations
    Private Declare Auto Function SendMessage Lib "user32.dll" Alias "SendMessage" ( _
        ByVal hWnd As IntPtr, _
            ByVal msg As eTreeViewMessages, _
            ByVal wParam As Integer, _
            ByRef lParam As sTreeViewHitTestInfo) As Integer
End Class
