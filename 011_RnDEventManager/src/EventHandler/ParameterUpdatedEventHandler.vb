Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Namespace EventHandler
''' <summary>
'''   This class handles the parameter updated event.
'''   It creates a domain object which contains all the useful information
'''   It calls the lifecycle manager to process the event.
''' </summary>
Public Class ParameterUpdatedEventHandler : Inherits BusinessLayer.EF.Base.SessionObject : Implements BusinessLayer.Interfaces.EventHandler.IEventHandler


#Region "Fields"
  ReadOnly mEvent As EventData
  Private mCustomizationHelper As BusinessLayer.EF.CustomizationHelpers.CustomizationHelper
  Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(ParameterUpdatedEventHandler))
#End Region

#Region "Properties"
  Private ReadOnly Property CustomizationHelper As BusinessLayer.EF.CustomizationHelpers.CustomizationHelper
    Get
      If mCustomizationHelper Is Nothing Then
        mCustomizationHelper = New BusinessLayer.EF.CustomizationHelpers.CustomizationHelper(Session)
      End If
      Return mCustomizationHelper
    End Get
  End Property

#End Region

#Region "Constructor"
  ''' <summary>
  ''' Initializes a new instance of the <see cref="ParameterUpdatedEventHandler" /> class.
  ''' </summary>
  ''' <param name="aSession">The session.</param>
  ''' <param name="aEvent">The event.</param>
  Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aEvent As EventData)
    MyBase.New(aSession)
    mEvent = aEvent
    sLogger.Info("ParameterUpdatedEventHandler instance created.")
  End Sub
#End Region

#Region "IEventHandler"
  Public Sub Process() Implements BusinessLayer.Interfaces.EventHandler.IEventHandler.Process
    'Get the domain object corresponding to the parameter that has been updated
    Dim lParameter As DomainModel.Parameter = New DomainObjectFactory(Session).Create(mEvent)

    If Not TypeOf CustomizationHelper.GetCustomizationObject(lParameter.OriginalEntity) Is Model.IParameter Then
      Throw New Common.Exceptions.BusinessException("The argument is not an IParameter!")
    Else
      'Handle the lifecycle management
      Dim lLifecycleManager As LifecycleManager = New LifecycleManager(Session)
      lLifecycleManager.EvaluateLifecycle(lParameter, mEvent)
    End If

  End Sub
#End Region

End Class
End Namespace
