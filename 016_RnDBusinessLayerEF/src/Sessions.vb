Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF

''' <summary>
''' The sessions that the parallel tasks of one business call work in. Each task thread gets one
''' session of its own (its own connection, with the caller's connection name, time zone, cache and
''' licences), wrapped in an OrderedSession numbered in the order of creation and put in the caller's
''' bag; the caller saves them in that order once the tasks are done.
''' </summary>
Friend Module Sessions

    ''' <summary>
    ''' The session this thread already got for a bag; a bag that is no longer used drops out.
    ''' </summary>
    <ThreadStatic>
    Private tTaskSessions As ConditionalWeakTable(Of ConcurrentBag(Of OrderedSession), OrderedSession)

    Friend Function CreateNewOrUseExistingForTask(aSession As ISession(Of RnDConnection), aSessions As ConcurrentBag(Of OrderedSession)) As OrderedSession
        If tTaskSessions Is Nothing Then
            tTaskSessions = New ConditionalWeakTable(Of ConcurrentBag(Of OrderedSession), OrderedSession)
        End If
        Dim lOrderedSession As OrderedSession = Nothing
        If tTaskSessions.TryGetValue(aSessions, lOrderedSession) Then
            Return lOrderedSession
        End If

        Dim lSession As New Session(aSession.ConnectionName, DatabaseAccessMode.ReadWrite, aSession.TimeZoneId, aSession.Cache, aSession.Licenses)
        SyncLock aSessions
            lOrderedSession = New OrderedSession(aSessions.Count + 1, lSession, aSession.CustomizationObjectFactory)
            aSessions.Add(lOrderedSession)
        End SyncLock
        tTaskSessions.Add(aSessions, lOrderedSession)
        Return lOrderedSession
    End Function

    ''' <summary>
    ''' Runs aMethod with aSession and returns its result.
    ''' </summary>
    <Extension>
    Friend Function InvokeMethodInSession(Of TResult)(aSession As OrderedSession, aMethod As Func(Of ISession(Of RnDConnection), TResult)) As TResult
        Return aMethod(aSession)
    End Function

End Module
