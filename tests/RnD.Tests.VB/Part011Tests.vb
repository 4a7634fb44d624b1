Imports System.IO
Imports System.ServiceModel
Imports log4net.Appender
Imports RnD.Common.Exceptions
Imports RnD.Common.TimeZone
Imports RnD.EventManager
Imports Xunit

<Collection("LicenseServer")>
Public Class Part011Tests

    Private Const Refusal As String = "No server license is available!"

    ''' <summary>
    ''' EventManagerService.ProcessEvents opens a backend session for the transaction; the
    ''' licence server (the refusing stand-in, at App.config's address) grants nothing, and the
    ''' service logs the refusal and returns without rethrowing.
    ''' </summary>
    <Fact>
    Public Sub ProcessEvents_LogsTheLicenceRefusalAndReturns()
        Dim lLog = CaptureLog()
        Using OpenLicenseServer()
            Call New EventManagerService().ProcessEvents(1D, "OpcenterLorriVio", New TimeZoneId("Etc/UTC", TimeZoneDatabase.Iana))
        End Using
        Dim lError = lLog.GetEvents().Single(Function(x) x.LoggerName = GetType(EventManagerService).FullName)
        Assert.Equal(Refusal, lError.ExceptionObject.Message)
    End Sub

    ''' <summary>
    ''' A timed event's time-out opens a backend session for its database; the refusal is
    ''' logged and rethrown, so that the fault reaches the caller.
    ''' </summary>
    <Fact>
    Public Sub EventTimedOut_RethrowsTheLicenceRefusal()
        Using OpenLicenseServer()
            Dim lError = Assert.Throws(Of BusinessException)(Sub() Call New TimedEventManager().EventTimedOut(7D, "OpcenterLorriVio", "UTC"))
            Assert.Equal(Refusal, lError.Message)
        End Using
    End Sub

    ''' <summary>
    ''' A transaction put on the queue is read by the consumer, processed up to the refusal,
    ''' tried MaxRetryCycles times (App.config: 2) and moved to the queue's poison subqueue.
    ''' </summary>
    <Fact>
    Public Sub AQueuedTransactionThatKeepsFailingIsMovedToThePoisonSubqueue()
        Dim lSpool = Path.Combine(Path.GetTempPath(), "Part011Tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(lSpool, "rnd_events"))
        Environment.SetEnvironmentVariable("MSMQ_SPOOL", lSpool)
        Dim lLog = CaptureLog()
        Using OpenLicenseServer()
            Call New AsyncEventManagerService().ProcessEvents(2D, "OpcenterLorriVio", New TimeZoneId("Etc/UTC", TimeZoneDatabase.Iana))
        End Using
        Assert.Equal(2, lLog.GetEvents().Count(Function(x) x.LoggerName = GetType(AsyncEventManagerService).FullName AndAlso x.ExceptionObject?.Message = Refusal))
        Assert.Empty(Directory.GetFiles(Path.Combine(lSpool, "rnd_events")))
        Assert.Single(Directory.GetFiles(Path.Combine(lSpool, "rnd_events", "poison")))
    End Sub

    Private Shared Function CaptureLog() As MemoryAppender
        Dim lLog As New MemoryAppender()
        LorriVio.Logger.LogManager.GetLogger(GetType(Part011Tests))
        log4net.Config.BasicConfigurator.Configure(log4net.LogManager.GetRepository(GetType(LorriVio.Logger.LogManager).Assembly), lLog)
        Return lLog
    End Function

    Private Shared Function OpenLicenseServer() As ServiceHost
        Dim lHost As New ServiceHost(GetType(LicenseServerStandIn.RefusingLicenseServer), New Uri("http://localhost:18733/LicenseServer"))
        lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
        lHost.Open()
        Return lHost
    End Function

    ''' <summary>
    ''' The handler per event type: created and deleted objects are ignored on purpose, both method
    ''' result updates share one handler, and a type no Case lists gets the lifecycle evaluation of
    ''' the default handler.
    ''' </summary>
    <Fact>
    Public Sub EventHandlerFactory_ChoosesTheHandlerOfTheEventType()
        Dim lFactory As New RnD.EventManager.EventHandler.EventHandlerFactory(New Moq.Mock(Of RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))().Object)
        Dim lHandlerOf = Function(aType As RnD.Common.Enums.EventType) lFactory.Create(New RnD.BusinessLayer.EF.EventManager.EventData With {.EventType = aType}).GetType()
        Assert.Equal(GetType(RnD.EventManager.EventHandler.NullEventHandler), lHandlerOf(RnD.Common.Enums.EventType.SampleCreated))
        Assert.Equal(GetType(RnD.EventManager.EventHandler.MethodResultUpdatedEventHandler), lHandlerOf(RnD.Common.Enums.EventType.WorksheetMethodResultUpdated))
        Assert.Equal(GetType(RnD.EventManager.EventHandler.DefaultEventHandler), lHandlerOf(RnD.Common.Enums.EventType.SampleStatusChanged))
    End Sub

    ''' <summary>
    ''' The formulation builder's after-save event may name a material more than once, once with no new
    ''' copy (0): its details are grouped, and one task per material goes on to open that material's
    ''' session (which a stand-in parent session cannot give).
    ''' </summary>
    <Fact>
    Public Sub FormulationBuilderAfterSave_GroupsTheDetailsOfOneMaterialIntoOneTask()
        Dim lEvent As New RnD.BusinessLayer.EF.EventManager.EventData With {.EventDetails = New List(Of RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)) From {
            New RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)("5", "7"), New RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)("5", "0")}}
        Dim lHandler As New FormulationBuilderAfterSaveEventHandler(New Moq.Mock(Of RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))().Object, lEvent)

        Assert.Single(Assert.Throws(Of AggregateException)(Sub() lHandler.Process()).InnerExceptions)
    End Sub

End Class
