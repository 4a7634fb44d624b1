Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports System.Collections.Concurrent
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.EventManager.EventHandler
Imports RnD.Model.EF
Public Class FormulationBuilderAfterSaveEventHandler : Inherits BusinessLayer.EF.Base.SessionObject : Implements IEventHandler
  Private ReadOnly mEvent As EventData

  Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection), aEvent As EventData)
    MyBase.New(aSession)
    mEvent = aEvent
  End Sub

  Public Sub Process() Implements IEventHandler.Process

    Dim lSessions As New ConcurrentBag(Of OrderedSession)()
    Dim lCount As Integer = 0
    ' Maps each key material to the list of its positive value materials. A key is kept even when
    ' none of its values are positive.
    Dim lKeyValues As New Dictionary(Of Decimal, List(Of Decimal))

    '-group the key value pairs - they will form the list of materials and the new list
    '-in case we want to have multiple copies or copy to different base formulations in the future

    For Each lKeyValue In mEvent.EventDetails
      ' A non-numeric key or value throws a FormatException here, before any task starts. For
      ' example, details (10,"0"), (10,"20"), (11,"0") yield {10: [20], 11: []}.
      Dim lKeyMat As Decimal = Decimal.Parse(lKeyValue.Key)
      Dim lValMat As Decimal = Decimal.Parse(lKeyValue.Value.ToString())

      If lKeyValues.ContainsKey(lKeyMat) AndAlso lValMat > 0 Then
        lKeyValues(lKeyMat).Add(lValMat)
      ElseIf lValMat > 0 Then
        lKeyValues.Add(lKeyMat, New List(Of Decimal)({lValMat}))
      ElseIf Not lKeyValues.ContainsKey(lKeyMat) Then
        lKeyValues.Add(lKeyMat, New List(Of Decimal))
      End If
    Next

    Dim lTaskFactoryParallel As New TaskFactory()
    ' The array has one slot per key material. An empty map gives a zero-length array, so WaitAll
    ' returns at once.
    Dim lTasks(lKeyValues.Count - 1) As System.Threading.Tasks.Task

    lCount = 0
    For Each lKeyValue In lKeyValues
      ' The current count is copied so each lambda captures its own index rather than the changing
      ' loop counter.
      Dim lSequence As Integer = lCount
      ' Each key material is handled on its own task with its own session, so the work for
      ' different keys runs in parallel.
      lTasks(lCount) = lTaskFactoryParallel.StartNew(Sub()
          '-get a new session
          Dim lBuilderSession = RnD.BusinessLayer.EF.Factory.SessionFactoryLocator.Factory.Create(Session.ConnectionName, Common.Enums.DatabaseAccessMode.SaveChanges, Session.TimeZoneId, Session.Cache, Session.Licenses, Session, Nothing, False, True)
          ' The session is added to the thread-safe bag before the material handling runs.
          lSessions.Add(New OrderedSession(lSequence, lBuilderSession, lBuilderSession.CustomizationObjectFactory))
          '-add a new material if required
          Dim lBusinessObjectFactory As New RnD.BusinessLayer.EF.Factory.BusinessObjectFactory(lBuilderSession)
          lBusinessObjectFactory.FWB.FormulaWorkbench.HandleMaterialsDataAfterBuilderSave(lKeyValue.Key, lKeyValue.Value)

        End Sub)
      lCount += 1
    Next

    ' WaitAll blocks until every task ends. A faulted task makes it throw, so no session is saved.
    System.Threading.Tasks.Task.WaitAll(lTasks)
    If lTasks.Any(Function(x) x.IsFaulted) Then
      Throw New EventManagerException("Couldn't do the after save operations from Formulation Builder.")
    End If

    '-save the session(s)
    For Each lSession In lSessions.OrderBy(Function(x) x.Sequence)
      lSession.SaveChanges("FormulationBuilderFormulaWorkbenchSave", False, False)
      lSession.CleanUp(False)
    Next

    Dim lMessage = New With {.Message = "forceRefreshFormulationBuilder"}
    ' Only after all saves does this notify the browser identified by the session's BrowserGuid to
    ' refresh the Formulation Builder.
    Utils.Utils.SendMessage(Session.ConnectionName, Session.BrowserGuid, Messages.Interfaces.Data.NotificationType.BackendCall, lMessage)

  End Sub
End Class
