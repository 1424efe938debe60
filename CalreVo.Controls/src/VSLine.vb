''' <summary>
''' Draws a separator line as a control, horizontal or vertical, with a text label before it when
''' horizontal. OnPaint chooses the drawing from Style: ColorFlat draws one line in ForeColor, while
''' Gray3D and Color3D first draw a white highlight offset by one or two pixels, then the main line
''' in DarkGray or ForeColor. Each property setter invalidates the control so a change repaints, and
''' the single reused pen is disposed with the control.
''' </summary>
Public Class VSLine

#Region " Variables Membres Contrôles "

    Public Enum VSLine_STYLE As Byte
        ColorFlat = 0
        Color3D = 1
        Gray3D = 2
        ' Name used by the program: a line drawn in its ForeColor with the 3D highlight.
        VSLine_BOLD = Color3D
    End Enum

#End Region

#Region " Variables Membres "

    ''' <summary>
    ''' One pen reused for every paint; its width and colour are set again in each OnPaint.
    ''' </summary>
    Private _Stylo As New Pen(Color.Black)

#End Region

#Region " Proprietes "

    <System.ComponentModel.Category("Ligne"), System.ComponentModel.Description("Epaisseur de la ligne")> _
    <System.ComponentModel.DefaultValue(1)> _
    Public Property Epaisseur() As Integer
        Get
            Return _Epaisseur
        End Get
        Set(ByVal Value As Integer)
            _Epaisseur = Value
            Me.Invalidate()
        End Set
    End Property
    Private _Epaisseur As Integer = 1

    <System.ComponentModel.Category("Ligne"), System.ComponentModel.Description("Style")> _
    <System.ComponentModel.DefaultValue(GetType(VSLine_STYLE), "Gray3D")> _
    Public Property Style() As VSLine_STYLE
        Get
            Return _Style
        End Get
        Set(ByVal Value As VSLine_STYLE)
            _Style = Value
            Me.Invalidate()
        End Set
    End Property
    Private _Style As VSLine_STYLE = VSLine_STYLE.Gray3D

    <System.ComponentModel.Category("Ligne"), System.ComponentModel.Description("Orientation")> _
    <System.ComponentModel.DefaultValue(GetType(Orientation), "Horizontal")> _
    Public Property Orientation() As Orientation
        Get
            Return _Orientation
        End Get
        Set(ByVal Value As Orientation)
            _Orientation = Value
            Me.Invalidate()
        End Set
    End Property
    Private _Orientation As Orientation = Orientation.Horizontal

    ''' <summary>
    ''' The text lives in the child label lbl_Text, which is only visible for horizontal lines.
    ''' </summary>
    <System.ComponentModel.DefaultValue(""), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return lbl_Text.Text
        End Get
        Set(ByVal Value As String)
            lbl_Text.Text = Value
            Invalidate()
        End Set
    End Property

#End Region

#Region " Constructeurs "

    ''' <summary>
    ''' TabStop is false so the line never takes keyboard focus, and ResizeRedraw repaints the whole
    ''' line whenever the control is resized.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.TabStop = False 'Fixe la propr. supérieure
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

#End Region

#Region " Traitements Spécifiques "

    Protected Overrides Sub OnPaint(ByVal p_pe As System.Windows.Forms.PaintEventArgs)

        Dim j As Short, l_W As Integer, l_H As Integer
        MyBase.OnPaint(p_pe)
        ' When docked, the right and bottom padding shorten the far end of the line.
        If Me.Dock = DockStyle.None Then
            l_W = Me.Width
            l_H = Me.Height
        Else
            l_W = Me.Width - Me.Padding.Right
            l_H = Me.Height - Me.Padding.Bottom
        End If
        lbl_Text.Visible = (_Orientation = Orientation.Horizontal)
        ' The label is centred vertically on the line; horizontal lines start at the label's width
        ' so they do not cross the text.
        lbl_Text.Top = (Me.Height \ 2) - (lbl_Text.Height \ 2)
        _Stylo.Width = _Epaisseur
        If _Style = VSLine_STYLE.Gray3D Or _Style = VSLine_STYLE.Color3D Then
            _Stylo.Color = Color.White
            ' Highlight offset is 1 pixel for thicknesses under 3, otherwise 2; with height 20 and
            ' thickness 4 the highlight runs at Y 12 below the main line at Y 10.
            j = CShort(IIf(_Epaisseur < 3, 1, 2))
            If _Orientation = Orientation.Horizontal Then
                ' The highlight starts 2 pixels later and the main line ends 2 pixels earlier, so
                ' the two lines are staggered at their ends.
                p_pe.Graphics.DrawLine(_Stylo, lbl_Text.Width + 2, Me.Height \ 2 + j, l_W, Me.Height \ 2 + j)
            Else
                p_pe.Graphics.DrawLine(_Stylo, Me.Width \ 2 + j, 2, Me.Width \ 2 + j, l_H)
            End If
            If _Style = VSLine_STYLE.Gray3D Then
                _Stylo.Color = Color.DarkGray
            Else
                _Stylo.Color = Me.ForeColor
            End If
            If _Orientation = Orientation.Horizontal Then
                p_pe.Graphics.DrawLine(_Stylo, lbl_Text.Width, Me.Height \ 2, l_W - 2, Me.Height \ 2)
            Else
                p_pe.Graphics.DrawLine(_Stylo, Me.Width \ 2, 0, Me.Width \ 2, l_H - 2)
            End If
        Else
            _Stylo.Color = Me.ForeColor
            If _Orientation = Orientation.Horizontal Then
                p_pe.Graphics.DrawLine(_Stylo, lbl_Text.Width, Me.Height \ 2, l_W, Me.Height \ 2)
            Else
                p_pe.Graphics.DrawLine(_Stylo, Me.Width \ 2, 0, Me.Width \ 2, l_H)
            End If
        End If

    End Sub

    Private Sub VSLine_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        _Stylo.Dispose()
    End Sub

#End Region

End Class
