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
    Friend WithEvents _newListButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _secondaryPanel As System.Windows.Forms.Panel
    Friend WithEvents _extraButton As System.Windows.Forms.Button
    Friend WithEvents _gridSumBar As CalreVo.Controls.VSDataGridViewSumBar
    Friend WithEvents _codeTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _dateTextBox2 As CalreVo.Controls.VSTextBox
    Friend WithEvents _commentTextBox As CalreVo.Controls.VSTextBox
    Friend WithEvents _captionLabel As System.Windows.Forms.Label
    Friend WithEvents _deleteButton2 As System.Windows.Forms.Button
    Friend WithEvents _exportToolButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents _cancelButton2 As System.Windows.Forms.Button
    Friend WithEvents _browseButton As System.Windows.Forms.Button
    Friend WithEvents _saveButton As System.Windows.Forms.Button
    Friend WithEvents _infoLabel2 As System.Windows.Forms.Label
    Friend WithEvents _activateButton As System.Windows.Forms.Button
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
