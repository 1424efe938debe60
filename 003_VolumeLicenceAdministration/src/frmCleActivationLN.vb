Imports CalreVo.Kernel
Imports Microsoft.VisualBasic
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCleActivationLN
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the component container
        ' throws.
        Try
            ' When disposing is False the call comes from the finalizer, so other managed objects
            ' must not be touched on that path.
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
    ''' Stays Nothing if no component was registered, which is why Dispose checks it before use.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

#Region " Variables de la classe "

    Private _bag As ContextBag
    Private _localisation As ClaLocalisation
    Private _licenceManager As CalreVo.Kernel.claLicenceManagerServeurLN

    Private _licence As ClaLicenceNommee
    Private _namedLicence2 As ClaLicenceNommee
    Private _activationKey As ClaCleActivation
    Private _activationKey2 As ClaCleActivation

    ''' <summary>
    ''' Shared, so a single value is used by every instance of this form; assigning it from one form
    ''' changes it for all the others.
    ''' </summary>
    Private Shared _emptyValue As String = ""

#End Region

#Region " Declaration des variables "
    Private _flag1 As Boolean
    Private _deletionPending As Boolean
    Private _flag3 As Boolean
    Private _flag4 As Boolean

#End Region
End Class
