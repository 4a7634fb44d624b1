' Applies lifecycle changes to customization objects and creates custom contexts for events.
' UpdateStatus maps the object's interface to its full DTO type, obtains that DTO from the wrapper
' through BusinessLayerAPI, and writes the status, description, modify permission and active flag
' onto it. Both helper APIs are built on first use from the factory given to the constructor, so
' constructing this class does no other work.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.SCC
Imports RnD.BusinessLayer.Interfaces.SCC.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.Helpers
Imports RnD.Model.Interfaces


Namespace API
    Public Class EventManagerAPI
        Implements IEventManagerAPI

#Region " Instance Variables "

        ''' <summary>
        ''' Shared by both lazily created APIs; it is set once in the constructor and never
        ''' replaced.
        ''' </summary>
        Private ReadOnly _mBusinessObjectFactory As BusinessLayer.EF.Factory.BusinessObjectFactory
        ''' <summary>
        ''' Filled on the first read of the API property and reused afterwards.
        ''' </summary>
        Private mAPI As API
        ''' <summary>
        ''' Filled on the first read of the BusinessLayerAPI property. UpdateStatus reaches it only
        ''' through that property, so it stays Nothing until the first status update.
        ''' </summary>
        Private mBusinessLayerAPI As BusinessLayerAPI

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Only stores the factory; neither API object exists until its property is first read.
        ''' </summary>
        Public Sub New(aBusinessObjectFactory As BusinessLayer.EF.Factory.BusinessObjectFactory)
            _mBusinessObjectFactory = aBusinessObjectFactory
        End Sub

