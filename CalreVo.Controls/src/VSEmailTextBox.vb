' Validates box text as an email address: non-blank text that fails a case-insensitive pattern is
' selected, a warning appears with the label as caption, and validation fails. Otherwise the text
' is stored in BoxText and the inner TextBox, and returned through p_Value.
Imports System.Text.RegularExpressions

Public Class VSEmailTextBox
  Inherits VSTextBox

  ''' <summary>
  ''' Shared, so changing it affects every instance.
  ''' </summary>
  Private Shared _Msg_IncorrectEmail As String = "Adresse email incorrecte."

  <System.ComponentModel.Browsable(False)> _
  <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
  Public Shared Property Msg_IncorrectEmail() As String
    Get
      Return _Msg_IncorrectEmail
    End Get
    Set(ByVal value As String)
      _Msg_IncorrectEmail = value
    End Set
  End Property

  Protected Overrides Function f_Valider_Saisie(p_Text As String) As Boolean
    ' Passes Nothing, so the parsed value is discarded.
    Return f_Valider_Saisie(p_Text, Nothing)
  End Function

  Protected Overrides Function f_Valider_Saisie(p_Text As String, ByRef p_Value As Object) As Boolean
    ' vérification de l'email

    Dim _Regex As New Regex("^[a-z0-9_.-]+@[a-z0-9.-]{2,}\.[a-z]{2,}$", RegexOptions.IgnoreCase)

    If p_Text.Trim.Length > 0 AndAlso Not _Regex.IsMatch(p_Text) Then
      TextBox1.Select(0, TextBox1.Text.Length)
      MsgBox(_Msg_IncorrectEmail, MsgBoxStyle.Exclamation, Me.LabelText)
      Return False
    End If

    ' Unchanged text returns early, leaving p_Value unset.
    If Me.BoxText = p_Text Then Return True

    Me.BoxText = p_Text
    Me.TextBox1.Text = Me.BoxText

    p_Value = p_Text

    Return True

  End Function

End Class
