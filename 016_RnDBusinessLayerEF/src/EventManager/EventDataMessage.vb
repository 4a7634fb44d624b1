' Carries the arguments of an event-processing request as a single object, so they can be
' serialized into a queued message.
Namespace EventManager
Public Class EventDataMessage

    Public Property TransactionId As Decimal

    Public Property ConnectionName As String

    Public Property TimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId

    Public Property UserName As String

    Public Property BrowserGuid As Guid

    Public Property IsGsmSession As Boolean

End Class
End Namespace
