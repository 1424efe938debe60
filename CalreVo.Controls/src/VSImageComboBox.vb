' An owner-drawn drop-down list that can draw an image from an attached ImageList in front of each
' item's text. For a DataTable data source, a row whose ValueMember equals "0" can get its own
' text colour and replacement text. OnDrawItem paints the background, asks f_DrawImage for the
' image and the x position where the text starts, then hands that position to f_DrawItem to write
' the text. The ImageList setter and Dispose keep a single RecreateHandle subscription that
' triggers repaints.
Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Reflection

Public Class VSImageComboBox
    Inherits ComboBox

#Region "Composants Windows Form"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New Container()
    End Sub
    Private components As IContainer
    ''' <summary>
    ''' Unhooking RecreateHandle stops the image list from keeping a reference to this control and
    ''' repainting it after disposal; the StringFormat created in InitializeProperties is released
    ''' here.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            If Not _ImageList Is Nothing Then
                RemoveHandler _ImageList.RecreateHandle, AddressOf Me.OnImageListHandleRecreated
            End If
            If Not _ItemFormat Is Nothing Then
                _ItemFormat.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Must run in the constructor, because OnDrawItem is only used once DrawMode is
        ' owner-drawn and f_DrawItem needs _ItemFormat.
        InitializeProperties()
    End Sub

#Region "Images"

    ' Le contrôle ImageList associé.
    <Category("Images")> _
    <Description("Le contrôle ImageList associé.")> _
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal value As ImageList)
            ' Detaching from the previous list before swapping means only the current list can
            ' trigger repaints, and the handler is never added twice.
            If Not _ImageList Is Nothing Then
                RemoveHandler _ImageList.RecreateHandle, AddressOf Me.OnImageListHandleRecreated
            End If
            _ImageList = value
            If Not _ImageList Is Nothing Then
                AddHandler _ImageList.RecreateHandle, AddressOf Me.OnImageListHandleRecreated
            End If
            Me.Invalidate()
        End Set
    End Property
    Private _ImageList As ImageList

    <DefaultValue(False)> _
    <Category("Images")> _
    <Description("Indique si une image doit être dessinée devant chaque élément.")> _
    Public Property ImageItemVisible() As Boolean
        Get
            Return _ImageItemVisible
        End Get
        Set(ByVal value As Boolean)
            _ImageItemVisible = value
            Me.Invalidate()
        End Set
    End Property
    Private _ImageItemVisible As Boolean = False

#End Region

