' Declares one operation that sends an email described by an EmailDataDTO.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SendEmail
    Public Interface IEmailSender
        Sub SendEmail(ByVal emailData As EmailDataDTO)
    End Interface
End Namespace
