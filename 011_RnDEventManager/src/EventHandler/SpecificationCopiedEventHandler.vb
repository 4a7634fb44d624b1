' Updates access rights after a specification has been copied. The target specification is built
' from the event, and a custom access-rights function is resolved from the session. If that
' function resolves, it receives the source id and version from the event details together with
' the target's id and version. If it does not resolve, the handler does nothing else.
Imports System.Globalization
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports CustomFunctionTypes = RnD.CustomFunctionTypes
Imports RnD.EventManager.DomainModel
Imports RnD.Model.EF

Namespace EventHandler
    Public Class SpecificationCopiedEventHandler
        Inherits SessionObject
        Implements IEventHandler

        Private ReadOnly mEvent As EventData
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EventManager.EventHandler.SpecificationCopiedEventHandler))

        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection), ByVal aEvent As EventData)
            MyBase.New(aSession)
            mEvent = aEvent

            sLogger.Info("SpecificationCopiedEventHandler instance created.")
        End Sub

        Public Sub Process() Implements IEventHandler.Process
            ' The target specification is built before the custom function lookup, so a failing
            ' cast here stops processing even when no custom function would have been found.
            Dim specToUpdate As Specification = DirectCast(New DomainObjectFactory(Session).Create(mEvent), Specification)
            Dim customFunction As CustomFunctionTypes.ISpecificationAccessRightFunctions = Session.CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.ISpecificationAccessRightFunctions)("UpdateAccessRights.vb")

            If customFunction Is Nothing Then
                Exit Sub
            End If

            ' Event detail values are parsed with the invariant culture, so a value such as "12.5"
            ' reads the same whatever the server's regional settings are.
            Dim spec As Decimal = System.Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("SourceSpecId")).Value, CultureInfo.InvariantCulture)
            Dim specVersion As Decimal = System.Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("SourceSpecVersion")).Value, CultureInfo.InvariantCulture)
            customFunction.UpdateAccessRights(spec, specVersion, specToUpdate.Entity.SP, specToUpdate.Entity.SP_VERSION)
        End Sub
    End Class
End Namespace
