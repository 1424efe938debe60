''' <summary>
''' Left by an obfuscator: its calls hide the program's strings. Nothing is decoded here:
''' the text given (always empty) is returned as it is.
''' </summary>
Friend NotInheritable Class StringDecryptor
    Public Shared Function Decrypt(ByVal p_Text As String, ByVal p_Key As Integer) As String
        Return p_Text
    End Function
End Class
