Imports System.ServiceModel

Namespace Interfaces

    ''' <summary>
    ''' Called by the scheduled task of a timed event when its time has come.
    ''' </summary>
    <ServiceContract([Namespace]:="RnD.EventManager", Name:="TimedEventManager")>
    Public Interface ITimedEventManager

        <OperationContract()>
        Sub EventTimedOut(ByVal aEventId As Decimal, ByVal aDatabaseConnectionName As String, ByVal aTimeZoneId As String)

    End Interface

End Namespace
