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
