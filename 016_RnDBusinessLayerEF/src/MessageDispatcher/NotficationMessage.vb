' Holds a notification together with a user name and an optional browser Guid that defaults to
' Nothing.
Imports RnD.Messages.Interfaces.Data
Namespace MessageDispatcher
    Public Class NotficationMessage
        Public Property Notification() As Notification
        Public Property Username() As String = ""
        Public Property BrowserGuid() As Guid? = Nothing
    End Class
End Namespace
