' Stand-in for the workstation's MAPI mail client (the Simple MAPI MAPISendMail call with its compose
' dialog), which is not here. Instead of opening a compose window, it writes each message as an unsent
' draft (.eml file, RFC 5322 / MIME, header "X-Unsent: 1") into a folder: the one named by the
' environment variable VLA_MAIL_FOLDER, else "vla-mail" in the user's home folder. The draft can be
' opened and sent with any mail program. Return codes are those of MAPISendMail.

Imports System.IO
Imports System.Text

Namespace Stubs

    Public NotInheritable Class MapiMailClient

        Private Const SUCCESS_SUCCESS As Integer = 0
        Private Const MAPI_E_FAILURE As Integer = 2
        Private Const MAPI_E_ATTACHMENT_NOT_FOUND As Integer = 11

        Public Const MAIL_FOLDER_VARIABLE As String = "VLA_MAIL_FOLDER"

        Private Sub New()
        End Sub

        ''' <summary>Folder where the drafts are written</summary>
        Private Shared Function MailFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable(MAIL_FOLDER_VARIABLE)
            If String.IsNullOrWhiteSpace(folder) Then
                folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "vla-mail")
            End If
            Return folder
        End Function

        ''' <summary>Writes the message as a draft .eml file</summary>
        ''' <param name="lastError">"" on success, else the reason of the failure</param>
        ''' <returns>MAPISendMail code: 0 success, 2 failure, 11 attachment not found</returns>
        Public Shared Function SendMail(ByVal subject As String, ByVal body As String, ByVal recipients As IEnumerable(Of String),
                                        ByVal attachments As IEnumerable(Of String), ByRef lastError As String) As Integer
            lastError = ""

            For Each attachment As String In attachments
                If Not File.Exists(attachment) Then
                    lastError = "Attachment not found: " & attachment
                    Return MAPI_E_ATTACHMENT_NOT_FOUND
                End If
            Next

            Try
                Dim boundary As String = "----=_Part_" & Guid.NewGuid().ToString("N")
                Dim mail As New StringBuilder

                mail.Append("X-Unsent: 1").Append(vbCrLf)
                Dim toList As New List(Of String)
                For Each recipient As String In recipients
                    If Not String.IsNullOrWhiteSpace(recipient) Then toList.Add(EncodeHeader(recipient.Trim()))
                Next
                If toList.Count > 0 Then mail.Append("To: ").Append(String.Join(", ", toList)).Append(vbCrLf)
                mail.Append("Subject: ").Append(EncodeHeader(If(subject, ""))).Append(vbCrLf)
                mail.Append("Date: ").Append(DateTimeOffset.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", Globalization.CultureInfo.InvariantCulture)) _
                    .Append(DateTimeOffset.Now.ToString("zzz", Globalization.CultureInfo.InvariantCulture).Replace(":", "")).Append(vbCrLf)
                mail.Append("MIME-Version: 1.0").Append(vbCrLf)
                mail.Append("Content-Type: multipart/mixed; boundary=""").Append(boundary).Append("""").Append(vbCrLf)
                mail.Append(vbCrLf)

                mail.Append("--").Append(boundary).Append(vbCrLf)
                mail.Append("Content-Type: text/plain; charset=utf-8").Append(vbCrLf)
                mail.Append("Content-Transfer-Encoding: base64").Append(vbCrLf).Append(vbCrLf)
                mail.Append(Base64Lines(Encoding.UTF8.GetBytes(If(body, ""))))

                For Each attachment As String In attachments
                    Dim name As String = EncodeHeader(Path.GetFileName(attachment))
                    mail.Append("--").Append(boundary).Append(vbCrLf)
                    mail.Append("Content-Type: application/octet-stream; name=""").Append(name).Append("""").Append(vbCrLf)
                    mail.Append("Content-Transfer-Encoding: base64").Append(vbCrLf)
                    mail.Append("Content-Disposition: attachment; filename=""").Append(name).Append("""").Append(vbCrLf).Append(vbCrLf)
                    mail.Append(Base64Lines(File.ReadAllBytes(attachment)))
                Next
                mail.Append("--").Append(boundary).Append("--").Append(vbCrLf)

                Dim folder As String = MailFolder()
                Directory.CreateDirectory(folder)
                Dim fileName As String = DateTime.Now.ToString("yyyyMMdd-HHmmss-fff", Globalization.CultureInfo.InvariantCulture) & "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".eml"
                File.WriteAllText(Path.Combine(folder, fileName), mail.ToString(), New UTF8Encoding(False))
            Catch ex As Exception
                lastError = ex.Message
                Return MAPI_E_FAILURE
            End Try

            Return SUCCESS_SUCCESS
        End Function

        ''' <summary>Header text: as is when printable ASCII, else an RFC 2047 encoded word</summary>
        Private Shared Function EncodeHeader(ByVal text As String) As String
            For Each c As Char In text
                If AscW(c) < 32 OrElse AscW(c) > 126 OrElse c = """"c Then
                    Return "=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(text)) & "?="
                End If
            Next
            Return text
        End Function

        Private Shared Function Base64Lines(ByVal data() As Byte) As String
            Dim encoded As String = Convert.ToBase64String(data)
            Dim lines As New StringBuilder
            For i As Integer = 0 To encoded.Length - 1 Step 76
                lines.Append(encoded.Substring(i, Math.Min(76, encoded.Length - i))).Append(vbCrLf)
            Next
            Return lines.ToString()
        End Function

    End Class

End Namespace
