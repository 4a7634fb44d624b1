' Resolves the session's time zone id into a .NET TimeZoneInfo and answers time-zone questions for
' callers. A TimeZoneId names either an IANA or a Microsoft zone. IANA ids are first mapped to
' Windows ids, and the result is then looked up among the system zones. The resolved zone is
' cached together with the id it came from, and it is rebuilt whenever the session's id differs.
' Lookup and mapping failures are rethrown as TimeZoneException.
Imports PostSharp.Patterns.Contracts
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.TimeZone
Imports TimeZoneId = RnD.Common.TimeZone.TimeZoneId
Imports ITimeZone = RnD.BusinessLayer.Interfaces.TimeZone.ITimeZone
Imports RnD.Model.EF

Namespace Timezone
    Partial Public Class TimeZone
        Inherits Base.BusinessObject
        Implements ITimeZone

        ''' <summary>
        ''' Cached zone, paired with mCurrentTimeZoneId; both are set only after a successful
        ''' resolution.
        ''' </summary>
        Private mClientTimeZone As TimeZoneInfo
        Private mCurrentTimeZoneId As TimeZoneId

        Private ReadOnly Property ClientTimeZone As TimeZoneInfo
            Get
                ' If GetTimeZoneFromId throws, neither field changes, so the next access tries to
                ' resolve again.
                If mClientTimeZone Is Nothing OrElse CurrentTimeZoneIdChanged() Then
                    mClientTimeZone = GetTimeZoneFromId(Session.TimeZoneId)
                    mCurrentTimeZoneId = Session.TimeZoneId
                End If

                Return mClientTimeZone
            End Get
        End Property

        Private Function CurrentTimeZoneIdChanged() As Boolean
            If mCurrentTimeZoneId IsNot Nothing Then
                Return mCurrentTimeZoneId.NotEqualTo(Session.TimeZoneId)
            End If

            ' If no id has been recorded yet, it counts as changed, which forces the first
            ' resolution.
            Return True
        End Function

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function ClientTimeZoneNow() As DateTimeOffset Implements ITimeZone.ClientTimeZoneNow
            ' Converting UtcNow gives an offset taken from the client zone's rules at this
            ' instant, daylight saving included.
            Return TimeZoneInfo.ConvertTime(DateTimeOffset.UtcNow, ClientTimeZone)
        End Function

        Friend Function ConvertToWindowsTimeZone(<NotNull> aIanaTimeZoneId As String) As TimeZoneInfo _
            Implements ITimeZone.ConvertToWindowsTimeZone

            Dim windowsTimeZoneId = MapIanaToWindowsTimeZone(aIanaTimeZoneId)
            Return TryGetWindowsTimeZone(windowsTimeZoneId)
        End Function

        Public ReadOnly Property TimeZoneInfo() As TimeZoneInfo Implements ITimeZone.TimeZoneInfo
            Get
                Return ClientTimeZone
            End Get
        End Property

        Public Function IsTimeZoneIdValid(ByVal aTimeZoneId As TimeZoneId) As Boolean Implements ITimeZone.IsTimeZoneIdValid
            Try
                ' The resolved zone is discarded; only whether a TimeZoneException is thrown
                ' matters, and any other exception still propagates.
                GetTimeZoneFromId(aTimeZoneId)
            Catch e As TimeZoneException
                Return False
            End Try
            Return True
        End Function

        Private Function GetTimeZoneFromId(<NotNull>aTimeZoneId As TimeZoneId) As TimeZoneInfo
            Dim windowsTimeZoneId As String
            Select Case aTimeZoneId.Database
                Case TimeZoneDatabase.Iana
                    windowsTimeZoneId = MapIanaToWindowsTimeZone(aTimeZoneId.Value)
                    Exit Select

                Case TimeZoneDatabase.Microsoft
                    windowsTimeZoneId = aTimeZoneId.Value
                    Exit Select

                ' A database value that is neither IANA nor Microsoft fails with a translated
                ' message.
                Case Else
                    Throw New TimeZoneException(String.Format(GetTranslatedException("TimeZoneType"),
                                                              aTimeZoneId.Database))
            End Select

            Return TryGetWindowsTimeZone(windowsTimeZoneId)
        End Function

        Private Function TryGetWindowsTimeZone(<NotNull>aWindowsTimeZoneId As String) As TimeZoneInfo
            Try
                Return TimeZoneInfo.FindSystemTimeZoneById(aWindowsTimeZoneId)
            Catch e As TimeZoneNotFoundException
                ' Both caught exception types are wrapped, so callers need to handle only
                ' TimeZoneException.
                Throw New TimeZoneException(e)
            Catch e As ArgumentNullException
                Throw New TimeZoneException(e)
            End Try
        End Function

        Private Function MapIanaToWindowsTimeZone(<NotNull>aIanaTimeZoneId As String) As String
            Try
                ' A new mapper is created on each call; an IANA id with no mapping becomes a
                ' TimeZoneException that keeps the mapper's message.
                Return New MultiTimezone.NodaTime.TimeZoneIdMapping.TimezoneIdMapper().MapFromIanaToWindows(
                       aIanaTimeZoneId)
            Catch ex As MultiTimezone.NodaTime.TimeZoneIdMapping.IdMappingNotFoundException
                Throw New TimeZoneException(ex.Message, ex)
            End Try
        End Function
    End Class
End Namespace