#End Region

        ''' <summary>
        ''' Set new statuses for all CO with life cycle
        ''' </summary>
        Public Sub UpdateStatus(aCustomizationObject As ICustomizationObjectWithLifeCycle, aStatusTo As Decimal, aStatusToDescription As String, aIsActive As NullableBool, aAllowModify As AllowModify) Implements IEventManagerAPI.UpdateStatus
            ' The object is mapped to its own DTO by the first interface it matches, so a type
            ' that implements two of these takes the earlier branch. Each GetInstance call casts
            ' to the wrapper for that DTO type and throws InvalidCastException on a mismatch.
            ' Status stands on IDTOWithLifecycle; StatusDescription, AllowModify and Active stand on
            ' each of these DTO classes only, so the variable is late-bound.
            Dim lDTOWithLifeCycle As Object = Nothing
            If TypeOf aCustomizationObject Is IInfoField Then
                Dim lInfoField As IInfoField = DirectCast(aCustomizationObject, IInfoField)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of InfoFieldFullDTO)(lInfoField)
            ElseIf TypeOf aCustomizationObject Is IInfoCard Then
                Dim lInfoCard As IInfoCard = DirectCast(aCustomizationObject, IInfoCard)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of InfoCardFullDTO)(lInfoCard)
            ElseIf TypeOf aCustomizationObject Is IDocument Then
                Dim lDocument As IDocument = DirectCast(aCustomizationObject, IDocument)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of DocumentDTO)(lDocument)
            ElseIf TypeOf aCustomizationObject Is IMethod Then
                Dim lMethod As IMethod = DirectCast(aCustomizationObject, IMethod)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of MethodFullDTO)(lMethod)
            ElseIf TypeOf aCustomizationObject Is IParameter Then
                Dim lParameter As IParameter = DirectCast(aCustomizationObject, IParameter)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of ParameterFullDTO)(lParameter)
            ElseIf TypeOf aCustomizationObject Is IParameterGroup Then
                Dim lParameterGroup As IParameterGroup = DirectCast(aCustomizationObject, IParameterGroup)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of ParameterGroupFullDTO)(lParameterGroup)
            ElseIf TypeOf aCustomizationObject Is ISample Then
                Dim lSample As ISample = DirectCast(aCustomizationObject, ISample)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of SampleFullDTO)(lSample)
            ElseIf TypeOf aCustomizationObject Is IRequest Then
                Dim lRequest As IRequest = DirectCast(aCustomizationObject, IRequest)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of RequestFullDTO)(lRequest)
            ElseIf TypeOf aCustomizationObject Is IWorksheet Then
                Dim lWorksheet As IWorksheet = DirectCast(aCustomizationObject, IWorksheet)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of WorksheetFullDTO)(lWorksheet)
            ElseIf TypeOf aCustomizationObject Is IWorkflow Then
                Dim lWorkflow As IWorkflow = DirectCast(aCustomizationObject, IWorkflow)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of WorkflowFullDTO)(lWorkflow)
            ElseIf TypeOf aCustomizationObject Is IChart Then
                Dim lChart As IChart = DirectCast(aCustomizationObject, IChart)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of ChartFullDTO)(lChart)
            ElseIf TypeOf aCustomizationObject Is IEquipment Then
                Dim lEquipment As IEquipment = DirectCast(aCustomizationObject, IEquipment)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of EquipmentFullDTO)(lEquipment)
            ElseIf TypeOf aCustomizationObject Is ISpecification Then
                Dim lSpecification As ISpecification = DirectCast(aCustomizationObject, ISpecification)
                ' Fully qualified because the Belmebex model namespace is not among this file's
                ' imports.
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO)(lSpecification)
            ElseIf TypeOf aCustomizationObject Is IUser Then
                Dim lUser As IUser = DirectCast(aCustomizationObject, IUser)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of UserFullDTO)(lUser)
            ElseIf TypeOf aCustomizationObject Is IContact Then
                Dim lContact As IContact = DirectCast(aCustomizationObject, IContact)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of ContactFullDTO)(lContact)
            ElseIf TypeOf aCustomizationObject Is IEnquiry Then
                Dim lEnquiry As IEnquiry = DirectCast(aCustomizationObject, IEnquiry)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of EnquiryFullDTO)(lEnquiry)
            ElseIf TypeOf aCustomizationObject Is IScheduler Then
                Dim lScheduler As IScheduler = DirectCast(aCustomizationObject, IScheduler)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of SchedulerFullDTO)(lScheduler)
            ElseIf TypeOf aCustomizationObject Is IPlate Then
                Dim lPlate As IPlate = DirectCast(aCustomizationObject, IPlate)
                lDTOWithLifeCycle = BusinessLayerAPI.GetInstance(Of PlateFullDTO)(lPlate)
            End If
            ' Reached when no listed interface matches, since the variable then keeps its initial
            ' Nothing. It is also reached when the matched wrapper's InternalDTO is Nothing.
            If lDTOWithLifeCycle Is Nothing Then
                Throw New BusinessException("There was no object with Life Cycle found!")
            End If
            ' Each assignment is resolved at run time. A DTO class lacking one of these members,
            ' or a value that cannot be converted to the member's type, therefore fails here with
            ' an exception rather than at compile time. The writes happen in this order, so a
            ' failure on a later line leaves the earlier values already set.
            lDTOWithLifeCycle.Status = aStatusTo
            lDTOWithLifeCycle.StatusDescription = aStatusToDescription
            lDTOWithLifeCycle.AllowModify = aAllowModify
            lDTOWithLifeCycle.Active = aIsActive
        End Sub

        ''' <summary>
        ''' Creates a CustomContext object for the given object and event data.
        ''' </summary>
        ''' <param name="aCustomizationObject">Object with life cycle for which the context is created.</param>
        ''' <param name="aEventData">Event data of the context.</param>
        ''' <returns>The new CustomContext</returns>
        Public Function GetCustomContext(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventData As IEventData) As ICustomContext Implements IEventManagerAPI.GetCustomContext
            ' Neither argument is checked here; both go straight to the CustomContext constructor.
            Return New CustomContext(aCustomizationObject, aEventData)
        End Function

#Region " Properties "

        ''' <summary>
        ''' Creates a plain API over the same factory on the first read and returns the cached
        ''' instance after that.
        ''' </summary>
        Private ReadOnly Property API As IAPI
            Get
                If mAPI Is Nothing Then
                    mAPI = New API(_mBusinessObjectFactory)
                End If
                Return mAPI
            End Get
        End Property


        ''' <summary>
        ''' Creates the BusinessLayerAPI on the first read and keeps it, so every later UpdateStatus
        ''' call uses the same instance.
        ''' </summary>
        Private ReadOnly Property BusinessLayerAPI As IBusinessLayerAPI
            Get
                If mBusinessLayerAPI Is Nothing Then
                    mBusinessLayerAPI = New BusinessLayerAPI(_mBusinessObjectFactory)
                End If
                Return mBusinessLayerAPI
            End Get
        End Property

#End Region

    End Class
End Namespace
