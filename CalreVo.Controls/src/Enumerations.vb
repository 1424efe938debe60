' Enumerations shared by the controls of the library.

''' <summary>
''' How a numeric box treats the value zero. ZeroYesHide is the default of the boxes, so it is 0.
''' </summary>
Public Enum eTextBoxZero
    ZeroYesHide = 0
    ZeroNo = 1
    ZeroYes = 2
    ZeroEmptyYes = 3
    ' Name used by the program: zero is accepted and shown as it is.
    DoNothing = ZeroYes
End Enum

''' <summary>
''' Type of a grid column. The shared members keep the same values as eFilterTextBoxColumnType,
''' because the filter bars hand a column's type straight to their filter box.
''' </summary>
Public Enum eTextBoxColumnType
    [String] = 0
    Text = 1
    [Integer] = 2
    [Decimal] = 3
    Pourcent = 4
    [Date] = 5
    DateTime = 6
    TimeSpan = 7
    MinTimeSpan = 8
    IntTimeSpan = 9
    [Boolean] = 10
    ' Names used by the program for the same types.
    Texte = [String]
    Numeric = [Integer]
    ShortDate = [Date]
    ntcDate = [Date]
    ntcString = [String]
    VSTypeString = [String]
    VSTypeNumber = [Integer]
    VSTypeBoolean = [Boolean]
    VSTypeDateTime = DateTime
End Enum

Public Enum eFilterTextBoxColumnType
    [String] = eTextBoxColumnType.String
    Text = eTextBoxColumnType.Text
    [Integer] = eTextBoxColumnType.Integer
    [Decimal] = eTextBoxColumnType.Decimal
    Pourcent = eTextBoxColumnType.Pourcent
    [Date] = eTextBoxColumnType.Date
    DateTime = eTextBoxColumnType.DateTime
    MinTimeSpan = eTextBoxColumnType.MinTimeSpan
    [Boolean] = eTextBoxColumnType.Boolean
End Enum

Public Enum eFilterTextBoxEngine
    DataSet = 0
    SQLServer = 1
End Enum

Public Enum eTextBoxDataType
    [String] = 0
    [Integer] = 1
    [Decimal] = 2
    MinTimeSpan = 3
End Enum

Public Enum eDateTimeBoxDataType
    [Date] = 0
    DateTime = 1
    Time = 2
End Enum

Public Enum eUniteBoxDataType
    [String] = 0
    [Integer] = 1
    [Decimal] = 2
    Duree = 3
End Enum

Public Enum eDurationBoxUnit
    HourMinute = 0
    Day = 1
End Enum

''' <summary>
''' Kind of the current selection of a VSDataGridView; Aucun (none) is the starting state.
''' </summary>
Public Enum eDataGridViewTypeSelection
    Aucun = 0
    Cellule = 1
    Ligne = 2
    Colonne = 3
    Tout = 4
End Enum

''' <summary>
''' Editor of a VSDataGridView column, chosen in AddColumn.
''' </summary>
Public Enum eDataGridViewTypeSaisie
    Standard = 0
    ComboBox = 1
    Liste = 2
    TreeView = 3
    Bascule = 4
    ImageComboBox = 5
    ' Name used by the program for a read-only text column (ReadOnly is a separate argument).
    VSTypeReadOnly = Standard
End Enum

Public Enum eDataGridRowState
    Normal = 0
    Current = 1
    Selected = 2
End Enum

Public Enum VSDataGridViewBackGroundColorType
    Standard = 0
    Automatique = 1
End Enum

Public Enum VSDataGridViewBackGroundColorReference
    Column = 0
End Enum

Public Enum eFormatExportTableur
    OpenXml = 0
End Enum

''' <summary>
''' Actions of the grid's context menu. Each value is kept in the item's Tag and OnclickMenu
''' dispatches on these numbers.
''' </summary>
Public Enum eDataGridViewMenustrip
    Copier = 1
    Couper = 2
    Coller = 3
    DeselectionnerCellule = 4
    SelectionnerCellule = 5
    DeselectionnerLigne = 6
    SelectionnerLigne = 7
    TriCroissant = 8
    TriDecroissant = 9
    AucunTri = 10
    DeselectionnerColonne = 11
    SelectionnerColonne = 12
    Undo = 13
    Redo = 14
    CopierCelluleEtCelluleseSuivantes = 15
    PasserModeEditionHorsDoubleClick = 16
    PasserModeEditionDoubleClick = 17
End Enum

''' <summary>
''' Values of the spreadsheet's CellHoriJustify, written to a cell's HoriJustify.
''' </summary>
Public Enum OpenOffice_CellHoriJustify
    STANDARD = 0
    LEFT = 1
    CENTER = 2
    RIGHT = 3
End Enum
