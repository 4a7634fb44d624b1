' Exception that carries a message and, when built with the second constructor, the EventData that
' caused it. That constructor rejects a null event; the message-only constructor leaves Event as
' Nothing.
Imports RnD.BusinessLayer.EF.EventManager

<Serializable>
Public Class EventManagerException
    Inherits Exception

    Private ReadOnly mEvent As EventData
    Public Sub New(aMessage As String)
        MyBase.New(aMessage)
    End Sub
    Public Sub New(aMessage As String, aEvent As EventData)
        MyBase.New(aMessage)
        If aEvent Is Nothing Then
            Throw New ArgumentNullException("aEvent")
        End If
        mEvent = aEvent
    End Sub

    Public ReadOnly Property [Event] As EventData
        Get
            Return mEvent
        End Get
    End Property

End Class
