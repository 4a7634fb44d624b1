' Runs the custom actions configured for the manual lifecycle transition described by the event,
' but only when the event manager configuration enables that. It reads the lifecycle, version,
' from-status, to-status and transition number from the event details. It then finds the matching
' action rows, first among entities already loaded in the context and otherwise from the database.
' Each action is resolved through the session's custom function resolver and executed inside a
' timing scope, with a context built from the domain object's original entity.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.EF.CustomFunctions
Imports RnD.Common.Enums
Imports RnD.EventManager.Configuration
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.Interfaces
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.BusinessLayer.EF.Utilities
Namespace EventHandler
  Public Class ObjectStatusChangedEventHandler : Inherits SessionObject : Implements IEventHandler

#Region "Declaration"
    ''' <summary>The event data object.</summary>
    Private ReadOnly mEvent As EventData
    ''' <summary>Reference to custom function resolver.</summary>
    Private mCustomFunctionResolver As CustomFunctionResolver = Nothing
    ''' <summary>
    ''' Created on first use by the CustomizationHelper property, not in the constructor.
    ''' </summary>
    Private mCustomizationHelper As CustomizationHelper = Nothing
    ''' <summary>The logger.</summary>
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(ObjectStatusChangedEventHandler))
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Constructor for ObjectStatusChangedEventHandler.
    ''' </summary>
    ''' <param name="aSession">The session</param>
    ''' <param name="aEvent">Event to be handled.</param>
    Public Sub New(ByVal aSession As ISession(Of RnDConnection), ByVal aEvent As EventData)
      MyBase.New(aSession)
      mEvent = aEvent
      sLogger.Info("ObjectStatusChangedEventHandler instance created.")
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Executes the custom actions of the lifecycle transition of the event.
    ''' </summary>
    Public Sub Process() Implements IEventHandler.Process
      ' When this flag is off, no domain object is built and no actions run.
      If Configuration.EventManagerConfiguration.Instance.UseActionsOnManualStatusChange Then
        Dim lDomainObject As DomainObjectWithLifecycle = New DomainObjectFactory(Session).Create(mEvent)

        ' Each detail value goes through Convert.ToDecimal, so a string such as "3" becomes 3D,
        ' and a non-numeric string throws FormatException.
        Dim lSSFrom As Decimal = Convert.ToDecimal(mEvent.EventDetails.FirstOrDefault(Function(aFrom) aFrom.Key = "SS_FROM").Value)
        Dim lSSTo As Decimal = Convert.ToDecimal(mEvent.EventDetails.FirstOrDefault(Function(aTo) aTo.Key = "SS_TO").Value)
        Dim lVersion As Decimal = Convert.ToDecimal(mEvent.EventDetails.FirstOrDefault(Function(aVersion) aVersion.Key = "VERSION").Value)
        Dim lLifeCycle As Decimal = Convert.ToDecimal(mEvent.EventDetails.FirstOrDefault(Function(aLifeCycle) aLifeCycle.Key = "LC").Value)
        Dim lTransitionNo As Decimal = Convert.ToDecimal(mEvent.EventDetails.FirstOrDefault(Function(aTrNo) aTrNo.Key = "TR_NO").Value)

        ' Local searches only the entities the context is already tracking, with no database round
        ' trip. A row must match all five values.
        Dim lAFToExecute = Session.Context.RndvLcAf.Local.Where(Function(x) x.LC = lLifeCycle AndAlso x.VERSION = lVersion AndAlso x.SS_FROM = lSSFrom AndAlso x.SS_TO = lSSTo AndAlso x.TR_NO = lTransitionNo).ToList()
        Dim lCountAF As Integer = lAFToExecute.Count()

        ' The database is queried only when no tracked row matched. If even one matching row is
        ' already tracked, the query is skipped and any other matching rows that are only in the
        ' database are not included.
        If lCountAF.Equals(0) Then
          lAFToExecute = Session.Context.RndvLcAf.Where(Function(x) x.LC = lLifeCycle AndAlso x.VERSION = lVersion AndAlso x.SS_FROM = lSSFrom AndAlso x.SS_TO = lSSTo AndAlso x.TR_NO = lTransitionNo).ToList()
        End If

        ' An empty list runs nothing. Actions run one after another in list order, and an
        ' exception from one stops the rest, because nothing here catches it.
        For Each item In lAFToExecute
          ' The AF column of the action row names the custom function to resolve.
          Dim aCustomAction As ICustomAction(Of ICustomContext) = Session.CustomFunctionResolver. _
                                                            GetCustomFunction(Of ICustomAction(Of ICustomContext))(item.AF)

          ' The customization object and custom context are rebuilt for each action, so every
          ' action gets a fresh context for the same entity and event.
          Dim customizationObject As ICustomizationObjectWithLifeCycle = CustomizationHelper.GetCustomizationObject(lDomainObject.OriginalEntity)
          Dim lCustomContext As ICustomContext = Session.CustomizationObjectFactory.EventManagerAPI.GetCustomContext(customizationObject, mEvent)

          ' The Using block disposes the timing scope even if Execute throws.
          Using New CustomCodeStopwatchScope(Session, aCustomAction)
            aCustomAction.Execute(lCustomContext)
          End Using
        Next


      End If
    End Sub

    ''' <summary>
    ''' Creates the helper on first access and returns that same instance afterwards.
    ''' </summary>
    Private ReadOnly Property CustomizationHelper As CustomizationHelper
      Get
        If mCustomizationHelper Is Nothing Then
          mCustomizationHelper = New CustomizationHelper(Session)
        End If
        Return mCustomizationHelper
      End Get
    End Property

#End Region

  End Class
End Namespace
