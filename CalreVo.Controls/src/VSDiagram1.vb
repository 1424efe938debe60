' Draws a layered diagram control: a central box on level NbLevels - 2, top boxes on level 0 and
' bottom boxes on the last level, joined to the central box by links with right-angle elbows, plus
' stacked boxes drawn behind a header box of the same relation. Callers set NbLevels, call
' SetMaxRelation, then AddCentralBox, then the box methods, then the link methods, because regular
' links need both end boxes and stacking needs the header arrays. Every add and every geometry
' setter only clears _BoundsOK; the next OnPaint or Print runs f_SetBounds, which resizes and
' centres the control, places every box rectangle, then sets link anchors and break points.
' Content lives in four SortedLists keyed by strings, so key order decides left-to-right placement
' and anchor slots. OnMouseDown hit-tests boxes, then stack boxes, then links, updates selection
' and raises the click events.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms


''' <summary>
''' Contrôle diagramme a 'niveaux'
''' </summary>
Public Class VSDiagram1

    ''' <summary>
    ''' Keyed by the level-relation-id string from f_Format_Key_Box. A SortedList enumerates in key
    ''' order, so that string order fixes left-to-right placement within a level, e.g. "0-0-10"
    ''' comes before "0-0-9".
    ''' </summary>
    Private _Boxes As New SortedList 'Boites centrales et périphériques
    ''' <summary>
    ''' Keyed the same way as _Boxes. These boxes get no slot of their own on a level; f_SetBounds
    ''' lines them up behind the box whose Id_Box equals their Id_Box_StackHeader.
    ''' </summary>
    Private _StackBoxes As New SortedList 'Boites empilées dans _Boxes
    ''' <summary>
    ''' Keyed by f_Format_Key_Link. When one end is the central box, the key equals the other box's
    ''' key, so links enumerate in the same order as their boxes, and that order fixes which anchor
    ''' slot each link takes.
    ''' </summary>
    Private _Links As New SortedList 'Liens entres _Boxes
    ''' <summary>
    ''' Filled only by f_AddStackLink. GetLink searches it after _Links.
    ''' </summary>
    Private _StackLinks As New SortedList 'Liens entres _StackBoxes
    Private _CentralBoxLines As Integer 'Nb de lignes de texte dans la boite centrale
    Private _BoxLines As Integer 'Nb de lignes de texte dans les boites périphériques
    Private _BoxWidth As Integer 'Largeur des boites
    Private _BoxSpacing As Integer 'Espacement horizontal des boites
    Private _BoxTextAlignment As StringAlignment 'Alignement des lignes de textes dans les boites

    Private _LevelSpacing As Integer 'Espacement vertical entre 2 niveaux de boites
    Private _StackSpacing As Integer 'Espacement vertical entre 2 boites empilées
    Private _VerticalMargin As Integer 'Espace vertical en haut et bas du diagramme
    Private _HorizontalMargin As Integer 'Espace horizontal à gauche et droite du diagramme

    Private _BoxTopMargin As Integer
    Private _BoxBackColor As Color
    Private _BoxBorderColor As Color
    Private _LinkColor As Color
    Private _LinkExternColor As Color
    Private _LinkLabelBackColor As Color
    Private _LinkLabelForeColor As Color
    Private _LinkLabelBorderColor As Color
    Private _LinkLabelVisible As Boolean
    Private _LinkLabelWidth As Integer
    Private _LinkLabelHeight As Integer
    Private _LinkLabelOnArrow As Boolean
    Private _LinkSelectable As Boolean
    Private _ArrowHeight As Integer
    Private _ImageList As ImageList
    Private _NbLevels As Integer 'Nb de niveaux (2 ou 3)
    ''' <summary>
    ''' Rebuilt by each f_SetBounds run and indexed by level, so it is Nothing until the first
    ''' layout.
    ''' </summary>
    Private _BoxHeight() As Integer 'Hauteur des boites pour chaque niveau
    ''' <summary>
    ''' Every add and every geometry setter clears it. OnPaint and Print call f_SetBounds only while
    ''' it is False, so several changes cost one layout.
    ''' </summary>
    Private _BoundsOK As Boolean 'True si les bounds des boites sont à jour
    ''' <summary>
    ''' -1 means no central box yet. All four public link methods return Nothing while it is -1.
    ''' </summary>
    Private _Id_CentralBox As Integer 'Id de la boite centrale
    Private _StackExists As Boolean 'True s'il y a au moins une boite empilée derrière une autre
    ''' <summary>
    ''' Sized 0 to _Max_Relation by SetMaxRelation and indexed by relation id. A value of 0 means
    ''' that relation has no header yet, so a header box with id 0 cannot be told apart from an
    ''' empty slot.
    ''' </summary>
    Private _StackTopHeader() As Integer 'Contient tous les Id_Box en tête de pile niveau 0
    Private _StackBottomHeader() As Integer 'Idem niveau 1
    ''' <summary>
    ''' Stays -1 until SetMaxRelation runs. Any relation id above it gets a plain box with no
    ''' stacking, which with -1 covers every relation id of 0 or more.
    ''' </summary>
    Private _Max_Relation As Integer 'Nb de types de relations ascendantes ou descendantes. Limitation des boites possédant des boites empilées
    ''' <summary>
    ''' Hidden again at the start of every mouse down.
    ''' </summary>
    Private _ToolTip As New ToolTip

#Region "Créateur"

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le Concepteur de formulaire Windows.
        InitializeComponent()

        'ajoutez une initialisation après l'appel InitializeComponent()
        InitializeProperties()

    End Sub

    Private Sub InitializeProperties()
        ' UserPaint with AllPaintingInWmPaint and DoubleBuffer makes OnPaint draw everything off
        ' screen. This reduces flicker on the Invalidate calls made after each click.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        _NbLevels = 3
        _CentralBoxLines = 3
        _BoxLines = 3
        _BoxWidth = 150
        _BoxSpacing = 30
        _LevelSpacing = 50
        _StackSpacing = 2
        _VerticalMargin = 50
        _HorizontalMargin = 50
        _BoxTextAlignment = StringAlignment.Near
        _BoxBackColor = Color.White
        _BoxBorderColor = Color.Black
        _LinkColor = Color.Black
        _LinkLabelForeColor = Color.Black
        _LinkLabelBackColor = Color.White
        _LinkLabelBorderColor = Color.White
        _LinkLabelVisible = True
        _LinkLabelWidth = 30
        _LinkLabelHeight = 18
        _LinkLabelOnArrow = False
        _LinkSelectable = True
        _ArrowHeight = 0
        _ImageList = Nothing
        _StackExists = False
        _BoundsOK = False
        ' With these -1 values and the empty header arrays, link methods refuse to run and every
        ' stack request falls back to a plain box until AddCentralBox and SetMaxRelation are
        ' called.
        _Id_CentralBox = -1
        _Max_Relation = -1
        ReDim _StackTopHeader(-1)
        ReDim _StackBottomHeader(-1)
    End Sub

#End Region

#Region "Propriétés"

    ''' <summary>
    ''' Nombre de niveaux (2 ou 3)
    ''' </summary>
    <Category("Diagram"), DefaultValue(3), Description("Nombre de niveaux (2 ou 3).")> _
    Public Property NbLevels() As Integer
        Get
            Return _NbLevels
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 2 to 3 are ignored, and so is a change while the diagram holds boxes,
            ' since their levels are fixed when added (Clear empties the diagram first).
            If Value >= 2 AndAlso Value <= 3 AndAlso (Value = _NbLevels OrElse _Boxes.Count = 0) Then
                _NbLevels = Value
                _BoundsOK = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the level with the most boxes uses this exact spacing. f_SetBounds spreads the boxes of
    ''' every other level evenly across the full control width.
    ''' </summary>
    <Category("Diagram"), DefaultValue(30), Description("Espacement horizontal minimal entre 2 boites.")> _
    Public Property BoxSpacing() As Integer
        Get
            Return _BoxSpacing
        End Get
        Set(ByVal Value As Integer)
            ' The setter does not call Invalidate. The new spacing appears at the next repaint,
            ' when OnPaint sees _BoundsOK False and runs f_SetBounds again.
            _BoxSpacing = Value
            _BoundsOK = False
        End Set
    End Property

    <Category("Diagram"), DefaultValue(50), Description("Espacement vertical entre 2 niveaux.")> _
    Public Property LevelSpacing() As Integer
        Get
            Return _LevelSpacing
        End Get
        Set(ByVal Value As Integer)
            _LevelSpacing = Value
            _BoundsOK = False
        End Set
    End Property

    ''' <summary>
    ''' Added to each gap between levels and to every elbow offset. Raising it by 10 grows the
    ''' control height by (NbLevels - 1) * 10.
    ''' </summary>
    <Category("Diagram"), DefaultValue(0), Description("Hauteur des flêches (les liens entre 'LevelSpacing' et les boites).")> _
    Public Property ArrowHeight() As Integer
        Get
            Return _ArrowHeight
        End Get
        Set(ByVal Value As Integer)
            _ArrowHeight = Value
            _BoundsOK = False
        End Set
    End Property

    ''' <summary>
    ''' Used both for the gap between stacked boxes and for the room reserved above level 0 and
    ''' below the other levels for stacks.
    ''' </summary>
    <Category("Diagram"), DefaultValue(2), Description("Espacement vertical entre 2 boites empilées.")> _
    Public Property StackSpacing() As Integer
        Get
            Return _StackSpacing
        End Get
        Set(ByVal Value As Integer)
            _StackSpacing = Value
            _BoundsOK = False
        End Set
    End Property

    <Category("Diagram"), DefaultValue(50), Description("Marge en haut et en bas du diagramme.")> _
    Public Property VerticalMargin() As Integer
        Get
            Return _VerticalMargin
        End Get
        Set(ByVal Value As Integer)
            _VerticalMargin = Value
            _BoundsOK = False
        End Set
    End Property

    <Category("Diagram"), DefaultValue(50), Description("Marge à gauche et à droite du diagramme.")> _
    Public Property HorizontalMargin() As Integer
        Get
            Return _HorizontalMargin
        End Get
        Set(ByVal Value As Integer)
            _HorizontalMargin = Value
            _BoundsOK = False
        End Set
    End Property

    <Category("Diagram"), DefaultValue(GetType(ImageList), Nothing), Description("Le contrôle ImageList associé.")> _
    Public Property ImageList() As ImageList
        Get
            Return _ImageList
        End Get
        Set(ByVal Value As ImageList)
            _ImageList = Value
        End Set
    End Property

    <Category("Box"), DefaultValue(3), Description("Nombre de lignes de textes dans la boite centrale.")> _
    Public Property CentralBoxLines() As Integer
        Get
            Return _CentralBoxLines
        End Get
        Set(ByVal Value As Integer)
            ' Only 1 to 5 is accepted; any other value is ignored. Boxes already added keep the
            ' TextLines they were given, while the level height follows the new value at the next
            ' layout.
            If Value > 0 And Value < 6 Then
                _CentralBoxLines = Value
                _BoundsOK = False
            End If
        End Set
    End Property

    <DefaultValue(3), Description("Nombre de lignes de textes dans les boites périphériques."), Category("Box")> _
    Public Property BoxLines() As Integer
        Get
            Return _BoxLines
        End Get
        Set(ByVal Value As Integer)
            If Value > 0 And Value < 6 Then
                _BoxLines = Value
                _BoundsOK = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indexed by level and filled only by f_SetBounds. It reads Nothing before the first paint or
    ''' print.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> ReadOnly Property BoxHeight() As Integer()
        Get
            Return _BoxHeight
        End Get
    End Property

    <Category("Box"), DefaultValue(150), Description("Largeur d'une boite.")> _
    Public Property BoxWidth() As Integer
        Get
            Return _BoxWidth
        End Get
        Set(ByVal Value As Integer)
            _BoxWidth = Value
            _BoundsOK = False
        End Set
    End Property

    <DefaultValue(GetType(Color), "White"), Description("Couleur de fond des boites."), Category("Box")> _
    Public Property BoxBackColor() As Color
        Get
            Return _BoxBackColor
        End Get
        Set(ByVal Value As Color)
            ' f_AddBox and f_AddStackBox copy this colour into each new box. The setter does not
            ' touch boxes already in the diagram.
            _BoxBackColor = Value
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(Color), "Black"), Description("Couleur de bordure des boites.")> _
    Public Property BoxBorderColor() As Color
        Get
            Return _BoxBorderColor
        End Get
        Set(ByVal Value As Color)
            _BoxBorderColor = Value
        End Set
    End Property

    <Category("Box"), DefaultValue(GetType(StringAlignment), "Near"), Description("Alignement des lignes de texte dans les boites.")> _
    Public Property BoxTextAlignment() As StringAlignment
        Get
            Return _BoxTextAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _BoxTextAlignment = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(30), Description("Largeur d'une étiquette de lien.")> _
    Public Property LinkLabelWidth() As Integer
        Get
            Return _LinkLabelWidth
        End Get
        Set(ByVal Value As Integer)
            _LinkLabelWidth = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(18), Description("Hauteur d'une étiquette de lien.")> _
    Public Property LinkLabelHeight() As Integer
        Get
            Return _LinkLabelHeight
        End Get
        Set(ByVal Value As Integer)
            _LinkLabelHeight = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(True), Description("Indique si les étiquettes de lien sont visibles.")> _
   Public Property LinkLabelVisible() As Boolean
        Get
            Return _LinkLabelVisible
        End Get
        Set(ByVal Value As Boolean)
            _LinkLabelVisible = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(False), Description("Indique si les étiquettes sont affichées par dessus les flêches.")> _
    Public Property LinkLabelOnArrow() As Boolean
        Get
            Return _LinkLabelOnArrow
        End Get
        Set(ByVal Value As Boolean)
            _LinkLabelOnArrow = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(GetType(Color), "Black"), Description("Couleur de texte des étiquettes de lien.")> _
    Public Property LinkLabelForeColor() As Color
        Get
            Return _LinkLabelForeColor
        End Get
        Set(ByVal Value As Color)
            _LinkLabelForeColor = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(GetType(Color), "White"), Description("Couleur de fond des étiquettes de lien.")> _
    Public Property LinkLabelBackColor() As Color
        Get
            Return _LinkLabelBackColor
        End Get
        Set(ByVal Value As Color)
            _LinkLabelBackColor = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(GetType(Color), "White"), Description("Couleur de bordure des étiquettes de lien.")> _
    Public Property LinkLabelBorderColor() As Color
        Get
            Return _LinkLabelBorderColor
        End Get
        Set(ByVal Value As Color)
            _LinkLabelBorderColor = Value
        End Set
    End Property

    <Category("Link"), DefaultValue(True), Description("Indique si les liens sont sélectionnables.")> _
    Public Property LinkSelectable() As Boolean
        Get
            Return _LinkSelectable
        End Get
        Set(ByVal Value As Boolean)
            _LinkSelectable = Value
        End Set
    End Property

    ''' <summary>
    ''' Becomes True when the first stacked box is added, and only Clear resets it.
    ''' </summary>
    ReadOnly Property StackExists() As Boolean
        Get
            Return _StackExists
        End Get
    End Property

