' Sends one plain message to one recipient through System.Net.Mail, building an SmtpClient and a
' MailMessage from the given strings and attaching each listed file by path. Any failure, from the
' port conversion to the send itself, is thrown to the caller, so the function either returns True
' or raises. The Finally block releases the message, its attachments and the client in both cases.
Option Strict On
Option Explicit On

Imports System.Net.Mail

Namespace TaldeFen

    Public Class clsSendMailDotNet

        Public Function SendMail(ByVal SMTPServer As String, ByVal SMTPPort As String, ByVal EnableSSL As Boolean, ByVal SMTPUser As String, ByVal SMTPPass As String, ByVal Sendername As String, ByVal SenderEmail As String, ByVal RecipientName As String, ByVal RecipientEmail As String, ByVal Subject As String, ByVal Bodytext As String, ByVal colAttachmentFilenames As clsCollection(Of String)) As Boolean
            Dim SMTP As SmtpClient
            Dim Message As MailMessage
            Dim attachment As Attachment

            Try

                ' Blank names fall back to the address, and a blank subject becomes "No subject";
                ' a Nothing string throws here instead.
                If Sendername.Length = 0 Then Sendername = SenderEmail
                If RecipientName.Length = 0 Then RecipientName = RecipientEmail
                If Subject.Length = 0 Then Subject = "No subject"

                ' The port arrives as text; CInt throws for text that is not a number.
                SMTP = New SmtpClient(SMTPServer, CInt(SMTPPort))
                SMTP.EnableSsl = EnableSSL
                ' Credentials are set only when a user name is given; otherwise the client sends
                ' without them.
                If SMTPUser.Length > 0 Then SMTP.Credentials = New System.Net.NetworkCredential(SMTPUser, SMTPPass)

                Message = New System.Net.Mail.MailMessage
                Message.Sender = New MailAddress(SenderEmail, Sendername)
                Message.From = New MailAddress(SenderEmail, Sendername)
                Message.To.Add(New MailAddress(RecipientEmail, RecipientName))
                Message.Subject = Subject
                Message.Body = Bodytext

                'attach a file from disk
                For Each att As String In colAttachmentFilenames
                    attachment = New Attachment(att)
                    Message.Attachments.Add(attachment)
                Next

                SMTP.Send(Message)
                Return True

            Catch Ex As Exception
                Throw Ex
            Finally
                ' The attachments are disposed on their own, which closes their files on every
                ' runtime, then the message.
                If Message IsNot Nothing Then
                    Message.Attachments.Dispose()
                    Message.Dispose()
                End If
                If SMTP IsNot Nothing Then SMTP.Dispose()
            End Try
        End Function

    End Class
End Namespace
