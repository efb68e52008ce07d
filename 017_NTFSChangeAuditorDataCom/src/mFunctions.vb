Imports NTFSSecurityManagementSuiteCommon

Public Module mFunctions

    ''' <summary>
    ''' Sends one HTML mail through the SMTP server named in the alert settings, with no prompt.
    ''' Recipients are separated by ";" or ",". On failure ErrorMessage holds the reason.
    ''' </summary>
    Public Function SendEmailInNonInteractiveMode(ByVal Sender As String, ByVal Recipients As String, ByVal Subject As String, ByVal Body As String, ByVal SMTPServerName As String, ByRef ErrorMessage As String) As Boolean
        Try
            Using objMessage As New System.Net.Mail.MailMessage()
                objMessage.From = New System.Net.Mail.MailAddress(Sender)
                For Each strRecipient As String In Recipients.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    objMessage.To.Add(strRecipient.Trim())
                Next
                objMessage.Subject = Subject
                objMessage.Body = Body
                objMessage.IsBodyHtml = True
                Using objClient As New System.Net.Mail.SmtpClient(SMTPServerName)
                    objClient.Send(objMessage)
                End Using
            End Using
            Return True
        Catch ex As Exception
            ErrorMessage = ex.Message
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSChangeAuditorDataCom.mFunctions", "SendEmailInNonInteractiveMode")
        End Try
        Return False
    End Function

End Module
