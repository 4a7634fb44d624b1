' Describes one email message: subject, body, a priority held as text, and separate string lists
' for To, Cc and Bcc recipients.
Namespace Model.Email
    Public Interface IEmailData

        Property Subject As String
        Property Body As String
        Property MailPriority As String
        Property ToContactList As List(Of String)
        Property CcContactList As List(Of String)
        Property BccContactList As List(Of String)

    End Interface
End Namespace
