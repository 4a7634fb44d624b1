' Receives notices that a time based event has timed out. Each call builds a TimeZoneId from the
' given string, marked as an Oracle time zone, and hands the event to a new TimeBasedEventHandler.
' Failures are logged and rethrown.
Option Strict On
Option Explicit On 
Option Infer On
Imports System.ServiceModel
Imports LorriVio.Logger
Imports RnD.Common.TimeZone

''' <summary>
''' InstanceContextMode.Single makes one instance serve every call, so the Log field is shared by
''' all of them.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class TimedEventManager

    Implements Interfaces.ITimedEventManager

    Private Log As ILog = LogManager.GetLogger(GetType(TimedEventManager).Name)

    Public Sub EventTimedOut(ByVal aEventId As Decimal, ByVal aDatabaseConnectionName As String, ByVal aTimeZoneId As String) Implements Interfaces.ITimedEventManager.EventTimedOut
        Log.InfoFormat("Time based event with ID <{0}> on database with connection <{1}> timed out.", aEventId, aDatabaseConnectionName)
        Try
            Dim eventHandler = New TimeBasedEvents.TimeBasedEventHandler(aDatabaseConnectionName)
            eventHandler.HandleTimedEventTimeOut(aEventId, New TimeZoneId(aTimeZoneId, TimeZoneDatabase.Oracle))

        Catch ex As Exception
            Log.Error(String.Format("An unexpected error has occurred while processing time out on time based event with ID <{0}> on database with connection <{1}>.", aEventId, aDatabaseConnectionName), ex)
            Throw
        End Try


    End Sub

End Class
