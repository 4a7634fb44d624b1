' Declares a client that processes the events of one transaction against a named connection in a
' given time zone.
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone

Namespace Interfaces
Public Interface IEventManagerClient

    ''' <summary>
    ''' User name and browser GUID are optional; omitting the Guid passes its default value,
    ''' Guid.Empty.
    ''' </summary>
    Sub ProcessEvents(ByVal aTransactionId As Long, ByVal aConnectionStringName As String, ByVal aTimeZoneId As TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing)

End Interface
End Namespace
