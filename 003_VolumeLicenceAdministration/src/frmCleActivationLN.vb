' Declares part of a Windows Forms form: disposal that releases its component container, the
' control fields for ten key-part text boxes, buttons and labels, and private fields for licence
' and activation-key objects and Boolean flags.
Imports CalreVo.Kernel
Imports Microsoft.VisualBasic
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCleActivationLN
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the container throws.
        Try
            ' Components are released only when disposing is True, not when called from
            ' finalization.
            If disposing Then
                If Not (_components Is Nothing) Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Container of components released in Dispose; it may be Nothing, hence the check there.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer
    Friend WithEvents _label2 As Label
    Friend WithEvents _button2 As Button
    ''' <summary>
    ''' WithEvents lets methods declared with Handles on these text boxes receive their events.
    ''' </summary>
    Friend WithEvents _keyPart1TextBox2 As TextBox
    Friend WithEvents _keyPart2TextBox2 As TextBox
    Friend WithEvents _keyPart3TextBox2 As TextBox
    Friend WithEvents _keyPart4TextBox2 As TextBox
    Friend WithEvents _keyPart5TextBox2 As TextBox
    Friend WithEvents _keyPart6TextBox2 As TextBox
    Friend WithEvents _keyPart7TextBox2 As TextBox
    Friend WithEvents _keyPart8TextBox2 As TextBox
    Friend WithEvents _keyPart9TextBox2 As TextBox
    Friend WithEvents _button3 As Button
    Friend WithEvents _keyPart10TextBox2 As TextBox
    Friend WithEvents _button4 As Button
    Friend WithEvents _label9 As Label
    Friend WithEvents _label10 As Label
    Friend WithEvents _label11 As Label
    Friend WithEvents _label12 As Label
    Friend WithEvents _button5 As Button
    Friend WithEvents _button6 As Button
    Friend WithEvents _label14 As Label
    Friend WithEvents _label15 As Label
    Friend WithEvents _label16 As Label

#Region " Variables de la classe "

    Private _bag As ContextBag
    Private _localisation As ClaLocalisation
    Private _licenceManager As CalreVo.Kernel.claLicenceManagerServeurLN

    Private _licence As ClaLicenceNommee
    Private _namedLicence2 As ClaLicenceNommee
    Private _activationKey As ClaCleActivation
    Private _activationKey2 As ClaCleActivation

    ''' <summary>
    ''' Shared, so one value serves every instance of the form.
    ''' </summary>
    Private Shared _emptyValue As String = ""

#End Region

#Region " Declaration des variables "
    ''' <summary>
    ''' All four flags start as False.
    ''' </summary>
    Private _flag1 As Boolean
    Private _deletionPending As Boolean
    Private _flag3 As Boolean
    Private _flag4 As Boolean

#End Region
End Class
