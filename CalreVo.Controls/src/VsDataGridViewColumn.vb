' Extends the grid column with display formatting, unit and zero handling, lookup-list navigation,
' and relation and background-colour settings that the grid reads. The setters of ColumnType,
' DecimalDigits, ThousandsVisible, LeftUnit and RightUnit clear a loaded flag. FormatCell then
' rebuilds a .NET custom format string in f_Init_BoxFormat and passes the value to a formatter
' chosen by column type. TextAlignment keeps the stored StringFormat and the template cell style
' alignment in step. The lookup-list methods return positions in the item list, with -1 meaning no
' list or no match.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic


Public Class VSDataGridViewColumn
    Inherits DataGridViewColumn

    'Required by the Windows.Forms Component Designer
    Private components As System.ComponentModel.IContainer

    'Variables formatage
    Private _ThousandsVisible As Boolean = False ' Séparateurs de milliers
    Private _LeftUnit As String = ""          ' Symbole d'unité de mesure en préfixe
    Private _RightUnit As String = ""          ' Symbole d'unité de mesure en suffixe
    ''' <summary>
    ''' Custom format string handed to ToString by the numeric and date formatters; it stays empty
    ''' until the first FormatCell call builds it.
    ''' </summary>
    Private _BoxFormat As String = ""
    ''' <summary>
    ''' Drives two separate things: the template style format chosen in the ColumnType setter, and
    ''' which formatter FormatCell dispatches to.
    ''' </summary>
    Private _ColumnType As eTextBoxColumnType 'Type d'information à saisir
    Private _DataColumnType As Type           'Type en DB de la colonne
    Private _DecimalDigits As Integer         'Nombre de décimales affichées
    ''' <summary>
    ''' Cleared by every setter that changes the format inputs, and set only when f_Init_BoxFormat
    ''' builds _BoxFormat itself from the type, digits and units.
    ''' </summary>
    Private _FormatLoaded As Boolean = False
    ''' <summary>
    ''' Only ZeroYesHide alters output: the integer, decimal and minute formatters then return an
    ''' empty string for a zero value.
    ''' </summary>
    Private _ZeroValue As eTextBoxZero
    ''' <summary>
    ''' A date equal to this value is displayed empty; if never set it keeps the Date default, so
    ''' only that minimum date is hidden.
    ''' </summary>
    Private _MinDate As Date                 'Date minimale autorisée
    Private _SumVisible As Boolean = False
    Private _DBNullVisible As Boolean = False
    Private _lstImage As ImageList = Nothing

    ''' <summary>
    ''' Backs TextAlignment and LineAlignment; the horizontal part is mirrored into the template
    ''' cell style, the vertical part is only stored here.
    ''' </summary>
    Protected _StringFormat As StringFormat
    Private _ExportFormat As String = ""
    Private _ExportVisible As Boolean = True
    'Visibilité de la cellule
    Protected _ValueVisible As Boolean = True
    Private _FilterVisible As Boolean = True
    Private _SumLeftText As String = ""
    Private _SumRightText As String = ""

    Private _MaxValue As Object = Nothing
    Private _Autosize As Boolean = False
    Private _MinimumWidth As Integer = 0

    Private _strRelationName As String
    Private _strColumnRelationName As String
    Private _blnRelationActive As Boolean

    ''' <summary>
    ''' Items searched by FindIndexList and cycled by GetNextIndexList; Nothing is treated like an
    ''' empty list.
    ''' </summary>
    Private _oList As List(Of VSDataGridViewItemDataSource)
    Private _blnBascule As Boolean
    Private _blnSaisieAutorisee As Boolean
    Private _blnSelectionnable As Boolean
    Private _blnSelected As Boolean
    Private _BackgroundColorType As VSDataGridViewBackGroundColorType
    Private _BackgroundColorReference As VSDataGridViewBackGroundColorReference
    Private _BackgroundColorFieldReference As String

    Private _BackgroundColorFieldRelation As String
    Private _BackgroundColorColumnReference As String
    Private _AutoSizeWidth As Boolean
    Private _blnCopied As Boolean
    Private _blnEditOnSelect As Boolean
    ''' <summary>
    ''' Exposed as SortedLinkColumn; the template constructor starts it at -1, the parameterless
    ''' constructors leave it at 0.
    ''' </summary>
    Private _indexColonneSort As Integer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Runs the full parameterless construction first, so the header cell and StringFormat
        ' exist before the column joins the container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _StringFormat = StringFormat.GenericDefault
        ' Replaces the default header cell so GetHeaderCell can cast it; the same replacement
        ' happens in the template constructor.
        Me.HeaderCell = New VsDataGridViewColumnHeaderCell
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows.Forms Component Designer
    'It can be modified using the Windows.Forms Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#Region " Constructeur "

    ''' <summary>
    ''' Only this constructor sets a cell template, which ColumnType and TextAlignment dereference;
    ''' it also seeds user input, selectability and the sort link to non-default values.
    ''' </summary>
    Public Sub New(ByRef p_CellTemplate As VsDataGridViewCell)

        MyBase.New()
        ' Assigned before any setter runs, because ColumnType, TextAlignment and DefaultBackColor
        ' all read the template's style.
        Me.CellTemplate = p_CellTemplate

        InitializeComponent()

        ' TextAlignment and LineAlignment read and write this object, and it is assigned in each
        ' constructor.
        _StringFormat = StringFormat.GenericDefault
        Me.HeaderCell = New VsDataGridViewColumnHeaderCell
        ' Explicit defaults that the parameterless constructors do not apply: there AllowUserInput
        ' and Selectable start False and SortedLinkColumn starts at 0.
        _oList = Nothing
        _blnBascule = False
        _blnSaisieAutorisee = True
        _BackgroundColorType = VSDataGridViewBackGroundColorType.Standard
        _blnSelectionnable = True
        _AutoSizeWidth = False
        _blnEditOnSelect = False
        _indexColonneSort = -1
    End Sub

    ''' <summary>
    ''' Disposes the header cell and cell template and drops both references, so later
    ''' DefaultBackColor reads fall back to the light grey default.
    ''' </summary>
    Public Overloads Sub Dispose()
        If Me.HeaderCell IsNot Nothing Then
            Me.HeaderCell.Dispose()
            Me.HeaderCell = Nothing
        End If

        If Me.CellTemplate IsNot Nothing Then
            Me.CellTemplate.Dispose()
            Me.CellTemplate = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns opaque RGB 240,240,240 when there is no template or its style has no back colour;
    ''' the setter is silently ignored without a template.
    ''' </summary>
    Public Property DefaultBackColor() As Color
        Get
            If Me.CellTemplate IsNot Nothing Then
                If Me.CellTemplate.Style.BackColor = Color.Empty Then
                    Return Color.FromArgb(255, 240, 240, 240)
                End If
                Return Me.CellTemplate.Style.BackColor
            Else
                Return Color.FromArgb(255, 240, 240, 240)

            End If
        End Get
        Set(ByVal Value As Color)
            If Me.CellTemplate IsNot Nothing Then
                Me.CellTemplate.Style.BackColor = Value
            End If
        End Set
    End Property

    Public Property ExportFormat() As String
        Get
            Return _ExportFormat
        End Get
        Set(ByVal val As String)
            _ExportFormat = val
        End Set
    End Property

    Public Property ExportVisible() As Boolean
        Get
            Return _ExportVisible
        End Get
        Set(ByVal val As Boolean)
            _ExportVisible = val
        End Set
    End Property

    Public Property EditOnSelect() As Boolean
        Get
            Return _blnEditOnSelect
        End Get
        Set(ByVal val As Boolean)
            _blnEditOnSelect = val
        End Set
    End Property

    ''' <summary>
    ''' Choosing a type also fixes the DataColumnType and the template style format, and forces
    ''' FormatCell to rebuild its own format on the next call.
    ''' </summary>
    Public Property ColumnType() As eTextBoxColumnType
        Get
            Return _ColumnType
        End Get
        Set(ByVal Value As eTextBoxColumnType)
            _ColumnType = Value
            _FormatLoaded = False
            ' The template format written here is separate from the format FormatCell uses, which
            ' comes from DefaultCellStyle or from f_Init_BoxFormat.
            Select Case _ColumnType
                Case eTextBoxColumnType.Boolean
                    _DataColumnType = Type.GetType("System.Byte")
                    CellTemplate.Style.Format = "D"
                Case eTextBoxColumnType.Integer
                    _DataColumnType = Type.GetType("System.Int32")
                    CellTemplate.Style.Format = "D"
                Case eTextBoxColumnType.Decimal
                    _DataColumnType = Type.GetType("System.Double")
                    CellTemplate.Style.Format = "F2"
                Case eTextBoxColumnType.Date
                    _DataColumnType = Type.GetType("System.DateTime")
                    CellTemplate.Style.Format = "dd'/'MM'/'yyyy"
                Case eTextBoxColumnType.DateTime
                    _DataColumnType = Type.GetType("System.DateTime")
                    CellTemplate.Style.Format = "dd'/'MM'/'yyyy HH':'mm"
                ' Both minute-based types share the same style format; FormatCell renders only
                ' MinTimeSpan through its own minute formatter.
                Case eTextBoxColumnType.MinTimeSpan, eTextBoxColumnType.TimeSpan
                    _DataColumnType = Type.GetType("System.DateTime")
                    CellTemplate.Style.Format = "hh':'mm"
                Case eTextBoxColumnType.IntTimeSpan
                    _DataColumnType = Type.GetType("System.Int32")
                    CellTemplate.Style.Format = "hh':'mm"
                ' Any other type, including the values not listed above, maps to String with no
                ' style format.
                Case Else
                    _DataColumnType = Type.GetType("System.String")
                    CellTemplate.Style.Format = ""
            End Select
        End Set
    End Property

    Public Property DataColumnType() As System.Type
        Get
            Return _DataColumnType
        End Get
        Set(ByVal Value As System.Type)
            _DataColumnType = Value
        End Set
    End Property

    Public Property DecimalDigits() As Integer
        Get
            Return _DecimalDigits
        End Get
        Set(ByVal nValue As Integer)
            ' Any value outside 0 to 10 collapses to 0 rather than being clamped, so 12 or -1 both
            ' give whole numbers.
            If nValue >= 0 And nValue <= 10 Then    ' On autorise jusqu'à 10 décimales
                _DecimalDigits = nValue
            Else
                _DecimalDigits = 0
            End If
            _FormatLoaded = False
        End Set
    End Property

    Public Property ZeroValue() As eTextBoxZero
        Get
            Return _ZeroValue
        End Get
        Set(ByVal Value As eTextBoxZero)
            _ZeroValue = Value
        End Set
    End Property

    Public Property ThousandsVisible() As Boolean
        Get
            Return _ThousandsVisible
        End Get
        Set(ByVal bValue As Boolean)
            _ThousandsVisible = bValue
            _FormatLoaded = False
        End Set
    End Property

    Public Property SumVisible() As Boolean
        Get
            Return _SumVisible
        End Get
        Set(ByVal bValue As Boolean)
            _SumVisible = bValue
        End Set
    End Property

    Public Property SumLeftText() As String
        Get
            Return _SumLeftText
        End Get
        Set(ByVal val As String)
            _SumLeftText = val
        End Set
    End Property
    Public Property SumRightText() As String
        Get
            Return _SumRightText
        End Get
        Set(ByVal val As String)
            _SumRightText = val
        End Set
    End Property

    Public Property MaxValue() As Object
        Get
            Return _MaxValue
        End Get
        Set(ByVal val As Object)
            _MaxValue = val
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the StringFormat; the setter also rewrites the template cell alignment,
    ''' keeping its vertical band and replacing only the horizontal part.
    ''' </summary>
    Public Property TextAlignment() As StringAlignment
        Get
            Return _StringFormat.Alignment
        End Get
        Set(ByVal Value As StringAlignment)
            _StringFormat.Alignment = Value
            With CellTemplate.Style
                ' Example: a TopLeft style set to Far becomes TopRight; NotSet is treated as the
                ' middle band, so it becomes MiddleRight.
                Select Case .Alignment
                    Case DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomRight
                        Select Case Value
                            Case StringAlignment.Center : .Alignment = DataGridViewContentAlignment.BottomCenter
                            Case StringAlignment.Far : .Alignment = DataGridViewContentAlignment.BottomRight
                            Case StringAlignment.Near : .Alignment = DataGridViewContentAlignment.BottomLeft
                        End Select
                    Case DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.NotSet
                        Select Case Value
                            Case StringAlignment.Center : .Alignment = DataGridViewContentAlignment.MiddleCenter
                            Case StringAlignment.Far : .Alignment = DataGridViewContentAlignment.MiddleRight
                            Case StringAlignment.Near : .Alignment = DataGridViewContentAlignment.MiddleLeft
                        End Select
                    Case DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopRight
                        Select Case Value
                            Case StringAlignment.Center : .Alignment = DataGridViewContentAlignment.TopCenter
                            Case StringAlignment.Far : .Alignment = DataGridViewContentAlignment.TopRight
                            Case StringAlignment.Near : .Alignment = DataGridViewContentAlignment.TopLeft
                        End Select
                End Select
            End With

        End Set
    End Property

    Public Property LineAlignment() As StringAlignment
        Get
            Return _StringFormat.LineAlignment
        End Get
        Set(ByVal val As StringAlignment)
            _StringFormat.LineAlignment = val
        End Set
    End Property

    Public Property Autosize() As Boolean
        Get
            Return _Autosize
        End Get
        Set(ByVal val As Boolean)
            _Autosize = val
        End Set
    End Property
    ''' <summary>
    ''' Setting True also locks user resizing; setting False leaves Resizable as it is, so resizing
    ''' is not restored.
    ''' </summary>
    Public Property AutoSizeWidth() As Boolean
        Get
            Return _AutoSizeWidth
        End Get
        Set(ByVal val As Boolean)
            _AutoSizeWidth = val
            If val Then
                MyBase.Resizable = DataGridViewTriState.False
            End If
        End Set
    End Property

    Public Property LeftUnit() As String
        Get
            Return _LeftUnit
        End Get
        Set(ByVal Value As String)
            _LeftUnit = Value
            _FormatLoaded = False
        End Set
    End Property

    Public Property RightUnit() As String
        Get
            Return _RightUnit
        End Get
        Set(ByVal Value As String)
            _RightUnit = Value
            _FormatLoaded = False
        End Set
    End Property

    Public Property MinDate() As Date
        Get
            Return _MinDate
        End Get
        Set(ByVal Value As Date)
            _MinDate = Value
        End Set
    End Property

    Public Property DBNullVisible() As Boolean
        Get
            Return _DBNullVisible
        End Get
        Set(ByVal Value As Boolean)
            _DBNullVisible = Value
        End Set
    End Property

    Public Property ListeImage() As ImageList
        Get
            Return _lstImage
        End Get
        Set(ByVal Value As ImageList)
            _lstImage = Value
        End Set

    End Property
    ''' <summary>
    ''' Both relation setters recompute RelationActive, so the two names may be assigned in either
    ''' order.
    ''' </summary>
    Public Property RelationName() As String
        Get
            Return _strRelationName
        End Get
        Set(ByVal Value As String)

            _strRelationName = Value
            f_ActiveRelation()

        End Set

    End Property
    Public Property ColumnRelationName() As String
        Get
            Return _strColumnRelationName
        End Get
        Set(ByVal Value As String)
            _strColumnRelationName = Value
            f_ActiveRelation()
        End Set

    End Property
    Public ReadOnly Property RelationActive() As Boolean
        Get
            Return _blnRelationActive
        End Get
    End Property
    ''' <summary>
    ''' DirectCast throws if the header cell has been replaced by a different type or is Nothing
    ''' after Dispose returns a null cast.
    ''' </summary>
    Public ReadOnly Property GetHeaderCell() As VsDataGridViewColumnHeaderCell
        Get
            Return DirectCast(Me.HeaderCell, VsDataGridViewColumnHeaderCell)
        End Get
    End Property
    Public Property List() As List(Of VSDataGridViewItemDataSource)
        Get
            Return _oList
        End Get
        Set(ByVal value As List(Of VSDataGridViewItemDataSource))
            _oList = value
        End Set
    End Property
    Public Property Bascule() As Boolean
        Get
            Return _blnBascule
        End Get
        Set(ByVal val As Boolean)
            _blnBascule = val
        End Set
    End Property
    Public Property AllowUserInput() As Boolean
        Get
            Return _blnSaisieAutorisee
        End Get
        Set(ByVal val As Boolean)
            _blnSaisieAutorisee = val
        End Set
    End Property

    Public Property BackgroundColorType() As VSDataGridViewBackGroundColorType
        Get
            Return _BackgroundColorType
        End Get
        Set(ByVal Value As VSDataGridViewBackGroundColorType)
            _BackgroundColorType = Value
        End Set
    End Property

    Public Property BackgroundColorReference() As VSDataGridViewBackGroundColorReference
        Get
            Return _BackgroundColorReference
        End Get
        Set(ByVal Value As VSDataGridViewBackGroundColorReference)
            _BackgroundColorReference = Value
        End Set
    End Property
    Public Property BackgroundColorFieldReference() As String
        Get
            Return _BackgroundColorFieldReference
        End Get
        Set(ByVal Value As String)
            _BackgroundColorFieldReference = Value
        End Set
    End Property
    Public Property BackGroundColorRelationReference() As String
        Get
            Return _BackgroundColorFieldRelation
        End Get
        Set(ByVal value As String)
            _BackgroundColorFieldRelation = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as text and converted on each read; the getter relies on VB string-to-integer
    ''' conversion of whatever was last stored.
    ''' </summary>
    Public Property BackGroundColorColumnReference() As Integer
        Get
            Return CInt(_BackgroundColorColumnReference)
        End Get
        Set(ByVal value As Integer)
            _BackgroundColorColumnReference = CStr(value)
        End Set
    End Property

    Public Property Selectable() As Boolean
        Get
            Return _blnSelectionnable
        End Get
        Set(ByVal val As Boolean)
            _blnSelectionnable = val
        End Set
    End Property
    Public Property Copied() As Boolean
        Get
            Return _blnCopied
        End Get
        Set(ByVal val As Boolean)
            _blnCopied = val
        End Set
    End Property
    Public Property Selected() As Boolean
        Get
            Return _blnSelected
        End Get
        Set(ByVal val As Boolean)
            _blnSelected = val
        End Set
    End Property
    Public Property SortedLinkColumn() As Integer
        Get
            Return _indexColonneSort
        End Get
        Set(ByVal val As Integer)
            _indexColonneSort = val
        End Set
    End Property
