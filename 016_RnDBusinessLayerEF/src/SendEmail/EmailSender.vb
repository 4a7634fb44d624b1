' Sends an HTML email described by an EmailDataDTO over SMTP, using server settings read from the
' emailServerSettings/emailServer configuration section. SendEmail builds a fresh SmtpClient from
' those settings and fills the message. It then picks credentials and the sender address, sends,
' and disposes both objects whether the send succeeds or throws. The sender is either the
' configured global mailbox or the current session user's primary email from the contact table,
' depending on the UseDefaultCredentials setting. When SSL is on, a certificate callback also
' accepts a server certificate whose only error is a host-name mismatch, if its subject and issuer
' equal configured values.
Imports System.Net
Imports System.Net.Mail
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Resources
Imports RnD.BusinessLayer.Interfaces
Imports System.Configuration
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.SendEmail
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.Configuration
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace SendEmail

  Friend Class EmailSender
      Inherits Base.BusinessObject
      Implements IEmailSender

    private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(EmailSender))

    private ReadOnly mMailServerConfiguration As IEmailServerConfiguration

    Friend Sub New(aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
      ' The section is read on every construction, and every later member reads settings through
      ' this field, so the section must be present in configuration.
      mMailServerConfiguration = CType(System.Configuration.ConfigurationManager.GetSection("emailServerSettings/emailServer"), IEmailServerConfiguration)
    End Sub

    Friend Sub SendEmail(emailData As EmailDataDTO)
        Using mailMsg = New MailMessage
            Using smptpClient = New SmtpClient
                Log.Info("Initializing SMTP client.")
                ' This must run before SetupCredentials, which branches on the
                ' UseDefaultCredentials value set here.
                InitSmtpClient(smptpClient)
                Log.Info("Initializing SMTP client finished.")

                InitMail(mailMsg, emailData)

                SetupCredentials(smptpClient, mailMsg)

                smptpClient.Send(mailMsg)
            End Using
        End Using

      End Sub
       ''' <summary>
       ''' The interface member forwards to the Friend method, so callers inside the assembly and
       ''' callers through IEmailSender take the same path.
       ''' </summary>
       Private Sub IEmailSender_SendEmail(emailData As EmailDataDTO) Implements IEmailSender.SendEmail
        SendEmail(emailData)
    End Sub

        ''' <summary>
        ''' Accepts a certificate with no policy errors, or one that passes
        ''' IsCertificateValidButUsedForOtherDomain; any other result rejects the connection.
        ''' </summary>
        private Function CustomCertValidation(aSender As Object, aCertificate As X509Certificate, aChain As X509Chain, aErrors As SslPolicyErrors) As Boolean
    If aErrors = SslPolicyErrors.None Then
      Return True


    elseif IsCertificateValidButUsedForOtherDomain(aErrors, aCertificate)
      Return true
      else
      Return false
    end if

  End Function

      private Function IsCertificateValidButUsedForOtherDomain(aErrors As SslPolicyErrors, aCertificate As X509Certificate) As Boolean
    ' The flags value is compared with =, so a name mismatch combined with a chain error does not
    ' qualify; subject and issuer must match the configured strings exactly.
    If aErrors = SslPolicyErrors.RemoteCertificateNameMismatch AndAlso aCertificate.Subject = mMailServerConfiguration.CertificateSubject Then
        Return aCertificate.Issuer = mMailServerConfiguration.CertificateIssuer
    End If
      return False
    End Function

      private Sub SetupCredentials(aSmtpClient As SmtpClient, aMail As MailMessage)
        ' With explicit credentials the mail goes out from the configured global mailbox under its
        ' display name; with default credentials it goes out from the logged-in user's own
        ' address.
        If Not aSmtpClient.UseDefaultCredentials Then

      aSmtpClient.Credentials =  new System.Net.NetworkCredential(mMailServerConfiguration.GlobalEmail,
                                                                               mMailServerConfiguration.GlobalEmailPassword,
                                                                               mMailServerConfiguration.Domain)


        aMail.From = new Mail.MailAddress(mMailServerConfiguration.GlobalEmail, mMailServerConfiguration.GlobalEmailDisplayName)
        Else
          Dim fromMail = GetMailForCurrentUser()
        aMail.From = new Mail.MailAddress(fromMail)

        End If

      End Sub

        Private Function GetMailForCurrentUser() As String
        Dim currentUserId = Session.User.UserId
        Dim currentUser = Session.Context.RndvContact _
            .Where(Function(c) c.CONTACT = currentUserId) _
            .Select(Function(c) c.PRIMARY_EMAIL) _
            .FirstOrDefault

        ' FirstOrDefault yields Nothing when no contact row has the user's id or the email is
        ' empty in the row, and that becomes a translated CurrentUserNotFound exception.
        If currentUser Is Nothing Then Throw New Exception(GetTranslatedException("CurrentUserNotFound"))
        Return currentUser
    End Function

      private Sub InitMail(aMail As MailMessage, aEmailData As EmailDataDTO)
          aMail.Subject = aEmailData.Subject
          ' The body is always sent as HTML, whatever the DTO contains.
          aMail.IsBodyHtml = True
          aMail.Body = aEmailData.Body
          aMail.Priority = GetMailPriority(aEmailData.MailPriority)

           For Each mailTo As String In aEmailData.ToContactList
            aMail.To.Add(mailTo)
        Next

        For Each mailTo As String In aEmailData.CcContactList
            aMail.CC.Add(mailTo)
        Next

        For Each mailTo As String In aEmailData.BccContactList
            aMail.Bcc.Add(mailTo)
        Next
      End Sub

      private Sub InitSmtpClient(aSmtpClient As SmtpClient)
        aSmtpClient.Host = mMailServerConfiguration.Host
        with aSmtpClient

            With .ServicePoint
                .MaxIdleTime = mMailServerConfiguration.MaxIdleTime
            End With

            .Port = mMailServerConfiguration.Port
            .EnableSsl = mMailServerConfiguration.EnableSSL
            .UseDefaultCredentials = mMailServerConfiguration.UseDefaultCredentials

        End with

          If aSmtpClient.EnableSsl Then
              aSmtpClient.DeliveryMethod = SmtpDeliveryMethod.Network
              ' The callback is set on ServicePointManager, which the whole process shares, and it
              ' stays in place after this send.
              ServicePointManager.ServerCertificateValidationCallback = AddressOf CustomCertValidation
          End If
      End Sub

      Private Const MailPriorityHigh As String = "high"
      Private Const MailPriorityLow As String = "low"

      Private Function GetMailPriority(aPriorityConfig As String) As MailPriority
        ' Matching ignores case: "HIGH" becomes "high" and maps to High, while any other text such
        ' as "urgent" falls to Normal.
        aPriorityConfig = aPriorityConfig.ToLower()

        Select Case aPriorityConfig
            Case MailPriorityHigh
                Return MailPriority.High
            Case MailPriorityLow
                Return MailPriority.Low
            Case Else
                Return MailPriority.Normal
        End Select
    End Function
  End Class
End Namespace