#Region "Méthodes"
    ''' <summary>
    ''' Récupère le texte associé à l'élément ValueMember='0'.
    ''' </summary>
    <Category("Box")> _
    <DefaultValue(False)> _
    <Description("Indique le texte forcé de l'élément dont ValueMember='0'.")> _
    Public Property Item0Text() As String
        Get
            Return _Item0Text
        End Get
        Set(ByVal value As String)
            _Item0Text = value
        End Set
    End Property
    Private _Item0Text As String = ""
    <Category("Box")> _
    <DefaultValue("")> _
    <Description("Indique la couleur du texte de l'élément dont ValueMember='0'.")> _
    Public Property Item0ForeColor() As Color
        Get
            Return _Item0ForeColor
        End Get
        Set(ByVal value As Color)
            _Item0ForeColor = value
        End Set
    End Property
    Private _Item0ForeColor As Color
#End Region

    ''' <summary>
    ''' OwnerDrawFixed gives every item the same ItemHeight and routes all painting through
    ''' OnDrawItem; DropDownList makes the text read-only.
    ''' </summary>
    Private Sub InitializeProperties()
        Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        Me.Sorted = False
        Me.DropDownStyle = ComboBoxStyle.DropDownList

        ' Text is left-aligned, centred vertically, kept on one line and cut with an ellipsis when
        ' it exceeds the width left after the image.
        _ItemFormat = New StringFormat
        With _ItemFormat
            .Alignment = StringAlignment.Near
            .LineAlignment = StringAlignment.Center
            .Trimming = StringTrimming.EllipsisCharacter
            .FormatFlags = StringFormatFlags.NoWrap
        End With
        _Item0ForeColor = Color.Blue
    End Sub

    Private _ItemFormat As StringFormat

    ''' <summary>
    ''' The image is looked up by the item's own index. The function returns the x position where
    ''' the text starts: 2 when there is no list or no image at that index, otherwise the image
    ''' width plus 2, so a 16-pixel image puts the text at x=18.
    ''' </summary>
    Private Function f_DrawImage(ByVal g As Graphics, ByVal ItemBounds As Rectangle, ByVal Index As Integer) As Integer
        Dim r As New Rectangle        ' Rectangle englobant l'image
        Dim i As Image

        If _ImageList Is Nothing OrElse Index < 0 OrElse Index >= _ImageList.Images.Count Then
            Return 2
        Else
            i = _ImageList.Images(Index)
            r.X = ItemBounds.X
            r.Y = ItemBounds.Y
            r.Size = i.Size
            ' ItemHeight only ever grows, to the tallest image drawn so far, so later items are
            ' tall enough for their images.
            If Me.ItemHeight < i.Height Then
                Me.ItemHeight = i.Height
            End If
            g.DrawImage(i, r)
            Return (i.Width + 2)
        End If
    End Function

    ' Dessine l'élément.   
    Private Sub f_DrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs, ByVal TextX As Integer)
        ' When the item background equals the control's BackColor (not highlighted), the normal
        ' colour is used. Otherwise the text is drawn in BackColor, so it stands out on the
        ' highlight.
        Dim clBrush As SolidBrush   ' Couleur associé au pinceau servant à écrire le texte.
        Dim sItemValue As Object
        Dim oInfo As PropertyInfo
        Dim sText As String
        Dim rBounds As New Rectangle
        rBounds.X = TextX
        rBounds.Y = e.Bounds.Y
        rBounds.Width = e.Bounds.Width - TextX
        rBounds.Height = e.Bounds.Height

        If TypeOf Me.DataSource Is DataTable Then
            ' Reads the DataTable row at the same position as the item being drawn; a null
            ' ValueMember value is treated as an ordinary row.
            If Not CType(Me.DataSource, DataTable).Rows(e.Index).IsNull(Me.ValueMember) AndAlso CType(Me.DataSource, DataTable).Rows(e.Index)(Me.ValueMember) = "0" Then
                If e.BackColor.Equals(Me.BackColor) Then
                    clBrush = New SolidBrush(_Item0ForeColor)
                Else
                    clBrush = New SolidBrush(Me.BackColor)
                End If

            Else
                If e.BackColor.Equals(Me.BackColor) Then
                    clBrush = New SolidBrush(Me.ForeColor)
                Else
                    clBrush = New SolidBrush(Me.BackColor)
                End If
            End If
            ' The replacement text is used only when Item0Text is non-empty; otherwise the
            ' DisplayMember column is shown even for the "0" row.
            If Not CType(Me.DataSource, DataTable).Rows(e.Index).IsNull(Me.ValueMember) AndAlso CType(Me.DataSource, DataTable).Rows(e.Index)(Me.ValueMember) = "0" AndAlso _Item0Text.Length > 0 Then
                e.Graphics.DrawString(_Item0Text, Me.Font, clBrush, rBounds, _ItemFormat)
            Else
                e.Graphics.DrawString(CStr(CType(Me.DataSource, DataTable).Rows(e.Index)(Me.DisplayMember)), Me.Font, clBrush, rBounds, _ItemFormat)
            End If
        Else
            If e.BackColor.Equals(Me.BackColor) Then
                clBrush = New SolidBrush(Me.ForeColor)
            Else
                clBrush = New SolidBrush(Me.BackColor)
            End If
            ' Plain strings are drawn as they are; any other item is read through a public
            ' instance property named by DisplayMember, and "???" is shown when no such property
            ' exists.
            sItemValue = Me.Items(e.Index)
            If sItemValue.GetType Is GetType(String) Then
                sText = CType(sItemValue, String)
            Else
                oInfo = sItemValue.GetType.GetProperty(Me.DisplayMember, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty)
                If Not oInfo Is Nothing Then
                    sText = CStr(oInfo.GetValue(sItemValue, Nothing))
                Else
                    sText = "???"
                End If
            End If
            e.Graphics.DrawString(sText, Me.Font, clBrush, rBounds, _ItemFormat)
        End If
        If Not clBrush Is Nothing Then clBrush.Dispose()
    End Sub

    ''' <summary>
    ''' A recreated image list handle can change the images, so the whole control is repainted.
    ''' </summary>
    Private Sub OnImageListHandleRecreated(ByVal sender As Object, ByVal e As EventArgs)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Every measured item is given 30 by 200 pixels, whatever its content.
    ''' </summary>
    Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)
        e.ItemHeight = 30
        e.ItemWidth = 200
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        Dim TextXOffset As Integer
        MyBase.OnDrawItem(e)
        e.DrawBackground()
        ' The background is already cleared before this exit, so an index of -1 (no item to draw)
        ' leaves an empty box.
        If e.Index = -1 Then Exit Sub
        If _ImageItemVisible Then
            TextXOffset = f_DrawImage(e.Graphics, e.Bounds, e.Index)
        Else
            TextXOffset = 2
        End If
        f_DrawItem(e, TextXOffset)
    End Sub

End Class
