' Declares sending one email described by an IEmailData object.
Imports RnD.Model.Email

Namespace API.Procedures
    Public Interface IEmailSenderProcedures
        Sub SendEmail(emailData As IEmailData)
    End Interface
End Namespace
