' General functions shared by the pages: session check, dates, client scripts, the log file and mail.
Public Class GenFunction

    ''' <summary>
    ''' Only UserCode is checked; Redirect(url) ends the response, so the caller's code after this
    ''' call does not run for a signed-out user.
    ''' </summary>
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If context.Session("UserCode") Is Nothing Then
            context.Response.Redirect("~/Login.aspx")
        End If
    End Sub

    Public Function ConvertToDate(ByVal text As String, ByRef value As DateTime, ByVal format As String) As Boolean
        ' Accepts only the exact format in the invariant culture; a date that does not exist, such
        ' as 31/02/2026 with dd/MM/yyyy, returns False and sets value to DateTime.MinValue.
        Return DateTime.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    ' Startup scripts run after the page's controls; blocks run where the form begins.
    Public Sub RunScript(ByVal page As Page, ByVal script As String, ByVal startup As Boolean)
        If startup Then
            ' A fresh Guid key on each call keeps two scripts in one response apart, because a
            ' repeated type and key is registered only once; True wraps the script in script tags.
            ScriptManager.RegisterStartupScript(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        Else
            ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        End If
    End Sub

    Public Sub AddToLogFile(ByVal message As String, Optional ByVal userCode As String = "", Optional ByVal pageName As String = "", Optional ByVal ex As Exception = Nothing)
        Dim line As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & " " & userCode & " " & pageName & " " & If(ex Is Nothing, "", ex.ToString())
        ' TrimEnd drops the spaces that empty optional parts leave; the file is created in the
        ' application folder on the first write.
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt"), line.TrimEnd() & Environment.NewLine)
    End Sub

    Public Function SendMail(ByVal mailTo As String, ByVal subject As String, ByVal body As String, ByVal cc As String, ByVal bcc As String) As Boolean
        Return SendAttachedMail(mailTo, subject, body, cc, bcc, True, Nothing, Nothing)
    End Function

    ' Sends through the smtp settings of the configuration (system.net/mailSettings).
    Public Function SendAttachedMail(ByVal mailTo As String, ByVal subject As String, ByVal body As String, ByVal cc As String, ByVal bcc As String,
                                     ByVal isBodyHtml As Boolean, ByVal attachment As Stream, ByVal fileName As String) As Boolean
        Try
            Using message As New MailMessage(), client As New SmtpClient()
                ' An address that is not well formed throws FormatException here, so the method
                ' returns False; in VB a Nothing cc or bcc equals "" and is skipped.
                message.To.Add(mailTo)
                If cc <> "" Then message.CC.Add(cc)
                If bcc <> "" Then message.Bcc.Add(bcc)
                message.Subject = subject
                message.Body = body
                message.IsBodyHtml = isBodyHtml
                If attachment IsNot Nothing Then message.Attachments.Add(New Attachment(attachment, fileName, "application/pdf"))
                client.Send(message)
            End Using
            Return True
        Catch ex As Exception
            ' Every failure, from address format to SMTP, is logged and reported as False instead
            ' of thrown.
            AddToLogFile("Method : SendAttachedMail , Exception: " & ex.Message, "", "", ex)
            Return False
        End Try
    End Function
End Class
