' Runs a configurable function for an event. The event is first turned into a domain object. The
' function named in the "CustomEventHandlerFunctionName" detail is then resolved through the
' session's custom function resolver. It runs with a context built from the event and from the
' customization object of the domain object's original entity. A missing name or an unresolved
' function is logged as an error instead of thrown.
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.EventManager.DomainModel.Interfaces
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.Common.Utilities
Imports LorriVio.Logger
Imports RnD.CustomFunctionTypes

Namespace EventHandler
Public Class CustomEventHandler
    Inherits BusinessLayer.EF.Base.SessionObject
    Implements IEventHandler
    Private mEvent As EventData
    Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(CustomEventHandler))


    Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aEvent As EventData)
        MyBase.New(aSession)
        mEvent = aEvent

        sLogger.Info("CustomEventHandler instance created.")
    End Sub

    Public Sub Process() Implements IEventHandler.Process
        sLogger.Info("CustomEventHandler: processing started.")
        Dim domainFactory As New DomainObjectFactory(Session)

        'checking if a function name is defined
        Dim domainObject As DomainModel.DomainObjectWithLifecycle = domainFactory.Create(mEvent)
        Dim functionName As CustomKeyValuePair(Of String, Object) = mEvent.EventDetails.FirstOrDefault(Function(x) x.Key = "CustomEventHandlerFunctionName")

        If (functionName IsNot Nothing AndAlso functionName.Value IsNot Nothing) Then
            Dim customEventHandlerFunction As ICustomEventHandlerFunction = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomEventHandlerFunction)(functionName.Value.ToString())

            If (customEventHandlerFunction IsNot Nothing) Then


                ' The customization object is taken from OriginalEntity of the domain object
                ' created above, and the context pairs it with the event itself.
                Dim customizationObject As Model.Interfaces.ICustomizationObjectWithLifeCycle = New BusinessLayer.EF.CustomizationHelpers.CustomizationHelper(Session).GetCustomizationObject(domainObject.OriginalEntity)
                Dim customContext As Model.ICustomContext = Session.CustomizationObjectFactory.EventManagerAPI.GetCustomContext(customizationObject, mEvent)

                customEventHandlerFunction.Execute(customContext)
            Else
                sLogger.ErrorFormat("There was no custom function found with name <{0}> specified in the event details.", functionName.Value)
            End If
        Else
            ' Reached both when the detail is absent and when its value is Nothing; processing
            ' still finishes normally and logs its end.
            sLogger.ErrorFormat("There was no valid <{0}> name specified in the event details.", "CustomEventHandlerFunctionName")
        End If
        sLogger.Info("CustomEventHandler: processing finished.")
    End Sub
End Class
End Namespace
