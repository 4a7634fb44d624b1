''' <summary>
''' Progress messages of the enquiry business objects. Nothing in this back end shows them to a
''' user, so they go to the log at Info level.
''' </summary>
Friend NotInheritable Class MessageService

    Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(MessageService))

    Private Sub New()
    End Sub

    Friend Shared Sub SendMessage(ByVal aMessage As String)
        Log.Info(aMessage)
    End Sub

End Class