#End Region

#Region "Membres privés"

    ''' <summary>
    ''' Lays out the whole diagram. It computes each level's box height, counts boxes and the
    ''' deepest stack per level, sizes the control to the widest level, and centres it in its
    ''' parent. It then walks _Boxes in key order, giving each box a rectangle, a symmetry index and
    ''' an elbow height, and placing its stacked boxes. Finally it hands off to the 2- or 3-level
    ''' link placer. Because it changes Width, Height, Left and Top, running it also moves the
    ''' control.
    ''' </summary>
    Private Sub f_SetBounds()
        Dim vBox, vStackBox As VSDiagramBox
        Dim vBoxesLevel() As Integer 'Nb de boites par niveau
        Dim vBoxesStackMaxLevel() As Integer 'Nb maxi de boites empilées par niveau
        Dim vBoxSpacing() As Integer
        Dim i, vHeight As Integer
        Dim vNbMaxBoxesLevel As Integer
        Dim vLinkBreakSpacing() As Integer 'Espacement entre les ruptures de liens pour un niveau
        Dim vAnchorTop As Integer 'Accroche de la boite la plus haute de chaque niveau
        Dim vSymetry() As Integer 'Indique si la premiere boite du niveau doit être decalée ou pas
        Dim vEvenBoxLevel() As Boolean 'Indique si le niveau comporte un nombre pair de boites
        Dim vMoveUp As Integer
        Dim vEnumBox As IDictionaryEnumerator
        Dim vEnumLink As IDictionaryEnumerator
        Dim vAnchorLeft() As Integer
        Dim vStackSpacing() As Integer

        ' Despite its name, vEnumLink walks _StackBoxes. It is reset for each box so that every
        ' box scans all stacked boxes.
        vEnumBox = _Boxes.GetEnumerator
        vEnumLink = _StackBoxes.GetEnumerator
        ' All per-level arrays are rebuilt at the current NbLevels, so no value from a previous
        ' layout survives.
        ReDim _BoxHeight(_NbLevels - 1)
        ReDim vBoxesLevel(_NbLevels - 1)
        ReDim vBoxSpacing(_NbLevels - 1)
        ReDim vLinkBreakSpacing(_NbLevels - 1)
        ReDim vAnchorLeft(_NbLevels - 1)
        ReDim vSymetry(_NbLevels - 1)
        ReDim vEvenBoxLevel(_NbLevels - 1)
        ReDim vBoxesStackMaxLevel(_NbLevels - 1)
        ReDim vStackSpacing(_NbLevels - 1)
        For i = 0 To _NbLevels - 1
            vBoxesLevel(i) = 0
            vBoxSpacing(i) = 0
            vAnchorLeft(i) = 0
            vLinkBreakSpacing(i) = 0
            vSymetry(i) = 0
            vEvenBoxLevel(i) = False
            vBoxesStackMaxLevel(i) = 0
            vStackSpacing(i) = 0
        Next
        vNbMaxBoxesLevel = 0
        vHeight = 0
        ' Height is lines * (Font.Height + 2) + 3. With Font.Height 13 and 3 lines that is 3 * 15
        ' + 3 = 48. The central box is on level 0 with 2 levels and on level 1 with 3, matching
        ' AddCentralBox.
        Select Case _NbLevels
            Case 2
                _BoxHeight(0) = _CentralBoxLines * (Font.Height + 2) + 3
                _BoxHeight(1) = _BoxLines * (Font.Height + 2) + 3
            Case Else
                _BoxHeight(0) = _BoxLines * (Font.Height + 2) + 3
                _BoxHeight(1) = _CentralBoxLines * (Font.Height + 2) + 3
                _BoxHeight(2) = _BoxLines * (Font.Height + 2) + 3
        End Select
        ' One pass counts boxes per level and keeps the largest NbBoxesStack found on each level.
        While vEnumBox.MoveNext
            vBox = vEnumBox.Value
            vBoxesLevel(vBox.Level) += 1
            If vBox.NbBoxesStack > vBoxesStackMaxLevel(vBox.Level) Then vBoxesStackMaxLevel(vBox.Level) = vBox.NbBoxesStack
        End While
        For i = 0 To _NbLevels - 1
            If vBoxesLevel(i) > vNbMaxBoxesLevel Then vNbMaxBoxesLevel = vBoxesLevel(i)
            ' Dividing with / gives a fraction for odd counts, so the two sides match only for
            ' even counts, including 0.
            If vBoxesLevel(i) / 2 = vBoxesLevel(i) \ 2 Then vEvenBoxLevel(i) = True
            ' Each level reserves room for its deepest stack. With a height of 48, StackSpacing 2
            ' and two stacked boxes, this adds 48 + 50 * 2 = 148.
            vHeight += _BoxHeight(i) + (_BoxHeight(i) + _StackSpacing) * vBoxesStackMaxLevel(i)
        Next
        ' With 3 levels of height 48, no stacks and the defaults, the height is 144 + 2 * (50 + 0)
        ' + 100 = 344.
        Me.Height = vHeight + (_NbLevels - 1) * (_LevelSpacing + _ArrowHeight) + 2 * _VerticalMargin
        If vNbMaxBoxesLevel = 0 Then
            Me.Width = 2 * _HorizontalMargin
        Else
            ' The widest level sets the width. Four boxes with the defaults give 4 * 150 + 3 * 30
            ' + 2 * 50 = 790. An empty diagram is just the two margins.
            Me.Width = vNbMaxBoxesLevel * _BoxWidth + (vNbMaxBoxesLevel - 1) * _BoxSpacing + 2 * _HorizontalMargin
        End If
        ' Centres the control inside its parent when the parent is larger, otherwise pins it at 0
        ' on that axis.
        If Me.Parent IsNot Nothing Then
            If Me.Parent.Width > Me.Width Then
                Me.Left = (Me.Parent.Width - Me.Width) \ 2
            Else
                Me.Left = 0
            End If
            If Me.Parent.Height > Me.Height Then
                Me.Top = (Me.Parent.Height - Me.Height) \ 2
            Else
                Me.Top = 0
            End If
        End If

        ' Level 0 stacks grow upward, so level 0 starts below the top margin plus room for its
        ' deepest stack.
        vAnchorTop = _VerticalMargin + (_BoxHeight(0) + _StackSpacing) * vBoxesStackMaxLevel(0)
        For i = 0 To _NbLevels - 1
            ' The widest level starts at the margin. Any other level splits the free width into n
            ' + 1 equal gaps; in a width of 790, 2 boxes get (790 - 300) \ 3 = 163, so they sit at
            ' x 163 and 476.
            If vBoxesLevel(i) = vNbMaxBoxesLevel Then
                vBoxSpacing(i) = _BoxSpacing
                vAnchorLeft(i) = _HorizontalMargin
            Else
                vBoxSpacing(i) = (Me.Width - vBoxesLevel(i) * _BoxWidth) \ (vBoxesLevel(i) + 1)
                vAnchorLeft(i) = vBoxSpacing(i)
            End If
            ' Despite its name, vStackSpacing(i) holds the top y of level i.
            vStackSpacing(i) = vAnchorTop
            ' Seeds the symmetry index at -(n \ 2): -2 for 4 or 5 boxes, -1 for 2 or 3 boxes.
            vSymetry(i) = vBoxesLevel(i) \ 2 * -1
            ' Splits the level gap into steps for elbows. With LevelSpacing 50 and 5 boxes, 50 \
            ' (2 + 1) = 16.
            vLinkBreakSpacing(i) = _LevelSpacing \ (vBoxesLevel(i) \ 2 + 1)
            ' The next level starts below this one's boxes, the level gap and the arrow height.
            ' Stacks on the last level take room already counted in the control height.
            vAnchorTop += _BoxHeight(i) + _LevelSpacing + _ArrowHeight
        Next
        vEnumBox.Reset()

        While vEnumBox.MoveNext 'Affectation des points d'ancage et calcul de l'espacement des ancrages
            vBox = vEnumBox.Value
            ' Every box on a level shares the level's top y, width and height; only x changes,
            ' advancing by box width plus spacing.
            vBox.Rect = New Rectangle(vAnchorLeft(vBox.Level), vStackSpacing(vBox.Level), _BoxWidth, _BoxHeight(vBox.Level))
            vBox.Symetry = vSymetry(vBox.Level)
            ' The elbow distance grows with distance from the centre. For 5 boxes with step 16,
            ' the symmetries -2 to 2 give 32, 16, 0, 16, 32, so outer links bend farther out and
            ' the paths nest without crossing.
            vBox.LinkBreakHeight = vLinkBreakSpacing(vBox.Level) * System.Math.Abs(vSymetry(vBox.Level))
            ' Links are spread evenly along the box edge. A width of 150 with 2 incoming links
            ' gives a spacing of 50, so the anchors are at 50 and 100.
            vBox.AnchorSpacingIn = _BoxWidth \ (vBox.NbLinksIn + 1)
            vBox.AnchorSpacingOut = _BoxWidth \ (vBox.NbLinksOut + 1)
            ' The slots restart at the first anchor on every layout. The link placers advance them
            ' per link, so without this reset a second layout would carry on past the box edge.
            vBox.LinkAnchorIn = vBox.AnchorSpacingIn
            vBox.LinkAnchorOut = vBox.AnchorSpacingOut

            vEnumLink.Reset()
            ' Stacked boxes on level 0 pile upward above their header; on any other level they
            ' pile downward below it.
            If vBox.Level = 0 Then
                vAnchorTop = vBox.Rect.Top - _BoxHeight(vBox.Level) - _StackSpacing
                vMoveUp = 0 - _BoxHeight(vBox.Level) - _StackSpacing
            Else
                vAnchorTop = vBox.Rect.Bottom + _StackSpacing
                vMoveUp = _BoxHeight(vBox.Level) + _StackSpacing
            End If
            While vEnumLink.MoveNext 'Dimensionements des boites empilées
                vStackBox = vEnumLink.Value
                ' Stacked boxes are matched to a header by box id alone and placed in _StackBoxes
                ' key order.
                If vStackBox.Id_Box_StackHeader = vBox.Id_Box Then
                    vStackBox.Rect = New Rectangle(vAnchorLeft(vBox.Level), vAnchorTop, _BoxWidth, _BoxHeight(vBox.Level))
                    vAnchorTop += vMoveUp
                End If
            End While

            ' Moves this level's x cursor to the next box slot.
            vAnchorLeft(vBox.Level) += _BoxWidth + vBoxSpacing(vBox.Level)
            ' Steps the symmetry index and skips 0 for even counts. Four boxes get -2, -1, 1, 2
            ' and three boxes get -1, 0, 1, so only the middle box of an odd-sized level gets 0.
            If vSymetry(vBox.Level) = -1 Then
                If vEvenBoxLevel(vBox.Level) = True Then
                    vSymetry(vBox.Level) = 1
                Else
                    vSymetry(vBox.Level) = 0
                End If
            Else
                vSymetry(vBox.Level) += 1
            End If
        End While
        ' Box rectangles and anchor slots must be set before this call, because both placers read
        ' them.
        If _NbLevels = 2 Then
            f_SetLocationLinks_2_Levels()
        Else
            f_SetLocationLinks_3_Levels()
        End If
        _BoundsOK = True
    End Sub

    ''' <summary>
    ''' Places links for 2 levels, always from box1 on the upper level to box2 below. Each link
    ''' leaves box1's bottom at its next out slot and enters box2's top at its next in slot, with an
    ''' elbow at a height set by box2's symmetry.
    ''' </summary>
    Private Sub f_SetLocationLinks_2_Levels()
        Dim vLink As VSDiagramLink
        Dim vEnumLink As IDictionaryEnumerator
        Dim vBox1, vBox2 As VSDiagramBox
        Dim i As Integer

        vEnumLink = _Links.GetEnumerator()
        While vEnumLink.MoveNext 'Pose des points d'accroches et des points des ruptures de liens
            vLink = vEnumLink.Value
            vBox1 = _Boxes(vLink.Key_Box1)
            vBox2 = _Boxes(vLink.Key_Box2)
            vLink.Anchor1 = New Point(vBox1.X + vBox1.LinkAnchorOut, vBox1.Y + _BoxHeight(vBox1.Level))
            vLink.Anchor2 = New Point(vBox2.X + vBox2.LinkAnchorIn, vBox2.Y)
            ' A box2 with symmetry 0 lines up with the centre, so the end is moved under the
            ' start. This gives a straight vertical line, with both breaks equal to the anchors.
            If vBox2.Symetry = 0 Then
                vLink.Anchor2 = New Point(vLink.Anchor1.X, vLink.Anchor2.Y)
                vLink.Break1 = vLink.Anchor1
                vLink.Break2 = vLink.Anchor2
            Else
                ' The horizontal segment sits above box2 by its elbow height. With box2 at y 148
                ' and an elbow height of 32, it runs at y 116; an inner box with 16 gives y 132.
                i = vBox2.Y - vBox2.LinkBreakHeight - _ArrowHeight
                vLink.Break1 = New Point(vLink.Anchor1.X, i)
                vLink.Break2 = New Point(vLink.Anchor2.X, i)
            End If
            ' Each link takes the next slot, so a box's links fan out along its edge in link key
            ' order.
            vBox1.LinkAnchorOut += vBox1.AnchorSpacingOut
            vBox2.LinkAnchorIn += vBox2.AnchorSpacingIn
        End While
    End Sub

    ''' <summary>
    ''' Places links for 3 levels. A top link runs from a level 0 box down into the central box; a
    ''' bottom link runs from the central box down to a level 2 box. The elbow height comes from
    ''' whichever end is the outer box.
    ''' </summary>
    Private Sub f_SetLocationLinks_3_Levels()
        Dim vLink As VSDiagramLink
        Dim vEnumLink As IDictionaryEnumerator
        Dim vBox1, vBox2 As VSDiagramBox
        Dim i As Integer

        vEnumLink = _Links.GetEnumerator()
        While vEnumLink.MoveNext 'Pose des points d'accroches et des points des ruptures de liens
            vLink = vEnumLink.Value
            vBox1 = _Boxes(vLink.Key_Box1)
            vBox2 = _Boxes(vLink.Key_Box2)
            vLink.Anchor1 = New Point(vBox1.X + vBox1.LinkAnchorOut, vBox1.Y + _BoxHeight(vBox1.Level))
            vLink.Anchor2 = New Point(vBox2.X + vBox2.LinkAnchorIn, vBox2.Y)
            ' When the outer box has symmetry 0, the central end's slot is kept and the outer end
            ' moves over it, giving a straight vertical line.
            If vBox1.Symetry = 0 AndAlso vBox1.Level = 0 Then
                vLink.Anchor1 = New Point(vLink.Anchor2.X, vLink.Anchor1.Y)
                vLink.Break1 = vLink.Anchor1
                vLink.Break2 = vLink.Anchor2
            ElseIf vBox2.Symetry = 0 AndAlso vBox2.Level = 2 Then
                vLink.Anchor2 = New Point(vLink.Anchor1.X, vLink.Anchor2.Y)
                vLink.Break1 = vLink.Anchor1
                vLink.Break2 = vLink.Anchor2
            Else
                ' Top links bend below the top box by its elbow height: with its bottom at 98 and
                ' 32, the segment runs at y 130. Bottom links bend above box2, as in the 2-level
                ' case.
                If vBox1.Level = 0 Then
                    i = vBox1.Y + _BoxHeight(vBox1.Level) + vBox1.LinkBreakHeight + _ArrowHeight
                Else
                    i = vBox2.Y - vBox2.LinkBreakHeight - _ArrowHeight
                End If
                vLink.Break1 = New Point(vLink.Anchor1.X, i)
                vLink.Break2 = New Point(vLink.Anchor2.X, i)
            End If
            vBox1.LinkAnchorOut += vBox1.AnchorSpacingOut
            vBox2.LinkAnchorIn += vBox2.AnchorSpacingIn
        End While
    End Sub

    ''' <summary>
    ''' Clears the selection on boxes, stacked boxes and regular links; _StackLinks are left
    ''' unchanged.
    ''' </summary>
    Private Sub f_UnSelectAll()
        Dim vEnum, vEnumStack, vEnumLink As IDictionaryEnumerator
        Dim vBox As VSDiagramBox
        Dim vLink As VSDiagramLink

        vEnum = _Boxes.GetEnumerator
        vEnumStack = _StackBoxes.GetEnumerator
        vEnumLink = _Links.GetEnumerator
        While vEnum.MoveNext
            vBox = vEnum.Value
            vBox.Selected = False
        End While
        While vEnumStack.MoveNext
            vBox = vEnumStack.Value
            vBox.Selected = False
        End While
        While vEnumLink.MoveNext
            vLink = vEnumLink.Value
            vLink.Selected = False
        End While
    End Sub

    ''' <summary>
    ''' Joins level, relation and box id with hyphens, e.g. level 0, relation 2, box 17 gives
    ''' "0-2-17". The same id under another relation or level is a different box.
    ''' </summary>
    Private Function f_Format_Key_Box(ByVal p_Level As Integer, _
                                      ByVal p_Id_Relation As Integer, _
                                      ByVal p_Id_Box As Integer) As String
        Return p_Level.ToString(0) & "-" & p_Id_Relation.ToString(0) & "-" & p_Id_Box.ToString
    End Function

    ''' <summary>
    ''' With box 17 under relation 2 linked up to the central box, the key is just "0-2-17". A link
    ''' that touches no central box gets "key1/key2".
    ''' </summary>
    Private Function f_Format_Key_Link(ByVal p_Id_Box1 As Integer, _
                                   ByVal p_Id_Box2 As Integer, _
                                   ByVal p_Key_Box1 As String, _
                                   ByVal p_Key_Box2 As String) As String
        'if id_central_box = p_id_box1, we use only the key of box 2
        'if id_central_box = p_id_box2, we use only the key of box 1
        'otherwise, we use the keys of box 1 and box 2
        If p_Id_Box1 = _Id_CentralBox Then Return p_Key_Box2
        If p_Id_Box2 = _Id_CentralBox Then Return p_Key_Box1
        Return p_Key_Box1 & "/" & p_Key_Box2
    End Function

    ''' <summary>
    ''' Creates a box and registers it under its level-relation-id key. It copies the control's
    ''' current font, colours, width and alignment into the box, and returns Nothing if the key
    ''' already exists.
    ''' </summary>
    Private Function f_AddBox(ByVal p_Level As Integer, _
                              ByVal p_Id_Relation As Integer, _
                              ByVal p_Id_Box As Integer, _
                              ByVal p_IsCentralBox As Boolean) As VSDiagramBox
        Dim vKey As String
        Dim vBox As VSDiagramBox

        vKey = f_Format_Key_Box(p_Level, p_Id_Relation, p_Id_Box)
        If _Boxes.ContainsKey(vKey) Then Return Nothing 'Pour éviter les doublons

        vBox = New VSDiagramBox(Me, vKey, p_Level, p_Id_Box)
        With vBox
            .Font = Font
            .Width = _BoxWidth
            .ForeColor = ForeColor
            .BackColor = _BoxBackColor
            .ContainerBackColor = BackColor
            .BorderColor = _BoxBorderColor
            ' Only the central box uses CentralBoxLines; every other box, stacked ones included,
            ' uses BoxLines.
            .TextLines = IIf(p_IsCentralBox, _CentralBoxLines, _BoxLines)
            .TextAlignment = _BoxTextAlignment
        End With
        _Boxes.Add(vKey, vBox)
        _BoundsOK = False
        Return vBox
    End Function

    ''' <summary>
    ''' Adds a box behind an existing header of the same level and relation. It returns Nothing for
    ''' a duplicate key or when no header with that key is in _Boxes.
    ''' </summary>
    Private Function f_AddStackBox(ByVal p_Level As Integer, _
                                   ByVal p_Id_Relation As Integer, _
                                   ByVal p_Id_Box As Integer, _
                                   ByVal p_Id_Box_StackHeader As Integer) As VSDiagramBox
        Dim vKey, vKey_StackHeader As String
        Dim vBox As VSDiagramBox

        vKey = f_Format_Key_Box(p_Level, p_Id_Relation, p_Id_Box)
        If _StackBoxes.ContainsKey(vKey) Then Return Nothing 'Pour éviter les doublons

        vKey_StackHeader = f_Format_Key_Box(p_Level, p_Id_Relation, p_Id_Box_StackHeader)
        If Not _Boxes.ContainsKey(vKey_StackHeader) Then Return Nothing 'C'est la boite "source" dans la pile qui n'existe plus...

        vBox = New VSDiagramBox(Me, vKey, p_Level, p_Id_Box)
        With vBox
            .Id_Box_StackHeader = p_Id_Box_StackHeader 'Id de la *boite* en tête de pile
            .Font = Font
            .Width = _BoxWidth
            .ForeColor = ForeColor
            .BackColor = _BoxBackColor
            .ContainerBackColor = BackColor
            .BorderColor = _BoxBorderColor
            .TextLines = _BoxLines
            .TextAlignment = _BoxTextAlignment
        End With
        _StackBoxes.Add(vKey, vBox)
        ' Raises the header's stack counter, and f_SetBounds reads the header's NbBoxesStack when
        ' reserving room for stacks.
        CType(_Boxes.Item(vKey_StackHeader), VSDiagramBox).IncBoxesStack() 'Boites empilées dans la boite
        _StackExists = True
        _BoundsOK = False
        Return vBox
    End Function

    ''' <summary>
    ''' Adds a regular link between two boxes already in _Boxes. The caller's flag decides which end
    ''' keeps relation 0 in its key, since the central box is always added with relation 0.
    ''' </summary>
    Public Function f_AddLink(ByVal p_Id_Link As Integer, _
                              ByVal p_Level1 As Integer, _
                              ByVal p_Id_Box1 As Integer, _
                              ByVal p_Level2 As Integer, _
                              ByVal p_Id_Box2 As Integer, _
                              ByVal p_Id_Relation As Integer, _
                              ByVal p_IsTopLink As Boolean) As VSDiagramLink
        Dim vKey, vKey_Box1, vKey_Box2 As String
        Dim vLink As VSDiagramLink

        ' The central box is box2 for top links and box1 for bottom links, so the central end's
        ' key always uses relation 0.
        If p_IsTopLink Then
            'Nouvelle relation niveau inférieur avec la boite centrale
            vKey_Box1 = f_Format_Key_Box(p_Level1, p_Id_Relation, p_Id_Box1)
            'Concaténation de l'id_box pour ne pas écraser la relation ascendante
            vKey_Box2 = f_Format_Key_Box(p_Level2, 0, p_Id_Box2)
        Else
            'Relation ascendante
            vKey_Box1 = f_Format_Key_Box(p_Level1, 0, p_Id_Box1)
            'Concaténation de l'id_box pour ne pas écraser la nouvelle relation descendante
            vKey_Box2 = f_Format_Key_Box(p_Level2, p_Id_Relation, p_Id_Box2)
        End If
        ' Returns Nothing unless both boxes exist with exactly these keys, so boxes must be added
        ' before their links.
        If Not _Boxes.ContainsKey(vKey_Box1.ToString) Or Not _Boxes.ContainsKey(vKey_Box2.ToString) Then Return Nothing

        vKey = f_Format_Key_Link(p_Id_Box1, p_Id_Box2, vKey_Box1, vKey_Box2)
        ' The same box pair and relation cannot be linked twice.
        If _Links.ContainsKey(vKey) Then Return Nothing

        vLink = New VSDiagramLink(Me, vKey, p_Id_Link)
        With vLink
            .Id_Box1 = p_Id_Box1
            .Id_Box2 = p_Id_Box2
            .Key_Box1 = vKey_Box1
            .Key_Box2 = vKey_Box2
            .LinkColor = Color.Black
            .IsTopLink = p_IsTopLink
        End With
        _Links.Add(vKey, vLink)
        ' These counters decide how many anchor slots each box edge gets at layout time.
        CType(_Boxes.Item(vKey_Box1), VSDiagramBox).IncLinksOut()
        CType(_Boxes.Item(vKey_Box2), VSDiagramBox).IncLinksIn()
        _BoundsOK = False
        Return vLink
    End Function

    ''' <summary>
    ''' Adds a link into _StackLinks. Unlike f_AddLink, it does not require the boxes to exist; it
    ''' raises the stack link counter on whichever collection holds each key, and on neither if the
    ''' key is absent.
    ''' </summary>
    Public Function f_AddStackLink(ByVal p_Id_Link As Integer, _
                                   ByVal p_Level1 As Integer, _
                                   ByVal p_Id_Box1 As Integer, _
                                   ByVal p_Level2 As Integer, _
                                   ByVal p_Id_Box2 As Integer, _
                                   ByVal p_Id_Relation As Integer, _
                                   ByVal p_IsTopLink As Boolean) As VSDiagramLink
        Dim vKey, vKey_Box1, vKey_Box2 As String
        Dim vLink As VSDiagramLink

        If p_IsTopLink Then
            'Nouvelle relation niveau inférieur avec la boite centrale
            vKey_Box1 = f_Format_Key_Box(p_Level1, p_Id_Relation, p_Id_Box1)
            'Concaténation de l'id_box pour ne pas écraser la relation ascendante
            vKey_Box2 = f_Format_Key_Box(p_Level2, 0, p_Id_Box2)
        Else
            'Relation ascendante
            vKey_Box1 = f_Format_Key_Box(p_Level1, 0, p_Id_Box1)
            'Concaténation de l'id_box pour ne pas écraser la nouvelle relation descendante
            vKey_Box2 = f_Format_Key_Box(p_Level2, p_Id_Relation, p_Id_Box2)
        End If

        vKey = f_Format_Key_Link(p_Id_Box1, p_Id_Box2, vKey_Box1, vKey_Box2)
        If _StackLinks.ContainsKey(vKey) Then Return Nothing

        vLink = New VSDiagramLink(Me, vKey, p_Id_Link)
        With vLink
            .Id_Box1 = p_Id_Box1
            .Id_Box2 = p_Id_Box2
            .Key_Box1 = vKey_Box1
            .Key_Box2 = vKey_Box2
            .LinkColor = Color.Black
            .IsTopLink = p_IsTopLink
        End With
        _StackLinks.Add(vKey, vLink)
        If _Boxes.ContainsKey(vKey_Box1.ToString) Then
            CType(_Boxes.Item(vKey_Box1), VSDiagramBox).IncStackLinksOut()
        ElseIf _StackBoxes.ContainsKey(vKey_Box1.ToString) Then
            CType(_StackBoxes.Item(vKey_Box1), VSDiagramBox).IncStackLinksOut()
        End If
        If _Boxes.ContainsKey(vKey_Box2.ToString) Then
            CType(_Boxes.Item(vKey_Box2), VSDiagramBox).IncStackLinksIn()
        ElseIf _StackBoxes.ContainsKey(vKey_Box2.ToString) Then
            CType(_StackBoxes.Item(vKey_Box2), VSDiagramBox).IncStackLinksIn()
        End If
        _BoundsOK = False
        Return vLink
    End Function

