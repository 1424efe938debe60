''' <summary>
''' Menu item split into two areas. AreaIndex records the area that was clicked, and DefaultIndex
''' the area used while the item is not checked.
''' </summary>
Public Class VSToolStripAreaMenuItem
    Inherits ToolStripMenuItem

    ' Private members

    Private _Area() As VSToolStripArea = New VSToolStripArea(1) {}

    Private _AreaIndex As Byte = 0
    Private _DefaultIndex As Byte = 0

    ' Internal members

    Private _MaxTextWidth As Integer
    Private _MaxTextHeight As Integer

    ' Public methods

    Public Sub New()
        Dim l_i As Integer
        For l_i = 0 To _Area.GetUpperBound(0)
            _Area(l_i) = New VSToolStripArea(Me, l_i)
        Next
    End Sub

    ' Public properties

    Public Property Area() As VSToolStripArea()
        Get
            Return _Area
        End Get
        Set(ByVal p_value As VSToolStripArea())
            ' OnPaint addresses _Area(0) and _Area(1) directly, so any array assigned here needs
            ' at least two entries.
            _Area = p_value
        End Set
    End Property

    Public Property AreaIndex() As Byte
        Get
            Return _AreaIndex
        End Get
        Set(ByVal p_value As Byte)
            ' Any nonzero value maps to 1, so only the two areas can ever be selected.
            _AreaIndex = IIf(p_value = 0, 0, 1)
        End Set
    End Property

    Public Property DefaultIndex() As Byte
        Get
            Return _DefaultIndex
        End Get
        Set(ByVal p_value As Byte)
            _DefaultIndex = IIf(p_value = 0, 0, 1)
        End Set
    End Property

    ' Internal properties

    Friend ReadOnly Property MaxTextWidth() As Integer
        Get
            Return _MaxTextWidth
        End Get
    End Property

    Friend ReadOnly Property MaxTextHeight() As Integer
        Get
            Return _MaxTextHeight
        End Get
    End Property

    ' Event overrides

    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        Dim l_i As Integer

        MyBase.OnPaint(pe)

        ' Measured again on every paint so that text changes are picked up. The maximum over both
        ' areas is shared by their layouts.
        _MaxTextWidth = 0
        _MaxTextHeight = 0

        Dim l_size As SizeF

        For l_i = 0 To _Area.GetUpperBound(0)
            l_size = pe.Graphics.MeasureString(_Area(l_i).Text, Me.Font)
            _MaxTextWidth = CInt(Math.Max(_MaxTextWidth, l_size.Width))
            _MaxTextHeight = CInt(Math.Max(_MaxTextHeight, l_size.Height))
        Next

        ' Paint the other area before the default area, it permits to
        ' draw the bound of the default area on the other one

        _Area(1).Draw(pe.Graphics, Me.Size)
        ' Area 0 is laid out in the width ending 5 pixels left of area 1's bounds. That makes it
        ' depend on area 1 having been drawn first.
        _Area(0).Draw(pe.Graphics, New Size(_Area(1).Bounds.X - 5, Me.Height))
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.DesignMode Then Return

        Dim l_i As Integer

        MyBase.OnMouseDown(e)

        ' Reset to the AreaIndex to the default area index
        If Not Checked Then _AreaIndex = _DefaultIndex

        ' Test with the bounds rectangle of every area
        ' The will contains the mouse click

        For l_i = 0 To _Area.GetUpperBound(0)
            If _Area(l_i).Bounds.Contains(e.X, e.Y) Then
                _AreaIndex = l_i
                Exit For
            End If
        Next
    End Sub

End Class
