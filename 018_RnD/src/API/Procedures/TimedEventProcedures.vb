' Creates timed events for customization objects that have a life cycle. The object's internal DTO
' is picked by its API interface type and mapped through CustomMapper. It is then combined with
' the event type, execution date and details into TimedEventData and handed to the TimedEvent
' business object, whose Create result is returned. The optional scheduling flag is passed
' straight through to Create.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model
Imports RnD.Model.Interfaces

Namespace API.Procedures
    Friend Class TimedEventProcedures : Inherits Procedure : Implements ITimedEventProcedures

        Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

        Public Function Create(aEntity As ICustomizationObjectWithLifeCycle, aEventType As EventType, aExecutionDate As DateTimeOffset, aEventDetails As List(Of CustomKeyValuePair(Of String, Object)), Optional aScheduleTask As Boolean = True) As Decimal Implements ITimedEventProcedures.Create
            Dim lanDataEvent As BusinessLayer.Interfaces.Model.TimedEventData = BusinessObjectFactory.TimedEvent.GenerateEventData(CustomMapper.MapDto(GetDto(aEntity)), aEventType, aExecutionDate, aEventDetails)
            Return BusinessObjectFactory.TimedEvent.Create(lanDataEvent, aScheduleTask)
        End Function

        ''' <summary>
        ''' Each If is tested independently and a later match overwrites an earlier one, so an
        ''' object implementing several interfaces gets the DTO type of the last matching test; if
        ''' nothing matches, Nothing is returned.
        ''' </summary>
        Private Function GetDto(aObject As ICustomizationObject) As IBaseDTO
            Dim lanObjectType = aObject.GetType
            Dim lanDto As IBaseDTO = Nothing
            ' A document is read as a SampleFullDTO; if the same object is also an ISample, the
            ' later check requests that same DTO type again.
            If GetType(IDocument).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of SampleFullDTO)
            If GetType(Model.IInfoCard).IsAssignableFrom(lanObjectType) Then
                Dim lanIC = DirectCast(aObject, Model.IInfoCard)
                ' All three parent types request the same InfoCardFullDTO; an info card under any
                ' other parent leaves lanDto as set by earlier checks.
                If TypeOf lanIC.ParentInstance Is IRequest Then lanDto = aObject.GetInternalDTO(Of InfoCardFullDTO)
                If TypeOf lanIC.ParentInstance Is ISample Then lanDto = aObject.GetInternalDTO(Of InfoCardFullDTO)
                If TypeOf lanIC.ParentInstance Is ISpecification Then lanDto = aObject.GetInternalDTO(Of InfoCardFullDTO)
            End If
            If GetType(IInfoField).IsAssignableFrom(lanObjectType) Then
                Dim lanIf = DirectCast(aObject, IInfoField)
                ' Info fields only get a DTO here when their parent is a request or a sample.
                If TypeOf lanIf.ParentInstance Is IRequest Then lanDto = aObject.GetInternalDTO(Of InfoFieldFullDTO)
                If TypeOf lanIf.ParentInstance Is ISample Then lanDto = aObject.GetInternalDTO(Of InfoFieldFullDTO)
            End If
            If GetType(IMethod).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of MethodFullDTO)
            If GetType(IParameter).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of ParameterFullDTO)
            If GetType(IParameterGroup).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of ParameterGroupFullDTO)
            If GetType(IRequest).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of RequestFullDTO)
            If GetType(ISample).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of SampleFullDTO)
            If GetType(ISpecification).IsAssignableFrom(lanObjectType) Then lanDto = aObject.GetInternalDTO(Of BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO)
            Return lanDto
        End Function
    End Class
End Namespace