#End Region

#Region "Membres publics"

    ''' <summary>
    ''' Sizes both header arrays to 0 to p_Max_Relation and fills them with 0, meaning no header
    ''' yet. Calling it again forgets earlier headers while keeping the boxes already added.
    ''' </summary>
    Public Sub SetMaxRelation(ByVal p_Max_Relation As Integer)
        Dim i As Integer

        _Max_Relation = p_Max_Relation
        ReDim _StackTopHeader(p_Max_Relation)
        ReDim _StackBottomHeader(p_Max_Relation)
        For i = 0 To p_Max_Relation
            _StackTopHeader(i) = 0
            _StackBottomHeader(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Adds the one central box; later calls return Nothing.
    ''' </summary>
    Public Function AddCentralBox(ByVal Id_Box As Integer) As VSDiagramBox
        Dim vBox As VSDiagramBox

        If _Id_CentralBox > -1 Then Return Nothing 'Pour ajouter qu'une seule fois la boite centrale...
        ' The central box sits on level NbLevels - 2, so its level depends on NbLevels at the time
        ' it is added. Box levels are fixed when added, so NbLevels keeps its value while boxes
        ' exist.
        vBox = f_AddBox(_NbLevels - 2, 0, Id_Box, True)
        ' The id is recorded only when the box was actually added.
        If Not vBox Is Nothing Then _Id_CentralBox = Id_Box
        Return vBox
    End Function

    'Niveau 0 ----------------------------------------------------------------------------------------
    Public Function AddTopBox(ByVal Id_Box As Integer) As VSDiagramBox
        'Boites TAGs
        Return f_AddBox(0, 0, Id_Box, False)
    End Function

    ''' <summary>
    ''' The first box of a relation becomes a normal level 0 box and is remembered as its header.
    ''' Later boxes of that relation are stacked behind it. A relation above _Max_Relation always
    ''' gets a plain box.
    ''' </summary>
    Public Function AddTopStackBox(ByVal Id_Box As Integer, ByVal Id_Relation As Integer) As VSDiagramBox
        'Boites RelationsDescendantes
        If Id_Relation > _Max_Relation Then Return f_AddBox(0, Id_Relation, Id_Box, False)
        If _StackTopHeader(Id_Relation) = 0 Then 'La boite est la premiere boite empilée dans la boite 'principale'
            _StackTopHeader(Id_Relation) = Id_Box 'Pour référencer la boite 'principale'
            Return f_AddBox(0, Id_Relation, Id_Box, False) 'Pour identifier la boite 'principale'
        Else 'La boite est la 2ème boite ou la n-ème boite empilée... 
            Return f_AddStackBox(0, Id_Relation, Id_Box, _StackTopHeader(Id_Relation))
        End If
    End Function

    ''' <summary>
    ''' Needs a central box and 3 levels; otherwise it returns Nothing. The link runs from the level
    ''' 0 box to the central box on level 1.
    ''' </summary>
    Public Function AddTopLink(ByVal Id_Link As Integer, ByVal Id_Box As Integer, ByVal Id_Relation As Integer) As VSDiagramLink
        'Liens TAGs
        If _Id_CentralBox = -1 Then Return Nothing 'S'il n'y a pas de boite centrale...
        If _NbLevels < 3 Then Return Nothing
        Return f_AddLink(Id_Link, 0, Id_Box, 1, _Id_CentralBox, Id_Relation, True)
    End Function

    ''' <summary>
    ''' The header box of a relation gets a regular link that is drawn and clickable. Any other box
    ''' of that relation gets a stack link kept in _StackLinks.
    ''' </summary>
    Public Function AddTopStackLink(ByVal Id_Link As Integer, ByVal Id_Box As Integer, ByVal Id_Relation As Integer) As VSDiagramLink
        If _Id_CentralBox = -1 Then Return Nothing
        If _NbLevels < 3 Then Return Nothing
        If Id_Relation > _Max_Relation Then Return f_AddLink(Id_Link, 0, Id_Box, 1, _Id_CentralBox, Id_Relation, True) 'Limitation atteinte...
        If _StackTopHeader(Id_Relation) = Id_Box Then 'La boite est le STACKHEADER...
            'LINK STACKHEADER VERS CENTRAL...
            Return f_AddLink(Id_Link, 0, Id_Box, 1, _Id_CentralBox, Id_Relation, True)
        Else
            'LINK STACK VERS STACKHEADER...
            Return f_AddStackLink(Id_Link, 0, Id_Box, 1, _Id_CentralBox, Id_Relation, True)
        End If
    End Function

    'Niveau 1 ----------------------------------------------------------------------------------------
    Public Function AddBottomBox(ByVal Id_Box As Integer) As VSDiagramBox
        ' The last level: 1 with 2 levels, 2 with 3.
        Return f_AddBox(_NbLevels - 1, 0, Id_Box, False)
    End Function

    ''' <summary>
    ''' Same header rule as AddTopStackBox, applied to the last level with its own header array.
    ''' </summary>
    Public Function AddBottomStackBox(ByVal Id_Box As Integer, ByVal Id_Relation As Integer) As VSDiagramBox
        If Id_Relation > _Max_Relation Then Return f_AddBox(_NbLevels - 1, Id_Relation, Id_Box, False)
        If _StackBottomHeader(Id_Relation) = 0 Then
            _StackBottomHeader(Id_Relation) = Id_Box
            Return f_AddBox(_NbLevels - 1, Id_Relation, Id_Box, False)
        Else
            Return f_AddStackBox(_NbLevels - 1, Id_Relation, Id_Box, _StackBottomHeader(Id_Relation))
        End If
    End Function

    Public Function AddBottomLink(ByVal Id_Link As Integer, ByVal Id_Box As Integer, ByVal Id_Relation As Integer) As VSDiagramLink
        If _Id_CentralBox = -1 Then Return Nothing
        ' Unlike AddTopLink, this works with 2 levels as well. The link runs from the central box
        ' down to the box on the last level.
        Return f_AddLink(Id_Link, _NbLevels - 2, _Id_CentralBox, _NbLevels - 1, Id_Box, Id_Relation, False)
    End Function

    ''' <summary>
    ''' Same header rule as AddTopStackLink: the header gets a regular link, and other stacked boxes
    ''' get stack links.
    ''' </summary>
    Public Function AddBottomStackLink(ByVal Id_Link As Integer, ByVal Id_Box As Integer, ByVal Id_Relation As Integer) As VSDiagramLink
        If _Id_CentralBox = -1 Then Return Nothing
        If Id_Relation > _Max_Relation Then Return f_AddLink(Id_Link, _NbLevels - 2, _Id_CentralBox, _NbLevels - 1, Id_Box, Id_Relation, False)
        If _StackBottomHeader(Id_Relation) = Id_Box Then
            Return f_AddLink(Id_Link, _NbLevels - 2, _Id_CentralBox, _NbLevels - 1, Id_Box, Id_Relation, False)
        Else
            Return f_AddStackLink(Id_Link, _NbLevels - 2, _Id_CentralBox, _NbLevels - 1, Id_Box, Id_Relation, False)
        End If
    End Function

    'Nettoyage complet ------------------------------------------------------------------------------
    Public Sub Clear()
        ' Replaces all four lists instead of clearing them, so the diagram is empty and NbLevels
        ' may change again.
        _Boxes = New SortedList
        _StackBoxes = New SortedList
        _Links = New SortedList
        _StackLinks = New SortedList
        _Id_CentralBox = -1
        _BoundsOK = False
        _StackExists = False
        ' Stacking stays off until SetMaxRelation is called again.
        _Max_Relation = -1
        ReDim _StackTopHeader(-1)
        ReDim _StackBottomHeader(-1)
        Invalidate()
    End Sub

    'Désélectionner toutes les boites -----------------------------------------------------------------------------
    Public Sub UnSelectAll()
        f_UnSelectAll()
        Invalidate()
    End Sub

    'Renvoie une boite dont la clé est passée en paramètre --------------------------------------------------
    Public Function GetBox(ByVal p_Key As String) As VSDiagramBox
        ' Searches normal boxes first, then stacked boxes; a key found in neither returns Nothing.
        If _Boxes.Contains(p_Key) Then
            Return _Boxes(p_Key)
        ElseIf _StackBoxes.Contains(p_Key) Then
            Return _StackBoxes(p_Key)
        End If
        Return Nothing
    End Function

    'Renvoie un lien dont la clé est passée en paramètre --------------------------------------------------
    Public Function GetLink(ByVal p_Key As String) As VSDiagramLink
        If _Links.Contains(p_Key) Then
            Return _Links(p_Key)
        ElseIf _StackLinks.Contains(p_Key) Then
            Return _StackLinks(p_Key)
        End If
        Return Nothing
    End Function

    'Renvoie la 1ere boite trouvée comme étant sélectionnée -------------------------------------------------
    Public Function GetBoxSelected() As VSDiagramBox
        ' Returns the first selected box in key order, checking normal boxes before stacked ones.
        Dim vEnum, vEnumStack As IDictionaryEnumerator
        Dim vBox As VSDiagramBox = Nothing
        Dim vFind As Boolean

        vEnum = _Boxes.GetEnumerator
        vEnumStack = _StackBoxes.GetEnumerator
        vFind = False
        While vEnum.MoveNext
            vBox = vEnum.Value
            If vBox.Selected = True Then
                vFind = True
                Exit While
            End If
        End While
        If Not vFind Then
            While vEnumStack.MoveNext
                vBox = vEnumStack.Value
                If vBox.Selected = True Then
                    vFind = True
                    Exit While
                End If
            End While
        End If
        If vFind Then
            Return vBox
        Else
            Return Nothing
        End If
    End Function

    'Renvoie le 1er lien trouvé comme étant sélectionné -----------------------------------------------------
    Public Function GetLinkSelected() As VSDiagramLink
        ' Only regular links are searched; stack links are never returned.
        Dim vEnum As IDictionaryEnumerator
        Dim vLink As VSDiagramLink = Nothing
        Dim vFind As Boolean

        vEnum = _Links.GetEnumerator
        vFind = False
        While vEnum.MoveNext
            vLink = vEnum.Value
            If vLink.Selected = True Then
                vFind = True
                Exit While
            End If
        End While
        If vFind = True Then
            Return vLink
        Else
            Return Nothing
        End If
    End Function

    'Clique écrant sur zone diagramme -------------------------------------------------------------------------
    Public Sub ClickInDiagram()
        ' Does the same as a click on an empty spot: clears the selection, repaints and raises
        ' DiagramClick.
        f_UnSelectAll()
        Invalidate()
        RaiseEvent DiagramClick()
    End Sub

    ''' <summary>
    ''' Draws the diagram onto any Graphics, such as a printer page. It lays out first when needed,
    ''' with the same resizing and moving of the control that OnPaint causes.
    ''' </summary>
    Public Sub Print(ByVal g As Graphics)
        Dim vEnumBox, vEnumStack, vEnumLink As IDictionaryEnumerator
        Dim vBox As VSDiagramBox
        Dim vLink As VSDiagramLink

        vEnumBox = _Boxes.GetEnumerator
        vEnumStack = _StackBoxes.GetEnumerator
        vEnumLink = _Links.GetEnumerator
        If Not _BoundsOK Then f_SetBounds()
        ' Boxes are drawn first and links last, so links are drawn over boxes.
        While vEnumBox.MoveNext
            vBox = vEnumBox.Value
            vBox.Draw(g)
        End While
        While vEnumStack.MoveNext
            vBox = vEnumStack.Value
            vBox.Draw(g)
        End While
        While vEnumLink.MoveNext
            vLink = vEnumLink.Value
            vLink.Draw(g)
        End While
    End Sub

#End Region

#Region "évènements"

    Public Event DiagramClick()
    Public Event BoxClick As VSDiagramBoxClicEventHandler
    Public Event LinkClick As VSDiagramLinkClicEventHandler
    Public Event BoxDoubleClick As VSDiagramBoxClicEventHandler
    Public Event LinkDoubleClick As VSDiagramLinkClicEventHandler

    ''' <summary>
    ''' Lays out lazily, then draws normal boxes, stacked boxes and links, in that order.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        Dim vEnumBox, vEnumStack, vEnumLink As IDictionaryEnumerator
        Dim vBox As VSDiagramBox
        Dim vLink As VSDiagramLink

        vEnumBox = _Boxes.GetEnumerator
        vEnumStack = _StackBoxes.GetEnumerator
        vEnumLink = _Links.GetEnumerator
        If Not _BoundsOK Then f_SetBounds()
        While vEnumBox.MoveNext
            vBox = vEnumBox.Value
            vBox.Draw(pe.Graphics)
        End While
        While vEnumStack.MoveNext
            vBox = vEnumStack.Value
            vBox.Draw(pe.Graphics)
        End While
        While vEnumLink.MoveNext
            vLink = vEnumLink.Value
            vLink.Draw(pe.Graphics)
        End While
    End Sub

    ''' <summary>
    ''' Resolves a click in this priority: normal boxes, then stacked boxes, then links, then the
    ''' empty diagram. Only the first hit is handled. A single click selects and raises a Click
    ''' event; a double click raises only the DoubleClick event.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim vEnumBox, vEnumStack, vEnumLink As IDictionaryEnumerator
        Dim vBox As VSDiagramBox
        Dim vLink As VSDiagramLink
        Dim vCancel_Box As Boolean

        vEnumBox = _Boxes.GetEnumerator
        vEnumStack = _StackBoxes.GetEnumerator
        vEnumLink = _Links.GetEnumerator
        vCancel_Box = False
        ' The base handler runs first so MouseDown subscribers are notified even in the designer,
        ' where the rest is skipped.
        MyBase.OnMouseDown(e)
        _ToolTip.Hide(Me)
        If DesignMode Then Exit Sub
        ' A single click clears every selection first. A double click keeps the selection made by
        ' its first click.
        If e.Clicks = 1 Then f_UnSelectAll()
        While vEnumBox.MoveNext 'On recherche la boite sélectionnée
            vBox = vEnumBox.Value
            ' Hit tests use the rectangles from the last layout.
            If vBox.Rect.Contains(e.X, e.Y) Then
                If e.Clicks = 2 Then
                    RaiseEvent BoxDoubleClick(Me, New VSDiagramBoxClicEventArgs(vBox, e.Button, e.Location))
                Else
                    vBox.Selected = True
                    Invalidate()
                    f_Afficher_ToolTip(vBox)
                    RaiseEvent BoxClick(Me, New VSDiagramBoxClicEventArgs(vBox, e.Button, e.Location))
                End If
                vCancel_Box = True
                Exit While
            End If
        End While
        If vCancel_Box Then Exit Sub
        While vEnumStack.MoveNext 'On recherche la boite STACK sélectionnée
            vBox = vEnumStack.Value
            If vBox.Rect.Contains(e.X, e.Y) Then
                If e.Clicks = 2 Then
                    RaiseEvent BoxDoubleClick(Me, New VSDiagramBoxClicEventArgs(vBox, e.Button, e.Location))
                Else
                    vBox.Selected = True
                    Invalidate()
                    f_Afficher_ToolTip(vBox)
                    RaiseEvent BoxClick(Me, New VSDiagramBoxClicEventArgs(vBox, e.Button, e.Location))
                End If
                vCancel_Box = True
                Exit While
            End If
        End While
        If vCancel_Box Then Exit Sub
        While vEnumLink.MoveNext 'On cherche le lien sélectionné
            vLink = vEnumLink.Value
            ' A link that is not Selectable still stops the search, so a click on it raises no
            ' DiagramClick.
            If vLink.Contains(e.X, e.Y) Then
                If vLink.Selectable Then
                    If e.Clicks = 2 Then
                        RaiseEvent LinkDoubleClick(Me, New VSDiagramLinkClicEventArgs(vLink, e.Button, e.Location))
                    Else
                        vLink.Selected = True
                        Invalidate()
                        RaiseEvent LinkClick(Me, New VSDiagramLinkClicEventArgs(vLink, e.Button, e.Location))
                    End If
                End If
                vCancel_Box = True
                Exit While
            End If
        End While
        ' Raised for both single and double clicks on empty space.
        If Not vCancel_Box Then
            Invalidate()
            RaiseEvent DiagramClick()
        End If
    End Sub

    Private Sub f_Afficher_ToolTip(ByVal p_Box As VSDiagramBox)
    End Sub

#End Region


End Class
