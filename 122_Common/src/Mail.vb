' Sends plain-text mail over SMTP from WPF code and reports every outcome to the user in message
' boxes instead of through return values. SendMail builds the sender and recipient addresses,
' assembles the message and sends it through the server constant with explicit credentials.
' SendMailEasy sends a fixed message through an SmtpClient created without arguments.
Imports System.Net.Mail
Imports System.Windows
Imports Common.VB

Public Class Mail
    ''' <summary>
    ''' Host handed to the SmtpClient in SendMail.
    ''' </summary>
    Public Const _CodexMailServer = "203.0.113.10"
    Public Const _MailFrom = "abgleich@mail.example"
    Public Const _MailFromDisplayName = "Beispiel Registrierung"
    Public Const _CrLf = "<br/>"
    Public Shared Sub SendMail(ByVal pstrMailAdressFrom As String, pstrDisplayNameFrom As String, ByVal pstrMailAdressTo As String, pstrDisplayNameTo As String, ByVal pstrBody As String, ByVal pstrSubject As String)
        Dim strFile1 As String = String.Empty
        Dim strFile2 As String = String.Empty

        Try
            ' Only an empty address or one without "@" is rejected here. Any other malformed
            ' address makes the MailAddress constructor throw, and that exception ends in the
            ' error dialog below.
            If String.IsNullOrEmpty(pstrMailAdressTo) OrElse Not pstrMailAdressTo.Contains("@") Then
                MessageBox.Show("Bitte überprüfen Sie die Mailadresse.", "prüfe Mail-Format...")
                Exit Sub
            End If
            ' UTF-8 is used to encode the display names in the headers, so names with umlauts are
            ' kept intact.
            Dim objMailFrom As New System.Net.Mail.MailAddress(pstrMailAdressFrom, pstrDisplayNameFrom, System.Text.Encoding.UTF8)
            Dim objMailTo As New System.Net.Mail.MailAddress(pstrMailAdressTo, pstrDisplayNameTo, System.Text.Encoding.UTF8)
            Using objMsg As New System.Net.Mail.MailMessage(objMailFrom, objMailTo)
            With objMsg
                .IsBodyHtml = False
                .Subject = pstrSubject
                .Body = pstrBody
                If Not String.IsNullOrEmpty(strFile1) AndAlso IO.File.Exists(strFile1) Then
                    .Attachments.Add(New Attachment(strFile1))
                End If
                If Not String.IsNullOrEmpty(strFile2) AndAlso IO.File.Exists(strFile2) Then
                    .Attachments.Add(New Attachment(strFile2))
                End If
            End With
            Using client As New SmtpClient(_CodexMailServer)
            ' The sender address is also used as the SMTP user name. UseDefaultCredentials must be
            ' False so that these credentials are sent in place of the Windows login.
            Dim MyCredential As New System.Net.NetworkCredential(pstrMailAdressFrom, "<SMTP_PASSWORD>")
            client.UseDefaultCredentials = False
            client.Credentials = MyCredential
            client.Port = 25

            client.Send(objMsg)
            ' This line is reached only after Send returns without throwing, so the success box
            ' never appears for a send that failed.
            MessageBox.Show("Mail mit den Registrierungsdaten wurde erfolgreich versendet.", "Mailversand...", MessageBoxButton.OK, MessageBoxImage.Information)
            End Using
            End Using
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Shared Sub SendMailEasy()
        Try
            Dim mail As MailMessage = New MailMessage()

            ' From adresse. UTF-8 wird je nach Mailserver nicht unterstützt, auch kein "äöü".
            mail.From = New MailAddress("absender@mail.example")

            ' Recipient. UTF-8 wird je nach Mailserver nicht unterstützt, auch kein "äöü".
            mail.To.Add(New MailAddress("empfaenger@mail.example"))

            ' Subject and body
            mail.Subject = "my subject"
            mail.Body = "my content"

            ' E-Mail senden.
            Dim smtp As New SmtpClient()
            smtp.Send(mail)
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