#End Region
    

#Region " Méthodes distinctes d'au colonne "
    ''' <summary>
    ''' Rebuilds the format lazily, shows DBNull as a marker or empty according to DBNullVisible,
    ''' then dispatches on column type. Types without a dedicated formatter, such as DateTime or
    ''' String, go through a plain String conversion.
    ''' </summary>
    Public Function FormatCell(ByRef p_value As Object) As String
        ' Must run before the formatters, which all read _BoxFormat.
        If _FormatLoaded = False Then
            f_Init_BoxFormat()
        End If

        If IsDBNull(p_value) Then
            If _DBNullVisible Then
                Return "<DBNull>"
            Else
                Return ""
            End If
        End If

        Select Case _ColumnType
            Case eTextBoxColumnType.Decimal
                Return f_Format_Decimal(p_value)
            Case eTextBoxColumnType.Integer
                Return f_Format_Integer(p_value)
            Case eTextBoxColumnType.MinTimeSpan
                Return f_Format_MinTimeSpan(p_value)
            Case eTextBoxColumnType.Date
                Return f_Format_Date(p_value)
            Case Else
                Return CType(p_value, String)
        End Select

    End Function
    ''' <summary>
    ''' Linear search returning the first item whose Code equals value's text, for example value 7
    ''' matches Code "7". A Nothing value fails on ToString once the list has items.
    ''' </summary>
    Public Function FindIndexList(ByVal value As Object) As Integer
        If Not _oList Is Nothing AndAlso _oList.Count > 0 Then
            Dim itm As VSDataGridViewItemDataSource
            For i As Integer = 0 To _oList.Count - 1
                itm = _oList.Item(i)
                If itm.Code = value.ToString Then
                    Return i
                End If
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Cycles through the list: with 3 items, index 0 gives 1 and index 2 wraps to 0; any index
    ''' below the last, including -1, simply advances.
    ''' </summary>
    Public Function GetNextIndexList(ByVal p_indexCur As Integer) As Integer
        If Not _oList Is Nothing AndAlso _oList.Count > 0 Then

            If p_indexCur < (_oList.Count - 1) Then
                Return p_indexCur + 1
            Else
                Return 0
            End If

        Else

            Return -1

        End If

    End Function

#End Region


    ''' <summary>
    ''' A relation is active only when both names are non-Nothing and non-blank after trimming; "  "
    ''' counts as blank.
    ''' </summary>
    Private Sub f_ActiveRelation()
        If Not _strColumnRelationName Is Nothing AndAlso Not _strRelationName Is Nothing Then
            If _strRelationName.Trim.Length > 0 AndAlso _strColumnRelationName.Trim.Length > 0 Then
                _blnRelationActive = True
            Else
                _blnRelationActive = False
            End If
        Else
            _blnRelationActive = False
        End If
    End Sub

    ''' <summary>
    ''' A format set on the column's DefaultCellStyle wins and is used as is; in that branch
    ''' _FormatLoaded stays False, so the style format is read again on every FormatCell call.
    ''' </summary>
    Private Sub f_Init_BoxFormat()
        'Initialisation des propriétés de formatage
        If Me.DefaultCellStyle.Format.Length > 0 Then
            _BoxFormat = Me.DefaultCellStyle.Format
        Else
            Select Case _ColumnType
                Case eTextBoxColumnType.Integer
                    If _ThousandsVisible = True Then
                        ' Builds the group-separator pattern; "#,0" renders 1234 as 1,234 with the
                        ' current culture's separator.
                        _BoxFormat = New String("#,0".ToCharArray)
                    Else
                        _BoxFormat = New String("0".ToCharArray)
                    End If
                    ' Units are wrapped in double quotes so the formatter emits them literally;
                    ' LeftUnit "$" with RightUnit "kg" gives "$" #,0 "kg".
                    If _LeftUnit.Length > 0 Then _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                    If _RightUnit.Length > 0 Then _BoxFormat = _BoxFormat & " """ & _RightUnit & """"

                Case eTextBoxColumnType.Decimal
                    If _ThousandsVisible = True Then
                        ' Pads the pattern with zeros to the decimal count: 2 digits turn "#,0."
                        ' (4 chars) into "#,0.00" (6 chars), and "0." into "0.00".
                        _BoxFormat = New String("#,0.".ToCharArray).PadRight(_DecimalDigits + 4, "0"c)
                    Else
                        _BoxFormat = New String("0.".ToCharArray).PadRight(_DecimalDigits + 2, "0"c)
                    End If
                    If _LeftUnit.Length > 0 Then _BoxFormat = """" & _LeftUnit & """ " & _BoxFormat
                    If _RightUnit.Length > 0 Then _BoxFormat = _BoxFormat & " """ & _RightUnit & """"

                Case eTextBoxColumnType.Date
                    ' "d" is the standard short-date pattern of the current culture.
                    _BoxFormat = "d"
                Case Else
                    _BoxFormat = ""
            End Select
            _FormatLoaded = True
        End If
    End Sub
    ''' <summary>
    ''' Non-numeric input yields an empty string; VB conversion to Integer rounds fractional values,
    ''' so 2.5 becomes 2.
    ''' </summary>
    Private Function f_Format_Integer(ByVal Value As Object) As String
        Dim ValueInteger As Integer
        Dim str As String

        If IsNumeric(Value) Then
            ValueInteger = CType(Value, Integer)
            If ValueInteger = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                str = ""
            Else
                str = ValueInteger.ToString(_BoxFormat)
            End If
        Else
            str = ""
        End If

        Return str

    End Function

    Private Function f_Format_Decimal(ByVal Value As Object) As String
        Dim dec As Decimal
        Dim str As String

        If IsNumeric(Value) Then
            ' Conversion to Decimal keeps the value's precision until ToString rounds it to the
            ' digits in _BoxFormat.
            dec = CType(Value, Decimal)
            If dec = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                str = ""
            Else
                str = dec.ToString(_BoxFormat)
            End If
        Else
            str = ""
        End If

        Return str
    End Function

    Private Function f_Format_Date(ByVal Value As Object) As String
        Dim dt As Date
        Dim str As String

        If IsDate(Value) Then
            dt = CType(Value, Date)
            ' The hidden-date rule applies here regardless of _ZeroValue.
            If dt = _MinDate Then
                str = ""
            Else
                str = dt.ToString(_BoxFormat)
            End If
        Else
            str = ""
        End If
        Return str
    End Function

    ''' <summary>
    ''' Treats the value as a count of minutes: 135 gives 2 H 15 min, 1500 gives 25 H 00 min, and 45
    ''' gives 45 min. Seconds from fractional minutes are dropped.
    ''' </summary>
    Private Function f_Format_MinTimeSpan(ByVal Value As Object) As String
        Dim lDec As Decimal
        Dim lInt As Integer
        Dim str As String

        If IsNumeric(Value) Then
            lDec = CType(Value, Decimal)
            If lDec = 0 AndAlso _ZeroValue = eTextBoxZero.ZeroYesHide Then
                str = ""
            Else
                Dim dt As TimeSpan = TimeSpan.FromMinutes(CDbl(lDec))
                ' Folds whole days into hours, so durations past 24 hours keep counting up instead
                ' of wrapping.
                lInt = dt.Days * 24 + dt.Hours
                If lInt > 0 Then
                    str = CType(lInt, String) & " H " & dt.Minutes.ToString.PadLeft(2, "0"c) & " min"
                Else
                    str = CType(dt.Minutes, String) & " min"
                End If

            End If
        Else
            str = ""
        End If

        Return str
    End Function

    ''' <summary>
    ''' For Fill, NotSet and None no width is computed and 0 is returned; other modes take the base
    ''' width, raised to _MinimumWidth when smaller.
    ''' </summary>
    Public Overrides Function GetPreferredWidth(ByVal autoSizeColumnMode As DataGridViewAutoSizeColumnMode, ByVal fixedHeight As Boolean) As Integer
        Dim val As Integer

        If autoSizeColumnMode <> DataGridViewAutoSizeColumnMode.Fill AndAlso autoSizeColumnMode <> DataGridViewAutoSizeColumnMode.NotSet AndAlso autoSizeColumnMode <> DataGridViewAutoSizeColumnMode.None Then
            val = MyBase.GetPreferredWidth(autoSizeColumnMode, fixedHeight)
            If val < _MinimumWidth Then
                val = _MinimumWidth
            End If
        End If

        Return val
    End Function

End Class
