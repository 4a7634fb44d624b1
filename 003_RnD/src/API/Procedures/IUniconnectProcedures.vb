' Sets the time zone by id; the id is read as IANA unless another database is given.
Namespace API.Procedures
  Public Interface IUniconnectProcedures
    Sub SetTimezone(ByVal aTimeZoneId As String, Optional ByVal aTimezoneDatabase As Common.TimeZone.TimeZoneDatabase = Common.TimeZone.TimeZoneDatabase.Iana)

  End Interface
End Namespace
