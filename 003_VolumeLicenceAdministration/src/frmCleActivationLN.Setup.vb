' Runs a licence-activation dialog for a named licence. The constructor stores the context
' services, the licence and its first activation key, and for a two-part licence also looks up a
' second key. Load applies localised captions, while Formulaire_Configurer must be called after
' construction to fill the fields. It splits the workstation key into part labels, then either
' shows an existing key or prepares empty fields for entering a new one.
Imports CalreVo.Kernel

Partial Public Class frmCleActivationLN
    Inherits System.Windows.Forms.Form

#Region " ATTRIBUTS "

    Private _keyText As String = ""
    Private _activationCode As String = ""
    Private _autoTabSuspended As Boolean = False
    Private _applicationText As String = ""

#End Region
#Region " PROPRIETES "
    ''' <summary>
    ''' Holds the previous named licence; when the licence is new, Formulaire_Configurer shows its
    ''' description and error details.
    ''' </summary>
    Public Property AncienneLicence() As CalreVo.Kernel.ClaLicenceNommee
        Get
            Return _namedLicence2
        End Get
        Set(ByVal Value As CalreVo.Kernel.ClaLicenceNommee)
            _namedLicence2 = Value
        End Set
    End Property

#End Region
#Region " INITIALISATION "
    ''' <summary>
    ''' The second key is looked up only when the licence is non-null, has two parts and p_CA1 was
    ''' given, passing part 2 and the first key's Temporaire value. p_Modification_Autorisee is kept
    ''' in _deletionPending and later controls editing when a key is shown.
    ''' </summary>
    Public Sub New(ByRef p_Bag As ContextBag, ByVal p_Licence As ClaLicenceNommee, ByVal p_CA1 As ClaCleActivation, ByVal p_Texte_Application As String, ByVal p_Modification_Autorisee As Boolean)
        ' Cet appel est requis par le Concepteur Windows Form
        InitializeComponent()

        _bag = p_Bag
        _localisation = _bag.Local
        _licenceManager = _bag.LicenceManager
        _licence = p_Licence
        _activationKey = p_CA1
        If Not _licence Is Nothing Then
            If _licence.LIC_NbParties = 2 Then
                If Not _activationKey Is Nothing Then
                    _activationKey2 = _licence.Chercher_CA(2, _activationKey.Temporaire)
                End If
            End If
        End If
        _applicationText = p_Texte_Application
        _deletionPending = p_Modification_Autorisee
    End Sub

    Private Sub OnFormKeyDown(ByVal sender As Object, ByVal EventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Setting DialogResult on a modally shown form closes it as cancelled.
        If EventArgs.KeyCode = System.Windows.Forms.Keys.Escape Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
    End Sub

#End Region
    Private Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ApplyLocalisedTexts()
    End Sub

    Private Sub ApplyLocalisedTexts()
        ' Appending "" turns a Nothing result into an empty string before it reaches the label.
        ApplicationLabel.Text = _localisation.GetText(0, "", "") & ""
        KeyPart2Label.Text = _localisation.GetText(0, "", "") & ""
        StatusLabel.Text = _localisation.GetText(0, "", "", CStr(1)) & ""
        InstructionLabel.Text = _localisation.GetText(0, "", "", CStr(2)) & ""
        MessageLabel.Text = _localisation.GetText(0, "", "") & ""
        KeyPart1Label.Text = _localisation.GetText(0, "", "") & ""
        HintLabel.Text = _localisation.GetText(0, "", "") & ""
        KeyPart4Label.Text = _localisation.GetText(0, "", "") & ""
        NextButton.Text = _localisation.GetText(0, "", "")
        CancelButton.Text = _localisation.GetText(0, "", "")
        OkButton.Text = _localisation.GetText(0, "", "")
    End Sub

    ''' <summary>
    ''' Expects a non-null licence, since _licence is read without a check.
    ''' </summary>
    Public Sub Formulaire_Configurer()
        _flag3 = False
        _flag4 = False
        KeyPart5Label.Text = _applicationText
        DescriptionBox.Text = ""
        KeyPart2TextBox.Text = ""
        StatusLabel2.Text = ""
        KeyPart3Label.Text = ""
        FillPartLabels()
        ' A new licence gets an editable description taken from the previous licence when one is
        ' set, with its error message, the directory of its XML path and its CP value joined into
        ' one line; an existing licence shows its own description read-only.
        If _licence.Nouvelle Then
            DescriptionBox.Enabled = True
            If Not _namedLicence2 Is Nothing Then
                DescriptionBox.Text = _namedLicence2.Description
                KeyPart3Label.Text = _namedLicence2.Message_Erreur & "" & _localisation.GetText(0, "", "") & "" & System.IO.Path.GetDirectoryName(_namedLicence2.Path_dans_XML) & "" & _localisation.GetText(0, "", "") & "" & _namedLicence2.CP_dans_XML
            End If

        Else
            DescriptionBox.Text = Me._licence.Description
            DescriptionBox.Enabled = False
        End If
        ' Display mode: entry controls are disabled, and the second SetButtonsState argument is
        ' true only for a two-part licence, while the date box, Cancel and Next follow
        ' _deletionPending.
        If Not _activationKey Is Nothing Then
            _flag1 = False
            Me.Text = _localisation.GetText(0, "", "")
            DisplayKeys()
            SetControlsEnabled(False)
            SetButtonsState(False, _licence.LIC_NbParties = 2)
            KeyPart2TextBox.Enabled = _deletionPending
            CancelButton.Enabled = _deletionPending
            NextButton.Visible = True
            NextButton.Enabled = _deletionPending
            OkButton.Focus()
        Else
            ' Entry mode: both key groups are emptied and made editable, Cancel is disabled and
            ' Next hidden.
            _flag1 = True
            Me.Text = _localisation.GetText(0, "", "")
            ClearFirstGroup()
            ClearSecondGroup()
            SetControlsEnabled(True)
            SetButtonsState(False, False)
            ' The date comes from ToShortDateString, so its format follows the current culture.
            KeyPart2TextBox.Text = _localisation.GetText(0, "", "", Today.ToShortDateString())
            KeyPart2TextBox.Enabled = True
            CancelButton.Enabled = False
            NextButton.Visible = False
            ' A pending value is parsed once and then cleared so a later call does not apply it
            ' again.
            If Not String.IsNullOrWhiteSpace(_emptyValue) Then
                ParseDetails(_emptyValue)
                _emptyValue = String.Empty
            End If
        End If
    End Sub

    Private Sub FillPartLabels()
        Dim l_msg() As String
        ' CType requires ClePoste to be a claClePosteRoot. The key must split into exactly six
        ' hyphen-separated segments (UBound 5): "A-B-C-D-E-F" puts "E" in KeyPart6Label and "F" in
        ' PartSixLabel, and any other count blanks the labels instead.
        l_msg = CType(_licenceManager.ClePoste, claClePosteRoot).CP.Split("-"c)
        If UBound(l_msg) = 5 Then
            PartOneLabel.Text = l_msg(0)
            PartTwoLabel.Text = l_msg(1)
            PartThreeLabel.Text = l_msg(2)
            PartFourLabel.Text = l_msg(3)
            KeyPart6Label.Text = l_msg(4)
            PartSixLabel.Text = l_msg(5)
        Else
            PartOneLabel.Text = ""
            PartTwoLabel.Text = ""
            PartThreeLabel.Text = ""
            PartFourLabel.Text = ""
            PartSixLabel.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Empties the ten text boxes of the first key group.
    ''' </summary>
    Private Sub ClearFirstGroup()
        KeyPart5TextBox.Text = ""
        KeyTextBox.Text = ""
        KeyPart10TextBox.Text = ""
        KeyPart9TextBox.Text = ""
        KeyPart8TextBox.Text = ""
        KeyPart7TextBox.Text = ""
        KeyPart1TextBox.Text = ""
        KeyPart6TextBox.Text = ""
        KeyPart4TextBox.Text = ""
        KeyPart3TextBox.Text = ""
    End Sub

    ''' <summary>
    ''' Empties the ten boxes of the second key group.
    ''' </summary>
    Private Sub ClearSecondGroup()
        KeyPart4Box.Text = ""
        KeyPart10Box.Text = ""
        KeyPart9Box.Text = ""
        KeyPart8Box.Text = ""
        KeyPart7Box.Text = ""
        KeyPart6Box.Text = ""
        KeyPart1Box.Text = ""
        KeyPart5Box.Text = ""
        KeyPart3Box.Text = ""
        KeyPart2Box.Text = ""
    End Sub

End Class
