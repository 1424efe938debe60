Option Strict On
Option Explicit On

Imports VSKernel10
Imports VSCtl10
Imports CalreVo.Kernel


Partial Public Class frmCleActivationLN
    Inherits System.Windows.Forms.Form

#Region "Déclarations des variables privées"
#End Region

#Region "Méthodes privées"

    ''' <summary>
    ''' Compares the two declared activation keys on five fields in a fixed order: LIC_IL, LIC_VL,
    ''' LIC_CRCE, LIC_NC and Temporaire. At the first difference it writes a localised message into
    ''' KeyPart3Label and returns False. It returns True only when all five agree. ValidateLicence
    ''' calls it for two-part licences, and only after both keys have been declared valid.
    ''' </summary>
    Private Function ActivationsEqual() As Boolean

        If Me._activationKey.LIC_IL <> Me._activationKey2.LIC_IL Then
            Me.KeyPart3Label.Text = _localisation.GetText(0, "", "")
            Return False
        End If

        If Me._activationKey.LIC_VL <> Me._activationKey2.LIC_VL Then
            Me.KeyPart3Label.Text = _localisation.GetText(0, "", "")
            Return False
        End If

        If Me._activationKey.LIC_CRCE <> Me._activationKey2.LIC_CRCE Then
            Me.KeyPart3Label.Text = _localisation.GetText(0, "", "")
            Return False
        End If

        If Me._activationKey.LIC_NC <> Me._activationKey2.LIC_NC Then
            Me.KeyPart3Label.Text = _localisation.GetText(0, "", "")
            Return False
        End If

        If Me._activationKey.Temporaire <> Me._activationKey2.Temporaire Then
            Me.KeyPart3Label.Text = _localisation.GetText(0, "", "")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The key's description and the licence's DescriptionModifiee flag change only when the text
    ''' in KeyPart2TextBox differs from the stored description. Confirming without an edit therefore
    ''' leaves the flag as it was.
    ''' </summary>
    Private Sub SaveDescription()

        If Me._activationKey.Description <> Me.KeyPart2TextBox.Text Then

            _activationKey.Description = Me.KeyPart2TextBox.Text
            Me._licence.DescriptionModifiee = True

        End If

    End Sub

    ''' <summary>
    ''' The result is returned through the function name. OK sets it to True, and Cancel or any
    ''' other answer leaves it at its default False, which skips the deletion block.
    ''' OnValidateAndCloseClicked closes the form only on True.
    ''' </summary>
    Private Function ConfirmDelete() As Boolean

        Dim strCaption As String


        strCaption = _localisation.GetText(0, "NoText", "_1510_Capt_Suppression_CA")

        Select Case MsgBox(_localisation.GetText(0, "NoText", "_1511_Text_Suppression_CA_confirm", _activationKey.Texte_Statut), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, strCaption)
            Case MsgBoxResult.Ok : ConfirmDelete = True
            Case MsgBoxResult.Cancel : ConfirmDelete = False
            Case Else
        End Select

        If ConfirmDelete Then

            Try
                _licence.Supprimer_CA(_activationKey)
                ' The second key is removed only for two-part licences. If removing the first key
                ' throws, the second removal is never attempted and the Catch below runs instead.
                If _licence.LIC_NbParties = 2 Then
                    _licence.Supprimer_CA(Me._activationKey2)
                End If
            Catch ex As Exception
                MsgBox(_localisation.GetText(0, "NoText", "_1534_RAzflungqslpmpq") & vbCrLf & _
                       ex.Message & vbCrLf & _
                       _localisation.GetText(0, "NoText", "_1535_TheEnd"), MsgBoxStyle.Critical, Me.Text)
                ' After a failed deletion, both CancelButton and NextButton are disabled and
                ' _deletionPending is cleared. The user can then only leave through the remaining
                ' button.
                CancelButton.Enabled = False
                NextButton.Enabled = False
                _deletionPending = False
                Return False
            End Try
            Return True

        End If


    End Function

    ''' <summary>
    ''' Picks the option decoder from the licence's LIC_IL. Any licence type other than the two
    ''' handled here yields an empty string. The text is built from the licence's LIC_VL and the
    ''' first key's OPT field.
    ''' </summary>
    Private Function GetOptionsText() As String

        Dim Options As claOptionsProduits
        Select Case Me._licence.LIC_IL
            Case CShort(efpLicenceType.LICENCE_EnsReflexWEB)
                Options = New claOptionsReflexclient(Me._bag)
            Case CShort(efpLicenceType.LICENCE_DirectPlanning)
                Options = New claOptionsDirectPlanning(Me._bag)
            Case Else
                GetOptionsText = ""
                Exit Function
        End Select

        GetOptionsText = Options.Get_Text_Options(CInt(Me._licence.LIC_VL), Me._activationKey.OPT)

    End Function

    ''' <summary>
    ''' Enables or disables the ten text boxes of the first key together, and shows SecondaryButton,
    ''' which pastes key 1, only while they are enabled.
    ''' </summary>
    Private Sub SetControlsEnabled(ByVal enabled As Boolean)

        Me.KeyPart5TextBox.Enabled = enabled
        Me.KeyTextBox.Enabled = enabled
        Me.KeyPart10TextBox.Enabled = enabled
        Me.KeyPart9TextBox.Enabled = enabled
        Me.KeyPart8TextBox.Enabled = enabled
        Me.KeyPart7TextBox.Enabled = enabled
        Me.KeyPart1TextBox.Enabled = enabled
        Me.KeyPart6TextBox.Enabled = enabled
        Me.KeyPart4TextBox.Enabled = enabled
        Me.KeyPart3TextBox.Enabled = enabled
        Me.SecondaryButton.Visible = enabled

    End Sub

    ''' <summary>
    ''' Drives the second-key group. The visible argument controls whether its ten boxes and the two
    ''' labels are shown. The enabled argument controls whether those boxes accept input and whether
    ''' ActivateButton, which pastes key 2, is shown. Callers pass (True, True) for two-part
    ''' licences and (False, False) otherwise.
    ''' </summary>
    Private Sub SetButtonsState(ByVal enabled As Boolean, ByVal visible As Boolean)

        Me.StatusLabel.Visible = visible
        Me.InstructionLabel.Visible = visible
        Me.KeyPart4Box.Visible = visible
        Me.KeyPart10Box.Visible = visible
        Me.KeyPart9Box.Visible = visible
        Me.KeyPart8Box.Visible = visible
        Me.KeyPart7Box.Visible = visible
        Me.KeyPart6Box.Visible = visible
        Me.KeyPart1Box.Visible = visible
        Me.KeyPart5Box.Visible = visible
        Me.KeyPart3Box.Visible = visible
        Me.KeyPart2Box.Visible = visible
        Me.KeyPart4Box.Enabled = enabled
        Me.KeyPart10Box.Enabled = enabled
        Me.KeyPart9Box.Enabled = enabled
        Me.KeyPart8Box.Enabled = enabled
        Me.KeyPart7Box.Enabled = enabled
        Me.KeyPart6Box.Enabled = enabled
        Me.KeyPart1Box.Enabled = enabled
        Me.KeyPart5Box.Enabled = enabled
        Me.KeyPart3Box.Enabled = enabled
        Me.KeyPart2Box.Enabled = enabled
        Me.ActivateButton.Visible = enabled

    End Sub

    Private Sub ParseDetails(ByVal details As String)

        Dim parts As String() = details.Split("-"c)
        ' UBound >= 9 means at least ten dash-separated groups; any shorter string is ignored
        ' without a message. Groups after the tenth are dropped.
        If UBound(parts) >= 9 Then
            FillFieldsFromParts(parts)
        End If

    End Sub

    Private Sub FillFieldsFromParts(ByVal parts As String())

        ' While this flag is set, the TextChanged handlers do not move focus. Without it, each
        ' assignment below would send focus on to the next box in the middle of the fill.
        _autoTabSuspended = True
        ClearFirstGroup()
        Me.KeyPart5TextBox.Text = parts(0)
        Me.KeyTextBox.Text = parts(1)
        Me.KeyPart10TextBox.Text = parts(2)
        Me.KeyPart9TextBox.Text = parts(3)
        Me.KeyPart8TextBox.Text = parts(4)
        Me.KeyPart7TextBox.Text = parts(5)
        Me.KeyPart1TextBox.Text = parts(6)
        Me.KeyPart6TextBox.Text = parts(7)
        Me.KeyPart4TextBox.Text = parts(8)
        Me.KeyPart3TextBox.Text = parts(9)
        ' The key is submitted while auto-tab is still suspended, so the only focus changes are
        ' the explicit ones that SubmitActivation makes.
        SubmitActivation()
        _autoTabSuspended = False

    End Sub

    ''' <summary>
    ''' Mirrors FillFieldsFromParts for the second key. Groups 0 to 9 go into KeyPart4Box, 10, 9, 8,
    ''' 7, 6, 1, 5, 3 and 2 in that order, matching the concatenation order that SubmitSecondKey
    ''' reads back.
    ''' </summary>
    Private Sub FillSecondaryFields(ByVal parts As String())

        _autoTabSuspended = True
        ClearSecondGroup()
        Me.KeyPart4Box.Text = parts(0)
        Me.KeyPart10Box.Text = parts(1)
        Me.KeyPart9Box.Text = parts(2)
        Me.KeyPart8Box.Text = parts(3)
        Me.KeyPart7Box.Text = parts(4)
        Me.KeyPart6Box.Text = parts(5)
        Me.KeyPart1Box.Text = parts(6)
        Me.KeyPart5Box.Text = parts(7)
        Me.KeyPart3Box.Text = parts(8)
        Me.KeyPart2Box.Text = parts(9)
        SubmitSecondKey()
        _autoTabSuspended = False

    End Sub


#End Region

End Class
