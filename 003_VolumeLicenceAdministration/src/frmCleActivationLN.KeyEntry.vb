Imports CalreVo.Kernel

Partial Public Class frmCleActivationLN
    Inherits Form

#Region "Déclarations"

#End Region

#Region "Méthodes"

    ''' <summary>
    ''' Reads the clipboard, keeps only base-32 characters, splits the result into one or two
    ''' 37-character keys and spreads each key over ten boxes. Filling a group submits it. Every
    ''' failure, whether there is no text, an exception or a key that is too short, ends in the same
    ''' La1013 message.
    ''' </summary>
    Private Sub PasteKeyFromClipboard(ByVal part As Integer)
        Dim dataObject As IDataObject
        Dim firstKey As String
        Dim secondKey As String
        Dim clipboardText As String
        Dim parts() As String
        Dim keyFound As Boolean

        dataObject = Clipboard.GetDataObject
        clipboardText = String.Empty
        secondKey = String.Empty
        firstKey = String.Empty

        keyFound = False

        Try
            If dataObject.GetDataPresent(DataFormats.Text) = False Then
                MsgBox(_localisation.GetText(0, "Clef La presse-papier ne contient pas une clef d'activation", "La1013"), MsgBoxStyle.Exclamation, "")
                Exit Sub
            Else
                clipboardText = dataObject.GetData(DataFormats.Text)
            End If
        Catch
            MsgBox(_localisation.GetText(0, "Clef La presse-papier ne contient pas une clef d'activation", "La1013"), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End Try

        ' In Visual Basic, comparing a String to Nothing with = is also true for an empty string.
        ' Both a null and an empty clipboard text are therefore rejected here.
        If clipboardText = Nothing Then
            MsgBox(_localisation.GetText(0, "Clef La presse-papier ne contient pas une clef d'activation", "La1013"), MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

        firstKey = NumerationTools.CleanUp_Base32String(clipboardText)

        ' A cleaned text of at least 74 characters holds two keys. For 74 characters, characters 0
        ' to 36 become the first key and characters 37 to 73 the second. Anything beyond that
        ' stays on the second key.
        If firstKey.Length >= 74 Then
            secondKey = firstKey.Substring(37)
            firstKey = firstKey.Substring(0, 37)
        End If

        ' A text shorter than 37 characters leaves keyFound False and ends in the message below.
        If firstKey.Length >= 37 Then
            parts = ClaCleActivation.Grouper_CA(firstKey).Split("-"c)

            If UBound(parts) >= 9 Then
                If part = 1 Then
                    FillFieldsFromParts(parts)

                    If _licence.LIC_NbParties = 2 Then
                        ' _activationKey.Valide here reflects the SubmitActivation call that
                        ' FillFieldsFromParts just made. The second key is pasted only when the
                        ' first was accepted.
                        If _activationKey.Valide AndAlso secondKey.Length >= 37 Then
                            parts = ClaCleActivation.Grouper_CA(secondKey).Split("-"c)
                            If UBound(parts) >= 9 Then

                                FillSecondaryFields(parts)

                            End If
                        End If
                    End If
                Else
                    ' For part 2, the first 37 characters of the clipboard go into the second
                    ' group. A single key pasted into the second group therefore lands there.
                    FillSecondaryFields(parts)
                End If

                keyFound = True
                ' Focus goes to CancelButton, whose Click runs OnOkClicked.
                CancelButton.Focus()
            End If
        End If

        If keyFound = False Then
            MsgBox(_localisation.GetText(0, "Clef La presse-papier ne contient pas une clef d'activation", "La1013"), MsgBoxStyle.Exclamation, "")
        End If
    End Sub

    ''' <summary>
    ''' The Do ... Loop While False block runs once, and Exit Do serves as an early return. The
    ''' first box moves on after exactly 1 character, and the nine boxes that follow after exactly 4
    ''' each. That makes 1 + 9 × 4 = 37 characters, the key length PasteKeyFromClipboard expects.
    ''' </summary>
    Private Sub AdvanceKey1Box1(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart5TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart5TextBox.TextLength <> 1 Then
                Exit Do
            End If

            KeyTextBox.Focus()
        Loop While False
    End Sub

    ''' <summary>
    ''' The first-key chain runs KeyPart5TextBox, KeyTextBox, KeyPart10TextBox, 9, 8, 7, 1, 6, 4 and
    ''' 3, then on to KeyPart2TextBox. This is the same order in which the boxes are concatenated
    ''' into _keyText.
    ''' </summary>
    Private Sub AdvanceKey1Box2(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyTextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyTextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart10TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box3(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart10TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart10TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart9TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box4(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart9TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart9TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart8TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box5(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart8TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart8TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart7TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box6(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart7TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart7TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart1TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box7(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart1TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart1TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart6TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box8(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart6TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart6TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart4TextBox.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey1Box9(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart4TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart4TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart3TextBox.Focus()
        Loop While False
    End Sub

    ''' <summary>
    ''' The last first-key box hands focus to KeyPart2TextBox, the description field, not to the
    ''' second key. Its Leave event then runs OnPrimaryResetClicked, which submits the key.
    ''' </summary>
    Private Sub AdvanceKey1Box10(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart3TextBox.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart3TextBox.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart2TextBox.Focus()
        Loop While False
    End Sub

    ''' <summary>
    ''' The second-key chain starts with a 1-character box, like the first, and runs KeyPart4Box,
    ''' 10, 9, 8, 7, 6, 1, 5, 3 and 2.
    ''' </summary>
    Private Sub AdvanceKey2Box1(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart4Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart4Box.TextLength <> 1 Then
                Exit Do
            End If

            KeyPart10Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box2(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart10Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart10Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart9Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box3(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart9Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart9Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart8Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box4(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart8Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart8Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart7Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box5(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart7Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart7Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart6Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box6(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart6Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart6Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart1Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box7(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart1Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart1Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart5Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box8(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart5Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart5Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart3Box.Focus()
        Loop While False
    End Sub

    Private Sub AdvanceKey2Box9(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart3Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart3Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart2Box.Focus()
        Loop While False
    End Sub

    ''' <summary>
    ''' After the last second-key box, focus returns to the description field. Leaving KeyPart2Box
    ''' runs OnSecondaryResetClicked.
    ''' </summary>
    Private Sub AdvanceKey2Box10(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart2Box.TextChanged
        Do
            If _autoTabSuspended Then
                Exit Do
            End If

            If KeyPart2Box.TextLength <> 4 Then
                Exit Do
            End If

            KeyPart2TextBox.Focus()
        Loop While False
    End Sub

    ''' <summary>
    ''' Handles Leave on eight of the ten first-key boxes. The first box is excluded, and the last
    ''' box submits fully through OnPrimaryResetClicked. Nothing happens until SubmitActivation has
    ''' set _flag3. The key is declared again only when the concatenated text differs from _keyText,
    ''' so tabbing through unchanged boxes costs nothing.
    ''' </summary>
    Private Sub VerifyPrimaryKey(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart1TextBox.Leave, KeyPart4TextBox.Leave, KeyPart6TextBox.Leave, KeyPart7TextBox.Leave, KeyPart8TextBox.Leave, KeyPart9TextBox.Leave, KeyPart10TextBox.Leave, KeyTextBox.Leave
        Dim enteredKey As String
        Do
            If _flag3 = False Then
                Exit Do
            End If

            enteredKey = KeyPart5TextBox.Text & KeyTextBox.Text & KeyPart10TextBox.Text & KeyPart9TextBox.Text & KeyPart8TextBox.Text & KeyPart7TextBox.Text & KeyPart1TextBox.Text & KeyPart6TextBox.Text & KeyPart4TextBox.Text & KeyPart3TextBox.Text

            Do
                If enteredKey = _keyText Then
                    Exit Do
                End If

                _keyText = enteredKey
                _activationKey = _licenceManager.Declarer_CA(_licence, _keyText, 1)

                If _activationKey.Valide = True Then
                    StatusLabel2.Text = ""
                    KeyPart3Label.Text = ""

                    ' A valid one-part key enables confirmation at once. A two-part key instead
                    ' reveals the second group and sends the user there.
                    If _licence.LIC_NbParties = 1 Then
                        CancelButton.Enabled = True
                        CancelButton.Focus()
                    Else
                        SetButtonsState(True, True)
                        KeyPart4Box.Focus()
                    End If
                Else
                    ' An invalid key keeps confirmation disabled until a later edit produces a
                    ' valid declaration.
                    KeyPart3Label.Text = _activationKey.Message_Erreur
                    CancelButton.Enabled = False
                End If

            Loop While False

        Loop While False
    End Sub

    ''' <summary>
    ''' Unlike VerifyPrimaryKey, this runs SubmitActivation on every Leave of the last box, whether
    ''' or not _flag3 is set and whether or not the text changed.
    ''' </summary>
    Private Sub OnPrimaryResetClicked(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart3TextBox.Leave
        SubmitActivation()
    End Sub

    ''' <summary>
    ''' The same scheme applies to the second key: it waits for _flag4 from SubmitSecondKey and
    ''' declares part 2 again only when the text differs from _activationCode. KeyPart4Box and
    ''' KeyPart2Box are excluded here.
    ''' </summary>
    Private Sub VerifySecondaryKey(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart1Box.Leave, KeyPart3Box.Leave, KeyPart5Box.Leave, KeyPart6Box.Leave, KeyPart7Box.Leave, KeyPart8Box.Leave, KeyPart9Box.Leave, KeyPart10Box.Leave
        Dim enteredKey As String

        Do
            If _flag4 = False Then
                Exit Do
            End If

            enteredKey = KeyPart4Box.Text & KeyPart10Box.Text & KeyPart9Box.Text & KeyPart8Box.Text & KeyPart7Box.Text & KeyPart6Box.Text & KeyPart1Box.Text & KeyPart5Box.Text & KeyPart3Box.Text & KeyPart2Box.Text

            Do
                If enteredKey = _activationCode Then
                    Exit Do
                End If

                _activationCode = enteredKey
                _activationKey2 = _licenceManager.Declarer_CA(_licence, _activationCode, 2)

                If _activationKey2.Valide = True Then
                    KeyPart3Label.Text = ""
                    CancelButton.Enabled = True
                    CancelButton.Focus()
                Else
                    ' The second-key error is followed by a localised line that receives the part
                    ' number 2 as its argument.
                    KeyPart3Label.Text = _activationKey2.Message_Erreur & vbNewLine & _localisation.GetText(0, "Message La clé saisie n'est pas valide", "La1015", {2}) & "." & vbNewLine
                    CancelButton.Enabled = False
                End If

            Loop While False

        Loop While False
    End Sub

    Private Sub OnSecondaryResetClicked(ByVal expediteur As Object, ByVal e As System.EventArgs) Handles KeyPart2Box.Leave
        SubmitSecondKey()
    End Sub

    ''' <summary>
    ''' Select Case True takes the first case that holds. Characters that pass the base-32 test
    ''' after upper-casing go through as typed, and so do control characters such as Backspace. An O
    ''' that the test rejects is replaced by the digit 0. Any other key is swallowed by setting
    ''' Handled.
    ''' </summary>
    Private Sub FilterKey1Keypress(ByVal expediteur As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles KeyPart1TextBox.KeyPress, KeyPart3TextBox.KeyPress, KeyPart4TextBox.KeyPress, KeyPart5TextBox.KeyPress, KeyPart6TextBox.KeyPress, KeyPart7TextBox.KeyPress, KeyPart8TextBox.KeyPress, KeyPart9TextBox.KeyPress, KeyPart10TextBox.KeyPress, KeyTextBox.KeyPress
        Select Case True
            Case NumerationTools.IsBase32Char(Char.ToUpper(e.KeyChar))
            Case Char.IsControl(e.KeyChar)
            Case Else
                If Char.ToUpper(e.KeyChar) = "O"c Then
                    e.KeyChar = "0"c
                Else
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+V in any first-key box sends the whole clipboard through PasteKeyFromClipboard(1). The
    ''' text is then split across all ten boxes and submitted, instead of landing in the one focused
    ''' box.
    ''' </summary>
    Private Sub PasteKey1OnCtrlV(ByVal expediteur As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles KeyPart1TextBox.KeyDown, KeyPart3TextBox.KeyDown, KeyPart4TextBox.KeyDown, KeyPart5TextBox.KeyDown, KeyPart6TextBox.KeyDown, KeyPart7TextBox.KeyDown, KeyPart8TextBox.KeyDown, KeyPart9TextBox.KeyDown, KeyPart10TextBox.KeyDown, KeyTextBox.KeyDown
        If e.KeyCode = Keys.V And e.Control Then
            PasteKeyFromClipboard(1)
            e.Handled = True
        End If
    End Sub

    Private Sub FilterKey2Keypress(ByVal expediteur As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles KeyPart1Box.KeyPress, KeyPart2Box.KeyPress, KeyPart3Box.KeyPress, KeyPart4Box.KeyPress, KeyPart5Box.KeyPress, KeyPart6Box.KeyPress, KeyPart7Box.KeyPress, KeyPart8Box.KeyPress, KeyPart9Box.KeyPress, KeyPart10Box.KeyPress
        Select Case True
            Case NumerationTools.IsBase32Char(Char.ToUpper(e.KeyChar))
            Case Char.IsControl(e.KeyChar)
            Case Else
                If Char.ToUpper(e.KeyChar) = "O"c Then
                    e.KeyChar = "0"c
                Else
                    e.Handled = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+V in a second-key box goes through the same path with part 2, so the first 37 cleaned
    ''' characters fill the second group.
    ''' </summary>
    Private Sub PasteKey2OnCtrlV(ByVal expediteur As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles KeyPart1Box.KeyDown, KeyPart2Box.KeyDown, KeyPart3Box.KeyDown, KeyPart4Box.KeyDown, KeyPart5Box.KeyDown, KeyPart6Box.KeyDown, KeyPart7Box.KeyDown, KeyPart8Box.KeyDown, KeyPart9Box.KeyDown, KeyPart10Box.KeyDown
        If e.KeyCode = Keys.V And e.Control Then
            PasteKeyFromClipboard(2)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' SecondaryButton is the paste button for key 1; SetControlsEnabled shows it only while the
    ''' first group is editable.
    ''' </summary>
    Private Sub PasteKey1Clicked(ByVal expediteur As Object, ByVal e As EventArgs) Handles SecondaryButton.Click
        PasteKeyFromClipboard(1)
    End Sub

    ''' <summary>
    ''' ActivateButton pastes key 2; SetButtonsState shows it only when the second group is enabled.
    ''' </summary>
    Private Sub PasteKey2Clicked(ByVal expediteur As Object, ByVal e As EventArgs) Handles ActivateButton.Click
        PasteKeyFromClipboard(2)
    End Sub

    ''' <summary>
    ''' OkButton closes the form with a Cancel result.
    ''' </summary>
    Private Sub OnCancelClicked(ByVal expediteur As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub OnCopyPosteClicked(ByVal expediteur As System.Object, ByVal e As System.EventArgs) Handles PrimaryButton.Click
        Clipboard.SetDataObject(_licenceManager.ClePoste.CP)
    End Sub

    ''' <summary>
    ''' NextButton closes the form with OK only if the deletion was confirmed and both removals
    ''' succeeded.
    ''' </summary>
    Private Sub OnValidateAndCloseClicked(ByVal expediteur As System.Object, ByVal e As System.EventArgs) Handles NextButton.Click
        If ConfirmDelete() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' When _flag1 is set, the keys are declared again and saved through ValidateLicence. On
    ''' failure the form stays open with the error shown. When _flag1 is clear, only the description
    ''' is saved before closing.
    ''' </summary>
    Private Sub OnOkClicked(ByVal expediteur As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        If _flag1 Then
            If ValidateLicence() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Exit Sub
            End If
        Else
            SaveDescription()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

#End Region

End Class
