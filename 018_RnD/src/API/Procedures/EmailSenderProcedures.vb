' Sends an email by copying the subject, body, priority and the To, Cc and Bcc contact lists from
' the API email data into an EmailDataDTO, then passing that DTO to the business factory's email
' sender.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace API.Procedures
    Friend Class EmailSenderProcedures : Inherits Procedure : Implements IEmailSenderProcedures

        Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Sub SendEmail(emailData As Model.Email.IEmailData) Implements IEmailSenderProcedures.SendEmail
            Dim lanDto As EmailDataDTO = New EmailDataDTO(emailData.Subject,
                                                          emailData.Body,
                                                          emailData.MailPriority,
                                                          emailData.ToContactList,
                                                          emailData.CcContactList,
                                                          emailData.BccContactList)
            ' Nothing is returned to the caller; whatever happens on delivery is up to the
            ' EmailSender.
            BusinessObjectFactory.EmailSender.SendEmail(lanDto)
        End Sub
    End Class
End Namespace
