Imports System.ComponentModel

Partial Public Class VSListView
    Inherits System.Windows.Forms.ListView

    Private _UniqueItem As System.Windows.Forms.ListViewItem
    Private Const WM_MOUSEMOVE As Int32 = 512
    Private Const WM_LBUTTONDOWN As Int32 = 513
    Private Const WM_LBUTTONUP As Int32 = 514

#Region " Constructeur "


    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


#End Region

    ''' <summary>
    ''' A press on an already selected item is remembered. If the button is released with no mouse
    ''' move in between, the selection shrinks to that item alone. Any move cancels this, so a drag
    ''' keeps the multi-selection.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_LBUTTONDOWN Then
            Dim Current_Point As Point = f_Get_Coordonnees(m)
            Dim Current_Item As System.Windows.Forms.ListViewItem = MyBase.GetItemAt(Current_Point.X, Current_Point.Y)

            If Current_Item IsNot Nothing Then
                'L'élément n'est pas nul
                If Current_Item.Selected Then
                    'L'élément est déjà sélectionné
                    Me._UniqueItem = Current_Item
                End If
            End If
        ElseIf m.Msg = WM_LBUTTONUP Then
            If Me._UniqueItem IsNot Nothing Then
                'L'utilisateur avait cliqué sur un élément déjà sélectionné. On supprime alors la sélection et on sélectionne uniquement l'élément sur lequel l'utilisateur avait cliqué.
                MyBase.SelectedItems.Clear()
                Me._UniqueItem.Selected = True
                Me._UniqueItem = Nothing
            End If
        ElseIf m.Msg = WM_MOUSEMOVE Then
            Me._UniqueItem = Nothing
        End If

        MyBase.WndProc(m)
    End Sub

    Private Function f_Get_Coordonnees(ByRef m As System.Windows.Forms.Message) As Point
        Dim retValue As New Point
        ' LParam packs X in the low 16 bits and Y in the high 16 bits: &H00C80064 gives X 100, Y
        ' 200.
        retValue.X = m.LParam.ToInt32 And 65535
        retValue.Y = (m.LParam.ToInt32 And &HFFFF0000) >> 16

        Return retValue
    End Function
End Class
