' Gives the client's current time and maps IANA zone ids to TimeZoneInfo.
Namespace API.Procedures
  Public Interface ITimeZoneProcedures
    Function ClientTimeZoneNow() As DateTimeOffset
    Function ConvertToWindowsTimeZone(ByVal aIanaTimeZoneId As String) As TimeZoneInfo
  End Interface
End Namespace
