' Handles a worksheet-completed event by building a domain worksheet from the event data and
' rejecting it unless its customization object is an IWorksheet. It then evaluates the lifecycle
' of each started method on the worksheet. A method that has an end date after that evaluation is
' calculated by a MethodCalculator, which shares the same LifecycleManager. The worksheet's own
' lifecycle is evaluated only after all of its methods.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF

Namespace EventHandler
''' <summary>
''' On worksheet completion, evaluates the lifecycle of each started method of the worksheet,
''' calculates the finished ones, then evaluates the worksheet (as PlateCompletedEventHandler does
''' for a plate).
''' </summary>
Public Class WorksheetCompletedEventHandler
    Inherits SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler

    Private ReadOnly mEvent As RnD.BusinessLayer.EF.EventManager.EventData
    Private mCustomizationHelper As CustomizationHelper

    Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(WorksheetCompletedEventHandler))

    Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aEvent As RnD.BusinessLayer.EF.EventManager.EventData)
        MyBase.New(aSession)
        mEvent = aEvent
        sLogger.Info("WorksheetCompletedEventHandler instance created.")
    End Sub

    Public Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process

        Dim aWorksheet As Worksheet = New DomainObjectFactory(Session).Create(mEvent)
        If Not (TypeOf CustomizationHelper.GetCustomizationObject(aWorksheet.OriginalEntity) Is Model.IWorksheet) Then
            ' The type check runs before any lifecycle work, so nothing is evaluated for an object
            ' that is not a worksheet.
            Throw New BusinessException("The argument is not an IWorksheet!")
        End If

        Dim aLifecycleManager As New LifecycleManager(Session)
        Dim aMethodCalculator As New MethodCalculator(Session, mEvent, aLifecycleManager)

        ' The started methods are collected into a list before the loop starts, so lifecycle
        ' changes made during the loop do not alter which methods are visited.
        For Each aMethodEntity In GetStartedMethods(aWorksheet)
            Dim aMethod As New RnD.EventManager.DomainModel.Method(Session, aMethodEntity)

            aLifecycleManager.EvaluateLifecycle(aMethod, mEvent)
            ' The end date is read after EvaluateLifecycle, so an end date set by that evaluation
            ' already counts here.
            If Not aMethod.Entity.EXEC_END_DATE Is Nothing Then
                aMethodCalculator.Calculate(aMethod)
            End If
        Next

        ' The worksheet is evaluated last, after all its methods.
        aLifecycleManager.EvaluateLifecycle(aWorksheet, mEvent)

    End Sub

    ''' <summary>
    ''' The methods on the worksheet that have been started, each once.
    ''' </summary>
    Private Function GetStartedMethods(ByVal aWorksheet As Worksheet) As List(Of RndvScMe)
        ' Null links and methods without a start date are dropped; if none remain, the loop does
        ' nothing and only the worksheet is evaluated.
        Return aWorksheet.Entity.RndvWsScMe.
            Select(Function(aWsScMe) aWsScMe.RndvScMe).
            Where(Function(aScMe) aScMe IsNot Nothing AndAlso aScMe.EXEC_START_DATE IsNot Nothing).
            Distinct().
            ToList()
    End Function

    Private ReadOnly Property CustomizationHelper As CustomizationHelper
        Get
            ' The helper is created on first access and reused for the rest of this handler's
            ' life.
            If mCustomizationHelper Is Nothing Then
                mCustomizationHelper = New CustomizationHelper(Session)
            End If
            Return mCustomizationHelper
        End Get
    End Property

End Class
End Namespace
