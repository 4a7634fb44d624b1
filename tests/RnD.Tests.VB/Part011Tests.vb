Imports System.ServiceModel
Imports log4net.Appender
Imports RnD.Common.TimeZone
Imports RnD.EventManager
Imports Xunit

<Collection("LicenseServer")>
Public Class Part011Tests

    ''' <summary>
    ''' J8: EventManagerService.ProcessEvents opens a backend session for the transaction; the
    ''' licence server (the refusing stand-in, at App.config's address) grants nothing, and the
    ''' service logs the refusal and returns without rethrowing.
    ''' </summary>
    <Fact>
    Public Sub ProcessEvents_LogsTheLicenceRefusalAndReturns()
        Dim lLog As New MemoryAppender()
        LorriVio.Logger.LogManager.GetLogger(GetType(Part011Tests))
        log4net.Config.BasicConfigurator.Configure(log4net.LogManager.GetRepository(GetType(LorriVio.Logger.LogManager).Assembly), lLog)
        Using lHost As New ServiceHost(GetType(LicenseServerStandIn.RefusingLicenseServer), New Uri("http://localhost:18733/LicenseServer"))
            lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
            lHost.Open()
            Call New EventManagerService().ProcessEvents(1D, "OpcenterLorriVio", New TimeZoneId("Etc/UTC", TimeZoneDatabase.Iana))
        End Using
        Dim lError = lLog.GetEvents().Single(Function(x) x.LoggerName = GetType(EventManagerService).FullName)
        Assert.Equal("No server license is available!", lError.ExceptionObject.Message)
    End Sub

End Class
