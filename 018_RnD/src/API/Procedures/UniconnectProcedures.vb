' Sets the time zone for the whole factory session after the TimeZone service has checked the id.
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.TimeZone

Namespace API.Procedures
    Friend Class UniconnectProcedures
        Inherits Procedure
        Implements IUniconnectProcedures

        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        ''' <summary>
        ''' The id is read as IANA unless another database is passed. A valid id is stored on
        ''' FactorySession, where later calls on that session see it. An invalid id throws
        ''' TimeZoneException naming both the id and the database, and the session is left
        ''' unchanged.
        ''' </summary>
        Public Sub SetTimezone(aTimeZoneId As String, Optional aTimezoneDatabase As TimeZoneDatabase = TimeZoneDatabase.Iana) Implements IUniconnectProcedures.SetTimezone
            Dim lTimeZoneId As New TimeZoneId(aTimeZoneId, aTimezoneDatabase)

            If BusinessObjectFactory.TimeZone.IsTimeZoneIdValid(lTimeZoneId) Then
                BusinessObjectFactory.FactorySession.TimeZoneId = lTimeZoneId
            Else
                Throw New TimeZoneException($"Time zone id [{aTimeZoneId}] in database [{aTimezoneDatabase}] is invalid")
            End If
        End Sub
    End Class
End Namespace
