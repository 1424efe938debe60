Imports System.Resources

Partial Class VSTriStateTreeview

    Private _TriStateImages As System.Windows.Forms.ImageList

    Private components As System.ComponentModel.IContainer

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CheckBoxes = False

        ' Set up the TriState Image List
        Me._TriStateImages = New System.Windows.Forms.ImageList(Me.components)
        Me._TriStateImages.ImageSize = New Size(16, 16)
        Me._TriStateImages.TransparentColor = Color.Magenta
        Dim resources As New ResourceManager("Calrevo.Controls.resImages", Me.GetType().Assembly)
        Dim tr As Icon

        ' checkbox0 - grey checked
        tr = CType(resources.GetObject("checkbox0"), Icon)
        Me._TriStateImages.Images.Add(tr)

        ' checkbox1 - unchecked
        tr = CType(resources.GetObject("checkbox1"), Icon)
        Me._TriStateImages.Images.Add(tr)

        ' checkbox2 - checked
        tr = CType(resources.GetObject("checkbox2"), Icon)
        Me._TriStateImages.Images.Add(tr)
    End Sub

End Class
