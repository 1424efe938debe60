<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicenceNommee
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents _licenceGrid As CalreVo.Controls.VSDataGridView
    Friend WithEvents _listToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents _listToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _newListButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _secondaryPanel As System.Windows.Forms.Panel
    Friend WithEvents _extraButton As System.Windows.Forms.Button
    Friend WithEvents _gridSumBar As CalreVo.Controls.VSDataGridViewSumBar
    Friend WithEvents _licenceNameTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _codeTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _dateTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _quantityTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _dateTextBox2 As CalreVo.Controls.VSTextBox
    Friend WithEvents _commentTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _addButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _captionLabel As System.Windows.Forms.Label
    Friend WithEvents _deleteButton As System.Windows.Forms.Button
    Friend WithEvents _deleteButton2 As System.Windows.Forms.Button
    Friend WithEvents _exportToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _cancelButton2 As System.Windows.Forms.Button
    Friend WithEvents _countToolLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents _optionsDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents _exportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _helpMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _infoLabel As System.Windows.Forms.Label
    Friend WithEvents _menuSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _printSplitButton As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents _browseButton As System.Windows.Forms.Button
    Friend WithEvents _saveButton As System.Windows.Forms.Button
    Friend WithEvents _infoLabel2 As System.Windows.Forms.Label
    Friend WithEvents _refreshToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _activateButton As System.Windows.Forms.Button
    Friend WithEvents _archiveButton As System.Windows.Forms.Button
    Friend WithEvents _resetButton As System.Windows.Forms.Button
    Friend WithEvents _filterTextBox As CalreVo.Controls.VSTextBox

    Private _licenceBag As ContextBag
    Private _localisation As CalreVo.Kernel.ClaLocalisation
    Private _licenceManagerServer As CalreVo.Kernel.claLicenceManagerServeurLN
    Private _namedLicence As CalreVo.Kernel.ClaLicenceNommee
    Private _licenceController As claControleurLicenceNommee
    Private LicenceData As dsLicenceAffichage
    Private _dataView As System.Data.DataView
    Private _activationKey As CalreVo.Kernel.ClaCleActivation
    Private _pendingActivationKey As CalreVo.Kernel.ClaCleActivation
    Private _isInitialised As Boolean
    Private _isEditing As Boolean
    Private _isDirty As Boolean
    Private _isValid As Boolean
    Private _hasChanged2 As Boolean
    Private _gridUpdating As Boolean
    Private _isLocked As Boolean
End Class
