' Sets up a form that shows and edits one named licence record. It holds a results grid, a
' toolbar, text boxes and action buttons. The constructor builds the controls first. It then takes
' the localisation and licence-manager services from the context bag it is given. It keeps the
' licence, derives a folder label from it, and records whether editing is allowed. It also creates
' a controller over the same bag and licence, and resets its data-view and update flags.
Imports CalreVo.Kernel

Partial Public Class frmLicenceNommee
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each control is declared WithEvents so that methods in this class can bind to its events
    ''' with Handles clauses.
    ''' </summary>
    Friend WithEvents ResultsGrid As CalreVo.Controls.VSDataGridView
    Protected WithEvents ts_bar_Liste As System.Windows.Forms.ToolStrip
    Friend WithEvents ListToolButton As System.Windows.Forms.ToolStripButton
    Protected WithEvents ts_btn_Liste_Nouveau As System.Windows.Forms.ToolStripButton
    Protected WithEvents pan_Bas As System.Windows.Forms.Panel
    Protected WithEvents btn_Fermer As System.Windows.Forms.Button
    Friend WithEvents SummaryPanel As System.Windows.Forms.Panel
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents SumBar As CalreVo.Controls.VSDataGridViewSumBar
    Friend WithEvents LicenceNameTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents CustomerTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents ProductTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents QuantityTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents DateTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents NumberTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents EditButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents SaveToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents CountToolLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents OptionsDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents MenuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintSplitButton As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents ValidateButton As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents RefreshToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ReportButton As System.Windows.Forms.Button
    Friend WithEvents ArchiveButton As System.Windows.Forms.Button
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents SearchTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents OptionsButton As System.Windows.Forms.Button

#Region "Variables de classe"

    Private _licenceName As String = ""
    Private _lastValue As String = ""
    Private _hasChanged As Boolean = False
    Private _licenceFolder As String = ""
    ''' <summary>
    ''' The four entries start at -1, a value that no valid grid column index can take.
    ''' </summary>
    Private _columnIndexes As Integer() = New Integer() {-1, -1, -1, -1}
    Private _firstEditableColumn As Integer = 7
    Private _idColumn As Integer = 0
    Private _identifierColumn As Integer = 0
    Private _outOfQuotaColumn As Integer = 0
    Private _temporaryColumn As Integer = 0
    Private _deleteColumnIndex As Integer = 0
    Private _columnWidth As Integer = 0
    Private _colorColumn As Integer = 0
    Private _lastIndex As Integer = 0
    Private _position As Integer = 0

#End Region


#Region "Constructeur"
    ''' <summary>
    ''' p_Bag is passed ByRef, but the constructor only reads it and never reassigns it.
    ''' </summary>
    Public Sub New(ByRef p_Bag As ContextBag, ByVal p_Licence As ClaLicenceNommee, ByVal p_Modification_Autorisee As Boolean)
        InitializeComponent()

        _licenceBag = p_Bag
        _localisation = _licenceBag.Local
        _licenceManagerServer = _licenceBag.LicenceManager

        _namedLicence = p_Licence
        ' The label joins the product name, the localised text for ResourceIds.IdRes and LIC_NC as
        ' text. For example, product "X", localised text T and LIC_NC 12 give "X" & T & "12", and
        ' the empty strings add nothing.
        _licenceFolder = _namedLicence.Nom_Produit & "" & _localisation.GetText(ResourceIds.IdRes, "", "", New String() {}) & "" & CStr(_namedLicence.LIC_NC)

        ' The caller's permission flag is kept as the editing state.
        _isEditing = p_Modification_Autorisee
        ' The controller receives the same bag and licence that the form holds, so both work on
        ' the same objects.
        _licenceController = New claControleurLicenceNommee(_licenceBag, p_Licence)

        ' The data view starts empty, and the change and grid-update flags start cleared.
        _dataView = Nothing

        _hasChanged2 = False

        _gridUpdating = False
    End Sub

#End Region

End Class
