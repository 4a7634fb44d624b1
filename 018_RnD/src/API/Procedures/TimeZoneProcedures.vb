' Forwards time zone queries unchanged to the TimeZone service of the factory supplied at
' construction. ClientTimeZoneNow returns a DateTimeOffset, which carries its own offset, and
' ConvertToWindowsTimeZone maps an IANA zone id to a TimeZoneInfo.
Imports RnD.BusinessLayer.EF.Factory

Namespace API.Procedures
    Friend Class TimeZoneProcedures
        Inherits Procedure
        Implements ITimeZoneProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function ClientTimeZoneNow() As DateTimeOffset Implements ITimeZoneProcedures.ClientTimeZoneNow
            Return BusinessObjectFactory.TimeZone.ClientTimeZoneNow()
        End Function

        Public Function ConvertToWindowsTimeZone(aIanaTimeZoneId As String) As TimeZoneInfo Implements ITimeZoneProcedures.ConvertToWindowsTimeZone
            Return BusinessObjectFactory.TimeZone.ConvertToWindowsTimeZone(aIanaTimeZoneId)
        End Function
    End Class
End Namespace
