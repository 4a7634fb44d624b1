' Handles a plate-completed event by turning the event data into a Plate domain object. That
' object must wrap an IPlate customization object, or a BusinessException stops processing. Any
' started methods obtained for the plate are run one by one through a shared LifecycleManager.
' Each method whose entity then carries an execution end date goes to a MethodCalculator built on
' the same session, event and lifecycle manager. The plate's own lifecycle is evaluated last,
' after the methods, and the customization helper is created lazily and reused.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.CustomizationHelpers
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.EventManager.DomainModel
Imports RnD.EventManager.LifecycleManagement
Imports RnD.Model.EF

Namespace EventHandler
Public Class PlateCompletedEventHandler
    Inherits SessionObject
    Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler

    ''' <summary>
    ''' The triggering event is the source of the Plate, the event data passed to each lifecycle
    ''' evaluation, and an input to the calculator.
    ''' </summary>
    Private ReadOnly mEvent As RnD.BusinessLayer.EF.EventManager.EventData
    Private mCustomizationHelper As CustomizationHelper

    Private Shared ReadOnly sLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(PlateCompletedEventHandler))

    Public Sub New(aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection), aEvent As RnD.BusinessLayer.EF.EventManager.EventData)
        MyBase.New(aSession)
        mEvent = aEvent
        sLogger.Info("PlateCompletedEventHandler instance created.")
    End Sub

    Public Sub Process() Implements RnD.BusinessLayer.Interfaces.EventHandler.IEventHandler.Process

        Dim aPlate As Plate = New DomainObjectFactory(Session).Create(mEvent)
        If Not (TypeOf CustomizationHelper.GetCustomizationObject(aPlate.OriginalEntity) Is Model.IPlate) Then
            Throw New BusinessException("The argument is not an IPlate!")
        End If

        Dim aStartedMethods As List(Of RnD.Model.EF.RndvScMe) = GetStartedMethods(aPlate)

        Dim aLifecycleManager As New LifecycleManager(Session)

        If aStartedMethods IsNot Nothing Then

            Dim aMethodCalculator As New MethodCalculator(Session, mEvent, aLifecycleManager)

            For Each aMethodEntity In aStartedMethods
                Dim aMethod As New RnD.EventManager.DomainModel.Method(Session, aMethodEntity)


                ' We simulate the specification's lifecycle so the data specifications defined
                ' as post condition will be updated based on the parameter values of the test surfaces
                aLifecycleManager.EvaluateLifecycle(aMethod, mEvent)
                ' Evaluation runs before this check, so an end date set during the lifecycle step
                ' counts, while methods still lacking one are not calculated.
                If Not aMethod.Entity.EXEC_END_DATE Is Nothing Then
                    aMethodCalculator.Calculate(aMethod)
                End If
            Next
        End If

        aLifecycleManager.EvaluateLifecycle(aPlate, mEvent)

    End Sub

    Private Function GetStartedMethods(ByVal aPlate As Plate) As List(Of RndvScMe)
        'Begin Customization Comment
        Return Nothing
        'End Customization Comment
    End Function

    Private ReadOnly Property CustomizationHelper As CustomizationHelper
        Get
            If mCustomizationHelper Is Nothing Then
                mCustomizationHelper = New CustomizationHelper(Session)
            End If
            Return mCustomizationHelper
        End Get
    End Property

End Class
End Namespace
