' Exposes two operations on info fields to the customization API: changing an info field's status
' and building the list of values it can take. Both map API objects back to data through the
' factory session passed to the constructor. ChangeStatus resolves the stored entity with
' GetEntity and passes it to the status modifier. GetValueList uses its generic type argument to
' pick the definition table and the container DTO, then hands the list building to
' InfoFieldDefinitionValueList.
Imports RnD.Customizations.Interfaces
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.ExtensionMethods
Imports RnD.Common.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace API.Procedures
Friend Class InfoFieldProcedures
    Inherits Procedure
    Implements IInfoFieldProcedures

    ''' <summary>
    ''' The base Procedure receives the factory, which every method here reaches as
    ''' BusinessObjectFactory.
    ''' </summary>
    Public Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
        MyBase.New(aBusinessFactorySession)
    End Sub

    ''' <summary>
    ''' GetEntity may return Nothing, and that Nothing passes through CType unchanged. An entity
    ''' that does not implement IStatusChangingEntity makes CType throw. The status modifier
    ''' receives a one-element array.
    ''' </summary>
    Public Sub ChangeStatus(aInfoField As IInfoField, aStatusId As Decimal) Implements IInfoFieldProcedures.ChangeStatus
        Dim wInfoField = CType(GetEntity(aInfoField), IStatusChangingEntity)
        BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, {wInfoField})
    End Sub

    ''' <summary>
    ''' T names the kind of parent that owns the card. The function returns Nothing when T matches
    ''' no case or when no field definition is found.
    ''' </summary>
    Public Function GetValueList(Of T As IHasInfoCards)(aInfoField As IInfoField, aInfoCard As IInfoCard) As List(Of IValueListItem) Implements IInfoFieldProcedures.GetValueList
        Dim wInfoFieldDefinitionValuelist As New BusinessLayer.EF.InfoFieldDefinition.InfoFieldDefinitionValueList(BusinessObjectFactory.GenericFactorySession)
        ' Folds the card's info fields, in order, into a new list of their internal DTOs; a card
        ' with no fields gives an empty list. Every field must be a BaseCustomisationObject(Of
        ' InfoFieldFullDTO), or the cast throws.
        Dim wInfoFields = aInfoCard.InfoFields.Aggregate(Of List(Of BusinessLayer.Interfaces.Model.InfoFieldFullDTO))(New List(Of InfoFieldFullDTO), Function(x, y) As List(Of InfoFieldFullDTO)
                                                                                                                                                                        x.Add(CType(y, BaseCustomisationObject(Of InfoFieldFullDTO)).InternalDTO)
                                                                                                                                                                        Return x
                                                                                                                                                                    End Function)
        Dim wContainer As BusinessLayer.Interfaces.Model.Interfaces.IHasInfocardsAndAttributes = Nothing
        Dim wValueListDescription As RndvIe = Nothing
        ' Select Case compares exact Type objects, so only these interface types match. A class
        ' that implements one of them, or a derived interface, falls through and yields Nothing.
        Select Case GetType(T)
            Case GetType(ISample)
                ' The DTO that comes back from the session cache has its info cards reloaded. The
                ' card matching the field's card id and node number then gets the caller's
                ' in-memory fields, so the value list is filled against current values rather than
                ' stored ones. Single throws if no card matches or if several do.
                Dim wSample = BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSampleFullDTO(aInfoField.RootId.Value, BusinessObjectFactory, Nothing)
                wSample.InfoCards = BusinessObjectFactory.SampleInfoCards.GetLazy(aInfoField.RootId.Value)
                wSample.InfoCards.Single(Function(x) x.ID.Equals(aInfoField.InfoCard) AndAlso x.InfoCardNodeNumber.Equals(aInfoField.InfoCardNodeNumber.Value)).InfoFields = wInfoFields
                ' The definition is found by root, card, card node, field id and field node. If
                ' none is found, neither description nor container is set and the method returns
                ' Nothing.
                Dim wInfoFieldDefinition = BusinessObjectFactory.GenericFactorySession.Context.RndvScIi.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aInfoField.RootId, aInfoField.InfoCard, aInfoField.InfoCardNodeNumber, aInfoField.Id, aInfoField.InfoFieldNodeNumber)
                If wInfoFieldDefinition IsNot Nothing Then
                    wValueListDescription = wInfoFieldDefinition.RndvIe
                    wContainer = wSample
                End If
            ' Requests follow the same sequence as samples, using the request cache, request info
            ' cards and request definitions.
            Case GetType(IRequest)
                Dim wRequest = BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddRequestFullDTO(aInfoField.RootId.Value, BusinessObjectFactory, Nothing)
                wRequest.InfoCards = BusinessObjectFactory.RequestInfoCards.GetLazy(aInfoField.RootId.Value)
                wRequest.InfoCards.Single(Function(x) x.ID.Equals(aInfoField.InfoCard) AndAlso x.InfoCardNodeNumber.Equals(aInfoField.InfoCardNodeNumber.Value)).InfoFields = wInfoFields
                Dim wInfoFieldDefinition = BusinessObjectFactory.GenericFactorySession.Context.RndvRqIi.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aInfoField.RootId, aInfoField.InfoCard, aInfoField.InfoCardNodeNumber, aInfoField.Id, aInfoField.InfoFieldNodeNumber)
                If wInfoFieldDefinition IsNot Nothing Then
                    wValueListDescription = wInfoFieldDefinition.RndvIe
                    wContainer = wRequest
                End If
            ' Worksheets only look up the definition. The container stays Nothing, so
            ' FillValueList gets no container to read values from.
            Case GetType(IWorksheet)
                Dim wInfoFieldDefinition = BusinessObjectFactory.GenericFactorySession.Context.RndvWsIi.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aInfoField.RootId, aInfoField.InfoCard, aInfoField.InfoCardNodeNumber, aInfoField.Id, aInfoField.InfoFieldNodeNumber)
                If wInfoFieldDefinition IsNot Nothing Then
                    wValueListDescription = wInfoFieldDefinition.RndvIe
                End If
            ' Plates work like worksheets: definition only, no container.
            Case GetType(IPlate)
                Dim wInfoFieldDefinition = BusinessObjectFactory.GenericFactorySession.Context.RndvPlIi.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aInfoField.RootId, aInfoField.InfoCard, aInfoField.InfoCardNodeNumber, aInfoField.Id, aInfoField.InfoFieldNodeNumber)
                If wInfoFieldDefinition IsNot Nothing Then
                    wValueListDescription = wInfoFieldDefinition.RndvIe
                End If
            Case GetType(ISpecification)
                ' Specifications are keyed by root plus the card's ParentVersion, and both the
                ' header and its cards come through the Belmebex factory rather than the main one.
                Dim wSpeccification = BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddSpecHeaderDTO(aInfoField.RootId.Value, aInfoCard.ParentVersion.Value, BusinessObjectFactory.Belmebex)
                wSpeccification.InfoCards = BusinessObjectFactory.Belmebex.SpecificationInfoCards.GetLazy(aInfoField.RootId.Value, aInfoCard.ParentVersion.Value)
                wSpeccification.InfoCards.Single(Function(x) x.ID.Equals(aInfoField.InfoCard) AndAlso x.InfoCardNodeNumber.Equals(aInfoField.InfoCardNodeNumber.Value)).InfoFields = wInfoFields
                ' Unlike the other lookups, this one keys on the card's ParentId and ParentVersion
                ' and does not pass the field id.
                Dim wInfoFieldDefinition = BusinessObjectFactory.GenericFactorySession.Context.RndvSpIi.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aInfoCard.ParentId, aInfoCard.ParentVersion, aInfoField.InfoCard, aInfoField.InfoCardNodeNumber, aInfoField.InfoFieldNodeNumber)
                If wInfoFieldDefinition IsNot Nothing Then
                    wValueListDescription = wInfoFieldDefinition.RndvIe
                    wContainer = wSpeccification
                End If
            Case GetType(ISchedulerEvent)
                ' Scheduler events take their container from the card's parent instance instead of
                ' the cache. Their definition is read straight from RndvIe by field id and
                ' version, and it becomes the value list description itself.
                Dim wContainerDTO = aInfoCard.ParentInstance.GetInternalDTO(Of SchedulerEventFullDTO)()
                Dim wInfoFieldDefinition = BusinessObjectFactory.GenericFactorySession.Context.RndvIe.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aInfoField.Id, aInfoField.InfoFieldVersion)
                If wInfoFieldDefinition IsNot Nothing Then
                    wContainer = wContainerDTO
                    wValueListDescription = wInfoFieldDefinition
                End If
        End Select
        ' The list type comes from the field's LookUpPtr and the formatting from its Format. Each
        ' returned item must implement IValueListItem, or Cast throws while the list is built.
        If wValueListDescription IsNot Nothing Then
            Return wInfoFieldDefinitionValuelist.FillValueList(wValueListDescription, wInfoFieldDefinitionValuelist.GetValueListType(aInfoField.LookUpPtr), wContainer, aInfoField.Format, True, False).Cast(Of IValueListItem).ToList()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Tests the runtime type against each interface in turn: document, info card, info field,
    ''' method, parameter, parameter group, request, sample. The tests are not exclusive, so for an
    ''' object matching several, the last matching block wins, even when its lookup finds nothing
    ''' and resets the result to Nothing.
    ''' </summary>
    Private Function GetEntity(aObject As ICustomizationObject) As IEntity
        Dim objecttype = aObject.GetType
        Dim wBusinessSession = BusinessObjectFactory.GenericFactorySession.Context
        Dim wResult As IEntity = Nothing
        If GetType(IDocument).IsAssignableFrom(objecttype) Then
            Dim wDocument = DirectCast(aObject, IDocument)
            wResult = wBusinessSession.RndvDc.FindFast(wBusinessSession, wDocument.Id)
        End If
        ' Info cards resolve only when the parent is a request, worksheet or sample, keyed by
        ' parent id, card id and node number. Any other parent leaves the result as it was.
        If GetType(IInfoCard).IsAssignableFrom(objecttype) Then
            Dim wInfoCard = CType(aObject, IInfoCard)
            If TypeOf wInfoCard.ParentInstance Is IRequest Then
                Dim wRndvRqIc = wBusinessSession.RndvRqIc.FindFast(wBusinessSession, wInfoCard.ParentId, wInfoCard.Id, wInfoCard.NodeNumber)
                wResult = wRndvRqIc
            End If
            If TypeOf wInfoCard.ParentInstance Is IWorksheet Then
                Dim wRndvWsIc = wBusinessSession.RndvWsIc.FindFast(wBusinessSession, wInfoCard.ParentId, wInfoCard.Id, wInfoCard.NodeNumber)
                wResult = wRndvWsIc
            End If
            If TypeOf wInfoCard.ParentInstance Is ISample Then
                Dim wRndvScIc = wBusinessSession.RndvScIc.FindFast(wBusinessSession, wInfoCard.ParentId, wInfoCard.Id, wInfoCard.NodeNumber)
                wResult = wRndvScIc
            End If
        End If
        If GetType(IInfoField).IsAssignableFrom(objecttype) Then
            Dim wInfoField = DirectCast(aObject, IInfoField)
            ' An info field's parent must be an IInfoCard, or DirectCast throws. ChangeStatus
            ' reaches this branch, and it resolves fields under request, worksheet, plate and
            ' sample parents.
            Dim wInfoCard = DirectCast(wInfoField.ParentInstance, IInfoCard)
            If TypeOf wInfoCard.ParentInstance Is IRequest Then
                Dim wRndvRqIi = wBusinessSession.RndvRqIi.FindFast(wBusinessSession, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.Id, wInfoField.InfoFieldNodeNumber)
                wResult = wRndvRqIi
            End If
            If TypeOf wInfoCard.ParentInstance Is IWorksheet Then
                Dim wRndvWsIi = wBusinessSession.RndvWsIi.FindFast(wBusinessSession, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.Id, wInfoField.InfoFieldNodeNumber)
                wResult = wRndvWsIi
            End If
            If TypeOf wInfoCard.ParentInstance Is IPlate Then
                Dim wRndvPlIi = wBusinessSession.RndvPlIi.FindFast(wBusinessSession, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.Id, wInfoField.InfoFieldNodeNumber)
                wResult = wRndvPlIi
            End If
            If TypeOf wInfoCard.ParentInstance Is ISample Then
                Dim wRndvScIi = wBusinessSession.RndvScIi.FindFast(wBusinessSession, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.Id, wInfoField.InfoFieldNodeNumber)
                wResult = wRndvScIi
            End If
        End If

        ' Methods are keyed by sample, parameter group, parameter and method, each paired with its
        ' node number.
        If GetType(IMethod).IsAssignableFrom(objecttype) Then
            Dim wMethod = CType(aObject, IMethod)
            Dim wRndvScMe = wBusinessSession.RndvScMe.FindFast(wBusinessSession, wMethod.Sample, wMethod.ParameterGroup,
                                                             wMethod.ParameterGroupNode, wMethod.Parameter, wMethod.ParameterNode, wMethod.Method, wMethod.MethodNode)
            wResult = wRndvScMe
        End If
        ' Parameters use the same key as methods, minus the method and method node.
        If GetType(IParameter).IsAssignableFrom(objecttype) Then
            Dim wParameter = CType(aObject, IParameter)
            Dim wRndvScPa = wBusinessSession.RndvScPa.FindFast(wBusinessSession, wParameter.Sample, wParameter.ParameterGroup,
                                                             wParameter.ParameterGroupNode, wParameter.Parameter, wParameter.ParameterNode)
            wResult = wRndvScPa

        End If
        ' Parameter groups are keyed by sample, group id and group node only.
        If GetType(IParameterGroup).IsAssignableFrom(objecttype) Then
            Dim wParameterGroup = CType(aObject, IParameterGroup)
            Dim wRndvScPg = wBusinessSession.RndvScPg.FindFast(wBusinessSession, wParameterGroup.Sample, wParameterGroup.ParameterGroup,
                                                             wParameterGroup.ParameterGroupNode)
            wResult = wRndvScPg

        End If
        ' Requests and samples are looked up by their ID alone.
        If GetType(IRequest).IsAssignableFrom(objecttype) Then
            Dim wRequest = CType(aObject, IRequest)
            Dim wRqRequest = wBusinessSession.RndvRq.FindFast(wBusinessSession, wRequest.ID)
            wResult = wRqRequest
        End If
        If GetType(ISample).IsAssignableFrom(objecttype) Then
            Dim wSample = CType(aObject, ISample)
            Dim wScSample = wBusinessSession.RndvSc.FindFast(wBusinessSession, wSample.ID)
            wResult = wScSample
        End If
        Return wResult
    End Function


End Class
End Namespace
