' Reacts to a method result update by first evaluating the lifecycle of the method the event
' refers to. Then, only if that method has an execution end date, it calculates the method's
' results, stamps the method's parameter with the MethodResultUpdated description, and refreshes
' the sample method input cells for that parameter.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.Common.Enums
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF
Namespace EventHandler
  Public Class MethodResultUpdatedEventHandler : Inherits SessionObject : Implements IEventHandler

#Region "Declaration"
    ''' <summary>The event data object.</summary>
    Private ReadOnly mEvent As EventData
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(MethodResultUpdatedEventHandler))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for MethodResultUpdatedEventHandler.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    ''' <param name="aEvent">Event to be handled.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      MyBase.New(aSession)
      mEvent = aEvent
      sLogger.Info("MethodResultUpdatedEventHandler instance created.")
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Evaluates the lifecycle of the method and, once it is executed, calculates its results.
    ''' </summary>
    Public Sub Process() Implements IEventHandler.Process
      ' DirectCast throws InvalidCastException if the domain object factory returns anything other
      ' than a Method for this event.
      Dim lMethod As Method = DirectCast(New DomainObjectFactory(Session).Create(mEvent), Method)
      Dim lLifecycleManager As New LifecycleManager(Session)
      ' Runs before the end date check, so the check sees the entity as the evaluation left it.
      lLifecycleManager.EvaluateLifecycle(lMethod, mEvent)
      If lMethod.Entity.EXEC_END_DATE.HasValue Then
        ' The calculator is given the same lifecycle manager instance used above.
        Dim lCalculator As New MethodCalculator(Session, mEvent, lLifecycleManager)
        lCalculator.Calculate(lMethod)
        ' WHAT is set before the input cells are managed below.
        lMethod.Parameter.Entity.WHAT = EnumExtensions.GetDescription(What.MethodResultUpdated)
        ' The cells are located by the parameter's sample, parameter group, group node, parameter
        ' and parameter node keys.
        Call New BusinessObjectFactory(Session).SampleMethodCells.ManageInputCells(lMethod.Parameter.Entity.SC, lMethod.Parameter.Entity.PG, lMethod.Parameter.Entity.PGNODE, lMethod.Parameter.Entity.PA, lMethod.Parameter.Entity.PANODE)
      End If
    End Sub
#End Region

  End Class
End Namespace
