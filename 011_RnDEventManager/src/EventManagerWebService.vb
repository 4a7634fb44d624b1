Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces
Public Class EventManagerWebService : Implements IWebEventManager

#Region "Fields"
  ''' <summary>
  ''' The logger is keyed to EventManagerService rather than this class, so its entries appear under
  ''' that type's name.
  ''' </summary>
  Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EventManagerService))
#End Region

#Region "IWebEventManager"
  ''' <summary>
  ''' Each call builds a new SimplisticEventManager and passes every argument through unchanged.
  ''' </summary>
  Public Sub ProcessEvents(aTransactionId As Decimal, aConnectionName As String, aTimezoneId As Common.TimeZone.TimeZoneId, Optional aUserName As String = Nothing, Optional aBrowserGuid As Guid = Nothing, Optional aIsGsmSession As Boolean = False) Implements IWebEventManager.ProcessEvents
    Try
      Dim lManager As New SimplisticEventManager()
      lManager.ProcessEvents(aTransactionId, aConnectionName, aTimezoneId, aUserName, aBrowserGuid, aIsGsmSession)
    Catch ex As Exception
      ' The exception is logged and not rethrown, so callers of all three methods always return
      ' normally and never see a failure.
      sLogger.Error("The event manager has encountered a serious error. All changes will be reverted.", ex)
    End Try
  End Sub

  Public Sub ProcessTimedEvents(aDateTime As String, aConnectionName As String) Implements IWebEventManager.ProcessTimedEvents
    Try
      ' The timed-event methods use WebEventManager instead of SimplisticEventManager. aDateTime
      ' is passed on as an unparsed string.
      Dim lManager As New WebEventManager()
      lManager.ProcessTimedEvents(aDateTime, aConnectionName)
    Catch ex As Exception
      sLogger.Error("The web event manager has encountered a serious error. All changes will be reverted.", ex)
    End Try
  End Sub

  Public Sub ProcessUnprocessedTimedEvents(aConnectionName As String) Implements IWebEventManager.ProcessUnprocessedTimedEvents
    Try
      Dim lManager As New WebEventManager()
      lManager.ProcessUnprocessedTimedEvents(aConnectionName)
    Catch ex As Exception
      sLogger.Error("The web event manager has encountered a serious error. All changes will be reverted.", ex)
    End Try
  End Sub
#End Region
End Class
