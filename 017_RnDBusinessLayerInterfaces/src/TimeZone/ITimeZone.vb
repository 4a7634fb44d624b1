' Declares access to a TimeZoneInfo and to the current time in the client zone, conversion from an
' IANA id to a Windows zone, and validation of a zone id.
Namespace TimeZone
    Public Interface ITimeZone
        ReadOnly Property TimeZoneInfo As System.TimeZoneInfo

        Function ClientTimeZoneNow() As DateTimeOffset

        Function ConvertToWindowsTimeZone(ByVal aIanaId As String) As TimeZoneInfo

        Function IsTimeZoneIdValid(ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId) As Boolean
    End Interface
End Namespace
