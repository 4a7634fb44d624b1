' Tracks open SignalR connections in memory, grouped by database connection name, username and
' platform, so that only the first sign-in and the last sign-out of each group become login
' history rows. LogAuditData is the entry point. It builds the group key, seeds the cache and
' saves on a first sign-in, and saves an uncached sign-out at once. Every other event goes to
' HandleExistingData, which edits the group's list under one module-wide lock, drops the key when
' the list empties, and saves a sign-out that emptied it. SaveLoginData builds the row through
' CreateLoginDataObject and writes it in its own Session.
#Region " Imports "

Imports System.Collections.Concurrent
Imports RnD.BusinessLayer.EF
Imports RnD.Common.Enums
Imports RnD.Common.TimeZone
Imports RnD.Messages.Interfaces.Data

#End Region

''' <summary>
''' Cache object to store existing logins in memory
''' </summary>
Public Module LoginDataLogger

#Region " Variables "

    ''' <summary>
    ''' Identifies one cache group; LogAuditData fills it from the event message.
    ''' </summary>
    Private Class LoginCacheDataKey
        Public Property Database As String
        Public Property Username As String
        Public Property Platform As String
    End Class

    Private Class LoginCacheDataComparer
        Implements IEqualityComparer(Of LoginCacheDataKey)

        Public Overloads Function Equals(x As LoginCacheDataKey,
                                         y As LoginCacheDataKey) As Boolean Implements IEqualityComparer(Of LoginCacheDataKey).Equals
            ' Comparison is ordinal and case-sensitive, so usernames that differ only in case form
            ' separate groups.
            Return String.Equals(x.Username, y.Username) AndAlso String.Equals(x.Database, y.Database) AndAlso
                   String.Equals(x.Platform, y.Platform)
        End Function

        Public Overloads Function GetHashCode(obj As LoginCacheDataKey) As Integer _
            Implements IEqualityComparer(Of LoginCacheDataKey).GetHashCode
            ' Equal keys format to the same text and so share a hash; a null field formats as
            ' empty text.
            Return String.Format(Constants.CustomConstants.Culture, "{0}, {1}, {2}", obj.Database, obj.Username, obj.Platform).GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Lock object
    ''' </summary>
    Private ReadOnly mLock As Object = New Object()


    ''' <summary>
    ''' Each list holds the sign-in events still open for one key, told apart by browser GUID and
    ''' SignalR connection ID; the comparer makes keys match by value rather than by reference.
    ''' </summary>
    Private ReadOnly ConnectionsCache As ConcurrentDictionary(Of LoginCacheDataKey, List(Of AuditEventData)) =
                            New ConcurrentDictionary(Of LoginCacheDataKey, List(Of AuditEventData))(New LoginCacheDataComparer())

#End Region

#Region " Events handlers "

    ''' <summary>
    ''' Log login data in database
    ''' </summary>
    Public Sub LogAuditData(ByVal eventData As AuditEventData)
        Dim tCacheDataKey As LoginCacheDataKey = New LoginCacheDataKey() With {.Database = eventData.EventMessage.DatabaseConnectionName, .Username = eventData.EventMessage.Username, .Platform = eventData.EventMessage.Platform}
        Dim tData As List(Of AuditEventData) = Nothing

        If Not ConnectionsCache.TryGetValue(tCacheDataKey, tData) Then
            'data is not in cache
            If eventData.EventType = AUDIT_EVENT_TYPES.SignIn Then
                'this is a log in event
                If ConnectionsCache.TryAdd(tCacheDataKey, New List(Of AuditEventData) From {eventData}) Then
                    ' Only the sign-in that creates the group is saved; later sign-ins for the
                    ' same key only join the list.
                    SaveLoginData(eventData)
                Else
                    ' Reached when another caller added the same key between the lookup and
                    ' TryAdd; the event joins that caller's list instead of being saved.
                    If ConnectionsCache.TryGetValue(tCacheDataKey, tData) Then
                        HandleExistingData(eventData, tData, tCacheDataKey)
                    End If
                End If
            Else
                'this is a log out without previous log in, let's save to database.
                SaveLoginData(eventData)
            End If
        Else
            'data is in cache, search for the event
            HandleExistingData(eventData, tData, tCacheDataKey)
        End If
    End Sub

    Private Sub HandleExistingData(ByVal eventData As AuditEventData, ByVal aExistingData As List(Of AuditEventData), ByVal aAuditEvent As LoginCacheDataKey)
        Dim tBrowserGuid As Guid = eventData.EventMessage.BrowserGuid
        Dim tConnectionId As String = eventData.EventMessage.SignalRConnectionId
        Dim tEventData As AuditEventData
        Dim tEventType As EventType = CType(eventData.EventType, EventType)
        Dim tRemoved As Boolean = False

        SyncLock (mLock)

            ' An entry matches only on both browser GUID and connection ID; a repeated sign-in is
            ' not added twice, and a sign-out with no match leaves the list as it is.
            tEventData = aExistingData.FirstOrDefault(Function(x) x.EventMessage.BrowserGuid = tBrowserGuid AndAlso
                                                                  x.EventMessage.SignalRConnectionId = tConnectionId)
            If tEventData IsNot Nothing And tEventType = EventType.SignOut Then
                aExistingData.Remove(tEventData)
            ElseIf tEventData Is Nothing AndAlso tEventType = EventType.SignIn Then
                aExistingData.Add(eventData)
            End If

            'nothing should be logged - we either save log in with messages or we have logout without log in
            'the database at least NameOfUser table is a must. In case of log out we should not create new record if users with particular username is removed.
            If aExistingData.Count = 0 Then
                ' Example: tabs A and B sign in, giving [A, B]; A signs out, leaving [B]; B signs
                ' out, emptying the list, so the key is dropped and B's sign-out is saved. This
                ' overload removes the entry only while the key still maps to this same list
                ' object.
                tRemoved = DirectCast(ConnectionsCache, ICollection(Of KeyValuePair(Of LoginCacheDataKey, List(Of AuditEventData)))).Remove(
                    New KeyValuePair(Of LoginCacheDataKey, List(Of AuditEventData))(aAuditEvent, aExistingData))
            End If
        End SyncLock

        ' A sign-in never empties the list, so only a sign-out gets here. The write runs after the
        ' lock is released, so it does not hold up cache updates for other keys, which share the
        ' same lock.
        If tRemoved AndAlso tEventType = EventType.SignOut Then
            SaveLoginData(eventData)
        End If

    End Sub


    ''' <summary>
    ''' Logs login data to database
    ''' </summary>
    ''' <param name="eventData">EventData</param>
    Private Sub SaveLoginData(eventData As AuditEventData)
        Dim connectionEntry = eventData.EventMessage
        Using tSession As New Session(connectionEntry.DatabaseConnectionName)
            ' The lock name joins the same three values that form the cache key.
            tSession.AcquireNamedLock(String.Format("{0}_{1}_{2}", connectionEntry.Username, connectionEntry.DatabaseConnectionName, connectionEntry.Platform),True)
            Dim tLogin = CreateLoginDataObject(eventData)
            tLogin.TR_SEQ = tSession.TransactionId
            tLogin.EV_SEQ = 1
            tLogin.LANG_ID = tSession.LanguageId
            ' If no user has this username, no row is written, although the cache has already been
            ' updated.
            Dim tWho = tSession.Context.RndvUs.FirstOrDefault(Function(x) x.USERNAME.Equals(connectionEntry.Username))
            If tWho IsNot Nothing Then
                tLogin.WHO = tWho.US
                Dim tContact = tSession.Context.RndvContact.FindFast(tSession.Context, tWho.US)
                If tContact IsNot Nothing Then
                    ' A contact with names First and Last and mail M gives "First,Last(M)".
                    tLogin.WHO_DESCRIPTION = String.Format("{0},{1}({2})", tContact.FIRST_NAME, tContact.LAST_NAME,
                                                           tContact.PRIMARY_EMAIL)
                Else
                    tLogin.WHO_DESCRIPTION = tWho.USERNAME
                End If
                tSession.Context.RndvLoginHs.Add(tLogin)
                tSession.Context.SaveChanges()
            End If
        End Using
    End Sub


    Private Function CreateLoginDataObject(ByVal eventData As AuditEventData) As RndvLoginHs
        Dim tLogin = New RndvLoginHs() With {
            .BROWSER_GUID = eventData.EventMessage.BrowserGuid.ToString,
            .USERNAME = eventData.EventMessage.Username,
            .SIGNALR_ID = eventData.EventMessage.SignalRConnectionId,
            .EVENT_TYPE = CType(eventData.EventType, EventType).GetDescription()
        }

        ' Any event type other than SignIn is recorded as a sign-out.
        Dim tWhat As String = If(eventData.EventType = AUDIT_EVENT_TYPES.SignIn, What.SIGNAL_R_SIGN_IN, What.SIGNAL_R_SIGN_OUT).GetDescription()
        tLogin.WHAT = tWhat
        ' The description text of the What value doubles as the resource key, so the resource set
        ' needs an entry of exactly that name.
        tLogin.WHAT_DESCRIPTION = My.Resources.HistoryStrings.ResourceManager.GetString(tWhat)
        tLogin.PLATFORM = eventData.EventMessage.Platform
        ' Local server time, not UTC.
        tLogin.LOGDATE = DateTime.Now
        Return tLogin
    End Function

#End Region

End Module
