' Gives customization code one entry point into the business layer, built around a single
' BusinessObjectFactory that the constructor stores and SetSession can replace. Most domain
' operations are forwarded to procedure objects that properties create on first read and then
' keep, each built from the factory held at that moment. The save methods share one sequence: read
' the wrapper's initial DTO and its current DTO, hand both to the matching business-layer update,
' then call UpdateCopy with the saved DTO. Dispatcher saves route an attribute or access right to
' its parent's save, chosen by the parent's type. Lifecycle, event, comment and access-right calls
' turn a wrapper into an EF entity, a DTO, an object type or a key dictionary through chains of
' interface checks whose order decides the result.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.SubstitutionSyntax
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces.BaseTypes
Imports RnD.BusinessLayer.EF.SubstitutionSyntax
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.ExtensionMethods.ExtensionMethods
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces
Imports RnD.Model.SubstitutionSyntax
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Utilities
Imports RnD.BusinessLayer.Interfaces.Model.HistoryDTO
Imports RnD.BusinessLayer.Interfaces.Model.AccessRightKeyDTO
Imports RnD.BusinessLayer.Interfaces.Model.ContactFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.WorksheetFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.SampleTypeFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.RequestTemplateFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.ParameterGroupFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.ParameterFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.MethodFullDTO
Imports RnD.BusinessLayer.Interfaces.Model.SpecSetDTO
Imports RnD.BusinessLayer.Interfaces.Model.InfoCardFullDTO
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model.DocumentDTO
Imports RnD.BusinessLayer.Interfaces.Model.EquipmentFullDTO
Imports RnD.BusinessLayer.Interfaces.InfoProfileFullDTO
Imports System.Globalization

Namespace API
    ''' <summary>
    ''' Every cache below belongs to one instance, so two API objects over the same factory each
    ''' build their own procedure objects, helpers and customization session.
    ''' </summary>
    Public Class API
        Implements IAPI


#Region "Members"

        ''' <summary>
        ''' The one piece of state every other member reads, either directly or through the
        ''' BusinessObjectFactory property, which returns it unchanged; SetSession replaces it but
        ''' clears none of the caches built from the earlier value.
        ''' </summary>
        Private _mBusinessObjectFactory As BusinessObjectFactory

        ''' <summary>
        ''' Backing field for the BusinessLayerAPI property, which creates it on first read and uses
        ''' it to wrap comment, history and access-right DTOs into model objects.
        ''' </summary>
        Private mBusinessLayerAPI As BusinessLayerAPI
        ''' <summary>
        ''' Built on first use by the AccessRightManager property from the factory's
        ''' GenericFactorySession; CreateAccessRight, UpdateAccessRight and DeleteAccessRight all go
        ''' through this one instance.
        ''' </summary>
        Private mAccessRightManager As BusinessLayer.EF.AccessRight.AccessRightsManager
        Private mUtilities As Utilities
        ''' <summary>
        ''' Backing field for CustomFunctionResolver, which GetFunction uses; it is built from the
        ''' GenericFactorySession at first use.
        ''' </summary>
        Private mCustomFunctionResolver As RnD.BusinessLayer.Interfaces.CustomFunctions.ICustomFunctionResolver
        ''' <summary>
        ''' This field and the ones after it back the lazily created properties in the Indexers
        ''' region; each stays Nothing until its property is first read and then keeps the same
        ''' instance for the life of this object.
        ''' </summary>
        Private mTimeZone As RnD.API.Procedures.ITimeZoneProcedures
        Private mStatus As RnD.API.Procedures.IStatusProcedures
        Private mAttributeProcedures As RnD.API.Procedures.IAttributeProcedures
        ''' <summary>
        ''' Filled once by the CustomizationSession property with the current user and, when the
        ''' session carries a task, that task's definition; it is not rebuilt afterwards.
        ''' </summary>
        Private mCustomizationSession As CustomizationSession
        Private mRequestProcedures As RnD.API.Procedures.IRequestProcedures
        Private mFwbProcedures As RnD.API.Procedures.IFormulaWorkbenchProcedures
        Private mSampleProcedures As RnD.API.Procedures.ISampleProcedures

        Private mWorkflowProcedures As RnD.API.Procedures.IWorkflowProcedures
        Private mDocumentProcedures As RnD.API.Procedures.IDocumentProcedures
        Private mEquipmentProcedures As RnD.API.Procedures.IEquipmentProcedures
        Private mInfoCardProcedures As RnD.API.Procedures.IInfoCardProcedures
        Private mSpreadSheetProcedures As RnD.API.Procedures.ISpreadSheetProcedures
        Private mMethodProcedures As RnD.API.Procedures.IMethodProcedures
        Private mParameterProcedures As RnD.API.Procedures.IParameterProcedures
        Private mParameterGroupProcedures As RnD.API.Procedures.IParameterGroupProcedures
        Private mWorksheetProcedures As RnD.API.Procedures.IWorksheetProcedures
        Private mPlateProcedures As RnD.API.Procedures.IPlateProcedures
        Private mChartProcedures As RnD.API.Procedures.IChartProcedures
        Private mUserProcedures As RnD.API.Procedures.IUserProcedures
        Private mContactProcedures As RnD.API.Procedures.IContactProcedures
        Private mUserProfileProcedures As RnD.API.Procedures.IUserProfileProcedures
        Private mEmailSenderProcedures As RnD.API.Procedures.EmailSenderProcedures
        Private mWorkspaceProcedures As RnD.API.Procedures.WorkspaceProcedures
        Private mTimedEventProcedures As RnD.API.Procedures.TimedEventProcedures
        Private mUniconnectProcedures As RnD.API.Procedures.IUniconnectProcedures
        Private mSpecificationProcedures As RnD.API.Procedures.ISpecificationProcedures
        Private mSchedulerEventProcedures As RnD.API.Procedures.ISchedulerEventProcedures
        Private mMaterialProcedures As RnD.API.Procedures.IMaterialProcedures
        Private mComponentProcedures As RnD.API.Procedures.IComponentProcedures
        Private mSpecificationComponentProcedures As RnD.API.Procedures.ISpecificationComponentProcedures
        Private mUnitConverterProcedures As RnD.API.Procedures.IUnitConverterProcedures
        ''' <summary>
        ''' Shared by both the UAF and EXFN properties, so whichever of the two is read first
        ''' creates the single EXFNProcedures instance that both then return.
        ''' </summary>
        Private mExecutionFoundationAPI As RnD.API.Procedures.IEXFNProcedures
        Private mTrainingProceduresAPI As RnD.API.Procedures.ITrainingProcedures
        Private mValueFormatter As RnD.API.Procedures.IValueFormatterProcedures
        Private mCustomFunctionAPI As RnD.API.Procedures.ICustomFunctionProcedures
        ''' <summary>
        ''' Backing field for CustomizationHelper, built from the GenericFactorySession on first
        ''' read.
        ''' </summary>
        Private mCustHelper As RnD.BusinessLayer.Interfaces.ICustomizationHelper.ICustomizationHelper
        Private mComponentListTree As RnD.API.Procedures.IComponentListTreeProcedures
        Private mComponentLabelTranslator As RnD.API.Procedures.IComponentLabelTranslatorProcedures
        Private mComponentLabel As RnD.IComponentLabelProcedures
        Private mGroupFormatter As RnD.IGroupFormatterProcedures

#End Region

        ''' <summary>
        ''' Raised by the two profile-based GetAccesRightInstance overloads when NoAccess is
        ''' requested; the overload that takes a user performs no such check.
        ''' </summary>
        Private Const INVALID_UP_ACCESS_TYPE_MSG As String = "'No Access' Access Type can only be assigned to User based Access Rights!"


        ''' <summary>
        ''' Stores the factory as given; the lazy members are built from whatever factory is held at
        ''' the moment each of them is first read.
        ''' </summary>
        Public Sub New(ByVal aBusinessFactorySession As BusinessObjectFactory)
            _mBusinessObjectFactory = aBusinessFactorySession
        End Sub

        ''' <summary>
        ''' Wraps the given session in a new BusinessObjectFactory and replaces the stored one.
        ''' Procedure objects, helpers and the customization session that were already created keep
        ''' the factory they were built with, so call this before those properties are first read if
        ''' they must work on the new session.
        ''' </summary>
        Public Sub SetSession(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            _mBusinessObjectFactory = New BusinessObjectFactory(aSession)
        End Sub

#Region "Request"
        ''' <summary>
        ''' Forwards to the request procedures, which are created on this first call if no earlier
        ''' member has needed them.
        ''' </summary>
        Public Function GetActiveRequestTypes() As System.Collections.Generic.List(Of RnD.Model.IRequestType) Implements IAPI.GetActiveRequestTypes
            Return Request.GetActiveRequestTypes()
        End Function
#End Region

#Region "Attribute"


        ''' <summary>
        ''' Looks up the active attribute by short description through GetAttributeInternal, which
        ''' throws a BusinessException when none exists, and wraps the DTO it returns in an
        ''' Attribute bound to this API, passing Nothing as the third constructor argument.
        ''' </summary>
        Public Function GetAttribute(aShortDescription As String) As IAttribute Implements IAPI.GetAttribute
            Dim wAttributeInternal As BusinessLayer.Interfaces.Model.AttributeDTO = GetAttributeInternal(aShortDescription)
            Return New RnD.Model.Attribute(Of RnD.Model.EF.RndvAu)(wAttributeInternal, Me, Nothing)
        End Function


#End Region

#Region "Plate"
        ''' <summary>
        ''' The plate members here only forward to the plate procedures, which are created on first
        ''' use; any validation of the arguments is done there.
        ''' </summary>
        Public Function CreatePlate(aShortDescription As String) As IPlate Implements IAPI.CreatePlate
            Return Plate.CreatePlate(aShortDescription)
        End Function

        ''' <summary>
        ''' Both identifiers are nullable and passed on untouched, so whether a missing type id or
        ''' version is accepted is decided by the plate procedures.
        ''' </summary>
        Public Function CreatePlate(ByVal aPlateTypeId As Nullable(Of Decimal), ByVal aPlateTypeVersion As Nullable(Of Decimal)) As IPlate Implements IAPI.CreatePlate
            Return Plate.CreatePlate(aPlateTypeId, aPlateTypeVersion)
        End Function

        Public Sub AssignSampleToPlate(ByVal aPlateId As Decimal, ByVal aPlateWell As RnD.Model.IPlateTypeWell, ByVal aSampleId As Decimal) Implements IAPI.AssignSampleToPlate
            Plate.AssignSampleToPlate(aPlateId, aPlateWell, aSampleId)
        End Sub

        Public Sub AssignRequestToPlate(aPlateId As Decimal, aRequestId As Decimal) Implements IAPI.AssignRequestToPlate
            Plate.AssignRequestToPlate(aPlateId, aRequestId)
        End Sub

        Public Sub AssignSingleSample(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal) Implements IAPI.AssignSingleSample
            Plate.AssignSingleSample(aPlateId, aPlateWell, aSampleId)
        End Sub

        Public Sub AssignSampleMethodCells(aPlateId As Decimal, aPlateWell As RnD.Model.IPlateTypeWell, aMethod As RnD.Model.IMethod) Implements IAPI.AssignSampleMethodCells
            Plate.AssignSampleMethodCells(aPlateId, aPlateWell, aMethod)
        End Sub

        ''' <summary>
        ''' The well is named by row and column numbers here, whereas the assign calls take an
        ''' IPlateTypeWell object.
        ''' </summary>
        Public Sub RemoveSample(ByVal aPlateId As Decimal, ByVal aRowNr As Decimal, ByVal aColumnNr As Decimal) Implements IAPI.RemoveSample
            Plate.RemoveSample(aPlateId, aRowNr, aColumnNr)
        End Sub

        Sub RemoveMethodCellsFromPlate(aPlateId As Decimal, aSampleId As Decimal, aRowNr As Decimal, aColumnNr As Decimal) Implements IAPI.RemoveMethodCellsFromPlate
            Plate.RemoveMethodCellsFromPlate(aPlateId, aSampleId, aRowNr, aColumnNr)
        End Sub

        ''' <summary>
        ''' Plate type wells are keyed by type id, type version, row and column, so all four are
        ''' needed to locate a single well.
        ''' </summary>
        Function GetPlateTypeWell(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColumnNr As Decimal) As IPlateTypeWell Implements IAPI.GetPlateTypeWell
            Return Plate.GetPlateTypeWell(aPlateTypeId, aPlateTypeVersion, aRowNr, aColumnNr)
        End Function

#End Region

#Region "Status"
        ''' <summary>
        ''' A new StatusModifier is created on the factory's GenericFactorySession for every call,
        ''' so no modifier state carries over from one status change to the next.
        ''' </summary>
        Sub ChangeStatus(ByVal aEntityWithLifecycle As IStatusChangingEntity, ByVal aStatusId As Decimal) Implements IAPI.ChangeStatus
            Dim statusModifier = New StatusModifier(BusinessObjectFactory.GenericFactorySession)
            statusModifier.ModifyStatusWithOnlyManualTransitions(
                aEntityWithLifecycle,
                aStatusId)
        End Sub
#End Region

#Region "Variable"
        ''' <summary>
        ''' Carries no Implements clause, so it is reachable only through the concrete API type; it
        ''' creates a Calculation.Variable from the name and value exactly as given, without any
        ''' lookup.
        ''' </summary>
        Public Function GetVariable(ByVal aName As String, ByVal aValue As Object) As RnD.IVariable
            Dim wVariable As New Calculation.Variable(aName, aValue)
            Return wVariable
        End Function
#End Region

#Region "Plate"

        ''' <summary>
        ''' Friend save for plates. UpdateCopy runs only after UpdatePlate returns, so if the update
        ''' throws, the wrapper keeps its old initial DTO and a retry still compares against the
        ''' state that was loaded.
        ''' </summary>
        Friend Sub SavePlate(ByVal aPlate As Plate)
            Dim wOldDTO As PlateFullDTO = aPlate.GetInitialInternalDTO(Of PlateFullDTO)()
            Dim wDTO As PlateFullDTO = aPlate.GetInternalDTO(Of PlateFullDTO)()
            BusinessObjectFactory.Plate.UpdatePlate(wDTO, wOldDTO)
            aPlate.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Same sequence as SavePlate for charts: initial and current DTO go to UpdateChart, and
        ''' the wrapper's copy is refreshed only after that call succeeds.
        ''' </summary>
        Friend Sub SaveChart(ByVal aChart As Chart)
            Dim wOldDTO As ChartFullDTO = aChart.GetInitialInternalDTO(Of ChartFullDTO)()
            Dim wDTO As ChartFullDTO = aChart.GetInternalDTO(Of ChartFullDTO)()
            BusinessObjectFactory.Chart.UpdateChart(wDTO, wOldDTO)
            aChart.UpdateCopy(wDTO)
        End Sub

#End Region

#Region "Status"

        ''' <summary>
        ''' Returns a list rather than a single id; how many ids match a short description is
        ''' decided by the status procedures.
        ''' </summary>
        Public Function GetStatusID(aStatusShortDescription As String) As List(Of Decimal) Implements IAPI.GetStatusID
            Return Status.GetStatusID(aStatusShortDescription)
        End Function

#End Region

#Region "SubstitutionSyntax"

        ''' <summary>
        ''' Bridges model wrappers to the business-layer substitution engine: each wrapper present
        ''' in the context becomes its internal DTO, the DTOs and any extra functions go into a
        ''' fresh evaluation context, and the engine fills in the template.
        ''' </summary>
        Public Function EvaluateSubstitutionSyntax(aTemplate As String, aContext As Model.SubstitutionSyntax.SubstitutionContext) As String Implements IAPI.EvaluateSubstitutionSyntax
            ' Every context member is optional; the If keeps Nothing instead of calling
            ' GetInternalDTO on a missing object, so a context holding only a sample yields
            ' Nothing for the request, specification, event, group, parameter, method, user and
            ' plate slots.
            Dim wRequestDTO As RequestFullDTO = If(aContext.Request Is Nothing, Nothing, aContext.Request.GetInternalDTO(Of RequestFullDTO))
            Dim wSampleDTO As SampleFullDTO = If(aContext.Sample Is Nothing, Nothing, aContext.Sample.GetInternalDTO(Of SampleFullDTO))
            Dim wSpecificationDTO As SpecificationFullDTO = If(aContext.Specification Is Nothing, Nothing, aContext.Specification.GetInternalDTO(Of SpecificationFullDTO))
            Dim wEventDTO As SchedulerEventFullDTO = If(aContext.SchedulerEvent Is Nothing, Nothing, aContext.SchedulerEvent.GetInternalDTO(Of SchedulerEventFullDTO))
            Dim wParameterGroupDTO As ParameterGroupFullDTO = If(aContext.ParameterGroup Is Nothing, Nothing, aContext.ParameterGroup.GetInternalDTO(Of ParameterGroupFullDTO))
            Dim wParameterDTO As ParameterFullDTO = If(aContext.Parameter Is Nothing, Nothing, aContext.Parameter.GetInternalDTO(Of ParameterFullDTO))
            Dim wMethodDTO As MethodFullDTO = If(aContext.Method Is Nothing, Nothing, aContext.Method.GetInternalDTO(Of MethodFullDTO))
            Dim wUserDTO As UserFullDTO = If(aContext.User Is Nothing, Nothing, aContext.User.GetInternalDTO(Of UserFullDTO))
            Dim wPlateDTO As PlateFullDTO = If(aContext.Plate Is Nothing, Nothing, aContext.Plate.GetInternalDTO(Of PlateFullDTO))

            ' A new evaluation context is requested for each call, so values from one evaluation
            ' never leak into the next.
            Dim wEvaluationContext As BusinessLayer.Interfaces.SubstitutionSyntax.ISubstitutionEvaluationContext = BusinessObjectFactory.SubstitutionSyntax.GetSubstitutionContextInstance()
            ' The provider factory is assigned before any DTO so that the context carries it when
            ' Substitute runs; a new SubstitutionContextFactory is created for every evaluation.
            wEvaluationContext.ContextProviderFactory = New BusinessLayer.EF.SubstitutionContextFactory
            wEvaluationContext.Request = wRequestDTO
            wEvaluationContext.Sample = wSampleDTO
            wEvaluationContext.Specification = wSpecificationDTO
            wEvaluationContext.SchedulerEvent = wEventDTO
            wEvaluationContext.ParameterGroup = wParameterGroupDTO
            wEvaluationContext.Parameter = wParameterDTO
            wEvaluationContext.Method = wMethodDTO
            wEvaluationContext.User = wUserDTO
            wEvaluationContext.Plate = wPlateDTO
            ' Functions may be Nothing or empty; in both cases no extra substitutables are
            ' registered and only the DTO slots are available to the template.
            If aContext.Functions IsNot Nothing Then
                For Each wFunction As ISubstitutable In aContext.Functions
                    wEvaluationContext.Add(wFunction)
                Next
            End If
            ' The template and the filled context go to the substitution service together; the
            ' string it returns is handed back unchanged.
            Return BusinessObjectFactory.SubstitutionSyntax.Substitute(aTemplate, wEvaluationContext)
        End Function

#End Region

#Region "LifeCycleManagement"
        ''' <summary>
        ''' Builds the event data from the caller's data plus the key dictionary produced by
        ''' GetObjectIdsArray, sets its ObjectType from GetObjectType, turns it into a domain object
        ''' and lets a new LifecycleManager evaluate that object. Example: for a sample with ID 42
        ''' the dictionary is SC=42 and the object type is Sample.
        ''' </summary>
        Public Sub EvaluateLifecycle(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventData As RnD.Model.IEventData) Implements RnD.API.IAPI.EvaluateLifecycle
            Dim wLifecycleManager = New RnD.EventManager.LifecycleManagement.LifecycleManager(Me.BusinessObjectFactory.GenericFactorySession)
            Dim wEventData As New RnD.BusinessLayer.EF.EventManager.EventData(
                aEventData,
                GetObjectIdsArray(aCustomizationObject)
            )
            ' ObjectType must be set before DomainObjectFactory.Create receives the event data,
            ' because Create is handed this same EventData instance and reads it after the
            ' assignment.
            wEventData.ObjectType = GetObjectType(aCustomizationObject)
            Dim wDomainObjectWithLifecycle As RnD.EventManager.DomainModel.DomainObjectWithLifecycle = (New RnD.EventManager.DomainObjectFactory(Me.BusinessObjectFactory.GenericFactorySession)).Create(wEventData)
            wLifecycleManager.EvaluateLifecycle(wDomainObjectWithLifecycle, wEventData)
        End Sub
        ''' <summary>
        ''' Convenience overload that starts from an empty EventData, so the lifecycle is evaluated
        ''' with only the object's keys and type.
        ''' </summary>
        Public Sub EvaluateLifecycle(aCustomizationObject As Model.Interfaces.ICustomizationObjectWithLifeCycle) Implements IAPI.EvaluateLifecycle
            Dim wEventData As New RnD.BusinessLayer.EF.EventManager.EventData()
            EvaluateLifecycle(aCustomizationObject, wEventData)
        End Sub
#End Region


#Region "Worksheet"

        ''' <summary>
        ''' The worksheet list and type list come straight from the worksheet procedures; no
        ''' filtering happens here.
        ''' </summary>
        Public Function GetActiveWorksheets() As System.Collections.Generic.List(Of IWorksheet) Implements IAPI.GetActiveWorksheets
            Return Worksheet.GetActiveWorksheets()
        End Function

        Public Function GetActiveWorksheetTypes() As System.Collections.Generic.List(Of IWorksheetType) Implements IAPI.GetActiveWorksheetTypes
            ' Returns whatever Worksheet.GetWorksheetTypes returns, with no extra filter applied
            ' in this class.
            Return Worksheet.GetWorksheetTypes()
        End Function

#End Region

#Region "Request"
        Public Function GetActiveRequests() As System.Collections.Generic.List(Of RnD.Model.IRequest) Implements IAPI.GetActiveRequests
            Return Request.GetActiveRequests()
        End Function
#End Region

#Region "Sample"
        Public Function GetActiveSamples() As System.Collections.Generic.List(Of RnD.Model.ISample) Implements IAPI.GetActiveSamples
            Return Sample.GetActiveSamples()
        End Function
#End Region

#Region "Plate"
        ''' <summary>
        ''' Returns plate ids as decimals; GetPlatesActive returns the plate wrappers instead.
        ''' </summary>
        <Obsolete("This function is obsolete and  will be removed in the next major version. Use GetActivePlates instead")>
        Public Function GetActivePlates() As System.Collections.Generic.List(Of Decimal) Implements IAPI.GetActivePlates
            Return Plate.GetActivePlates()
        End Function

        ''' <summary>
        ''' Returns IPlate wrappers rather than ids, so callers can read plate fields without a
        ''' second lookup.
        ''' </summary>
        Public Function GetPlatesActive() As System.Collections.Generic.List(Of RnD.Model.IPlate) Implements IAPI.GetPlatesActive
            Return Plate.GetPlatesActive()
        End Function

        Public Function GetActivePlateTypes() As System.Collections.Generic.List(Of RnD.Model.IPlateType) Implements IAPI.GetActivePlateTypes
            Return Plate.GetPlateTypes()
        End Function

#End Region

#Region "Layout"

        ''' <summary>
        ''' Reads layout details of the given type from the factory's Layouts member and wraps each
        ''' one as an ILayout bound to this API; both ToList calls materialize the results before
        ''' they are returned.
        ''' </summary>
        Public Function GetLayoutsByType(aLayoutType As LayoutType) As List(Of ILayout) Implements IAPI.GetLayoutsByType
            Return RnD.Utilities.WrapperConverter.GetLayouts(BusinessObjectFactory.Layouts.GetLayoutDetailsByType(aLayoutType).ToList() _
                                                   , Me).ToList()
        End Function

        ''' <summary>
        ''' Uses the factory's Layout member, not Layouts, and returns a list even though one layout
        ''' id is given, because GetLayoutDetails can yield several detail rows.
        ''' </summary>
        Public Function GetLayout(aLayoutID As Decimal, aLayoutType As LayoutType) As List(Of ILayout) Implements IAPI.GetLayout
            Return RnD.Utilities.WrapperConverter.GetLayouts(BusinessObjectFactory.Layout.GetLayoutDetails(aLayoutID, aLayoutType).ToList() _
                                                   , Me).ToList()
        End Function


#End Region

#Region "Private functions"

        ''' <summary>
        ''' Resolves an active attribute definition by short description and returns its DTO from
        ''' the session cache, keyed by the row's AU and VERSION values.
        ''' </summary>
        Private Function GetAttributeInternal(
                        aAttributeShortDescription As String) As BusinessLayer.Interfaces.Model.AttributeDTO
            ' Local holds the entities the EF context already tracks, including ones added but not
            ' yet saved, so an attribute created earlier in this session is found without a
            ' database round trip.
            Dim wAttribute As RnD.Model.EF.RndvAu = BusinessObjectFactory.GenericFactorySession.Context.RndvAu.Local.FirstOrDefault(Function(ix) ix.SHORT_DESC = aAttributeShortDescription AndAlso ix.ACTIVE = NullableBool.True)
            If wAttribute Is Nothing Then
                ' Only when nothing is tracked does this query the database; a query on the set
                ' does not see added but unsaved rows, which is why the Local check runs first. If
                ' several active rows share the description, the first one returned is used.
                wAttribute = BusinessObjectFactory.GenericFactorySession.Context.RndvAu.FirstOrDefault(Function(ix) ix.SHORT_DESC = aAttributeShortDescription AndAlso ix.ACTIVE = NullableBool.True)
            End If

            If wAttribute Is Nothing Then
                Throw New BusinessException(
                    String.Format("No active attribute with short description '{0}' found in database!", aAttributeShortDescription))
            End If

            ' The DTO comes from the session cache, so repeated calls for the same AU and version
            ' can share one DTO instead of rebuilding it.
            Return BusinessObjectFactory.GenericFactorySession.Cache.
                GetOrAddAttributeDTO(
                    wAttribute.AU, wAttribute.VERSION, BusinessObjectFactory)
        End Function

#End Region

#Region "LifeCycleManagement"


        ''' <summary>
        ''' Builds the key dictionary that identifies a lifecycle object to the event manager. Each
        ''' check is an independent If, so an object matching several interfaces contributes keys
        ''' from every matching block, and Dictionary.Add throws ArgumentException if two blocks add
        ''' the same key. Each .Value call throws InvalidOperationException when that nullable id is
        ''' empty, so every key part must be set first.
        ''' </summary>
        Private Function GetObjectIdsArray(aCustomizationObj As Model.Interfaces.ICustomizationObjectWithLifeCycle) As System.Collections.Generic.Dictionary(Of String, Object)
            Dim wType As System.Type = aCustomizationObj.GetType()
            Dim wResult As New System.Collections.Generic.Dictionary(Of String, Object)

            ' Documents are keyed by ID and VERSION together.
            If GetType(IDocument).IsAssignableFrom(wType) Then
                Dim wDocument As IDocument = CType(aCustomizationObj, IDocument)
                wResult.Add("DC", wDocument.ID.Value)
                wResult.Add("VERSION", wDocument.Version.Value)
            End If

            ' The parent key depends on the parent's type; a parent of any other type adds no
            ' parent key, while IC and ICNODE are still added. Example: card 7, node 1, on request
            ' 42 gives RQ=42, IC=7, ICNODE=1.
            If GetType(IInfoCard).IsAssignableFrom(wType) Then
                Dim wInfocard As IInfoCard = CType(aCustomizationObj, IInfoCard)
                If (TypeOf wInfocard.ParentInstance Is IRequest) Then
                    wResult.Add("RQ", wInfocard.ParentId.Value)

                ElseIf TypeOf wInfocard.ParentInstance Is ISample Then
                    wResult.Add("SC", wInfocard.ParentId.Value)
                ElseIf TypeOf wInfocard.ParentInstance Is IWorksheet Then
                    wResult.Add("WS", wInfocard.ParentId.Value)
                ElseIf TypeOf wInfocard.ParentInstance Is ISpecification Then
                    wResult.Add("SP", wInfocard.ParentId.Value)
                    wResult.Add("SP_VERSION", wInfocard.ParentVersion.Value)
                End If

                wResult.Add("IC", wInfocard.ID.Value)
                wResult.Add("ICNODE", wInfocard.NodeNumber.Value)

            End If

            If GetType(IInfoField).IsAssignableFrom(wType) Then
                Dim wInfocardData As IInfoField = CType(aCustomizationObj, IInfoField)
                ' The root id goes under RQ when the field's parent is a request, or an info card
                ' whose own parent is a request; in every other case, whatever the root is, it is
                ' stored under SC. Example: field 3, node 1, on card 7, node 2, under sample 42
                ' gives SC=42, IC=7, ICNODE=2, II=3, IINODE=1.
                wResult.Add(If(TypeOf wInfocardData.ParentInstance Is IRequest OrElse (TypeOf wInfocardData.ParentInstance Is IInfoCard AndAlso TypeOf CType(wInfocardData.ParentInstance, IInfoCard).ParentInstance Is IRequest), "RQ", "SC"), wInfocardData.RootId.Value)
                wResult.Add("IC", wInfocardData.InfoCard.Value)
                wResult.Add("ICNODE", wInfocardData.InfoCardNodeNumber.Value)
                wResult.Add("II", wInfocardData.ID.Value)
                wResult.Add("IINODE", wInfocardData.InfoFieldNodeNumber.Value)

            End If

            ' A method is identified by its full path: sample, then parameter group, parameter and
            ' method, each paired with its node number, which gives seven keys.
            If GetType(IMethod).IsAssignableFrom(wType) Then
                Dim wMethod As IMethod = CType(aCustomizationObj, IMethod)
                wResult.Add("SC", wMethod.Sample.Value)
                wResult.Add("PG", wMethod.ParameterGroup.Value)
                wResult.Add("PGNODE", wMethod.ParameterGroupNode.Value)
                wResult.Add("PA", wMethod.Parameter.Value)
                wResult.Add("PANODE", wMethod.ParameterNode.Value)
                wResult.Add("ME", wMethod.Method.Value)
                wResult.Add("MENODE", wMethod.MethodNode.Value)

            End If

            ' A parameter uses the first five keys of the method path, and a parameter group,
            ' below, uses the first three.
            If GetType(IParameter).IsAssignableFrom(wType) Then
                Dim wParameter As IParameter = CType(aCustomizationObj, IParameter)
                wResult.Add("SC", wParameter.Sample.Value)
                wResult.Add("PG", wParameter.ParameterGroup.Value)
                wResult.Add("PGNODE", wParameter.ParameterGroupNode.Value)
                wResult.Add("PA", wParameter.Parameter.Value)
                wResult.Add("PANODE", wParameter.ParameterNode.Value)

            End If

            If GetType(IParameterGroup).IsAssignableFrom(wType) Then
                Dim wParameterGroup As IParameterGroup = CType(aCustomizationObj, IParameterGroup)
                wResult.Add("SC", wParameterGroup.Sample.Value)
                wResult.Add("PG", wParameterGroup.ParameterGroup.Value)
                wResult.Add("PGNODE", wParameterGroup.ParameterGroupNode.Value)

            End If

            If GetType(IRequest).IsAssignableFrom(wType) Then
                Dim wRequest As IRequest = CType(aCustomizationObj, IRequest)
                wResult.Add("RQ", wRequest.ID.Value)

            End If

            If GetType(ISample).IsAssignableFrom(wType) Then
                Dim wSample As ISample = CType(aCustomizationObj, ISample)
                wResult.Add("SC", wSample.ID.Value)

            End If

            If GetType(IWorksheet).IsAssignableFrom(wType) Then
                Dim wWorksheet As IWorksheet = CType(aCustomizationObj, IWorksheet)
                wResult.Add("WS", wWorksheet.ID.Value)

            End If
            ' Equipment reuses the VERSION key that documents also use, so an object that was both
            ' would make Add throw.
            If GetType(Model.IEquipment).IsAssignableFrom(wType) Then
                Dim wEquipment As Model.IEquipment = CType(aCustomizationObj, IEquipment)
                wResult.Add("EQ", wEquipment.ID.Value)
                wResult.Add("VERSION", wEquipment.Version.Value)

            End If

            ' Uses the same SP and SP_VERSION keys as a specification info card's parent, so both
            ' describe a specification in the same way.
            If GetType(Model.ISpecification).IsAssignableFrom(wType) Then
                Dim wSpecification As Model.ISpecification = CType(aCustomizationObj, ISpecification)
                wResult.Add("SP", wSpecification.ID.Value)
                wResult.Add("SP_VERSION", wSpecification.Version.Value)

            End If
            If GetType(Model.IPlate).IsAssignableFrom(wType) Then
                Dim wPlate As Model.IPlate = CType(aCustomizationObj, IPlate)
                wResult.Add("PL", wPlate.ID.Value)

            End If

            ' An object matching none of the interfaces yields an empty dictionary rather than an
            ' error.
            Return wResult
        End Function

        ''' <summary>
        ''' Chooses the event object type. Unlike GetObjectIdsArray, each match returns at once, so
        ''' the order of the checks decides the result: documents first, then info cards and info
        ''' fields with a recognised parent, then generic info fields, then the plain object types,
        ''' and Undefined last.
        ''' </summary>
        Private Function GetObjectType(aCustomizationObj As Model.Interfaces.ICustomizationObjectWithLifeCycle) As Common.Enums.ObjectType
            Dim wType As System.Type = aCustomizationObj.GetType()
            If GetType(IDocument).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Document
            End If

            If GetType(IInfoCard).IsAssignableFrom(wType) Then
                Dim wInfocard As IInfoCard = CType(aCustomizationObj, IInfoCard)
                If (wInfocard.ParentInstance IsNot Nothing AndAlso wInfocard.ParentInstance IsNot Nothing) Then
                    ' The card's parent type picks the specific variant; a card whose parent is
                    ' Nothing or of any other type leaves this block and can still reach a later
                    ' check or Undefined.
                    If (TypeOf wInfocard.ParentInstance Is ISample) Then
                        Return Common.Enums.ObjectType.SampleInfoCard
                    ElseIf TypeOf wInfocard.ParentInstance Is IRequest Then
                        Return Common.Enums.ObjectType.RequestInfoCard
                    ElseIf TypeOf wInfocard.ParentInstance Is IWorksheet Then
                        Return Common.Enums.ObjectType.WorksheetInfoCard
                    ElseIf TypeOf wInfocard.ParentInstance Is IPlate Then
                        Return Common.Enums.ObjectType.PlateInfoCard
                    ElseIf TypeOf wInfocard.ParentInstance Is ISpecification Then
                        Return Common.Enums.ObjectType.SpecificationInfoCard
                    End If
                End If

            End If

            If GetType(IInfoField).IsAssignableFrom(wType) Then
                Dim wInfocardData As IInfoField = CType(aCustomizationObj, IInfoField)
                If (wInfocardData.ParentInstance IsNot Nothing) Then
                    ' The grandparent is reached only when the field's parent exposes
                    ' ParentInstance through ICustomizationObjectWithParent; TryCast yields
                    ' Nothing otherwise and the field falls through to the generic InfoField
                    ' result.
                    Dim wParent As RnD.Model.ICustomizationObjectWithParent = TryCast(wInfocardData.ParentInstance, RnD.Model.ICustomizationObjectWithParent)
                    If (wParent IsNot Nothing) Then
                        If (TypeOf wParent.ParentInstance Is ISample) Then
                            Return Common.Enums.ObjectType.SampleInfoField
                        ElseIf TypeOf wParent.ParentInstance Is IRequest Then
                            Return Common.Enums.ObjectType.RequestInfoField
                        ElseIf TypeOf wParent.ParentInstance Is IWorksheet Then
                            Return Common.Enums.ObjectType.WorksheetInfoField
                        ElseIf TypeOf wParent.ParentInstance Is IPlate Then
                            Return Common.Enums.ObjectType.PlateInfoField
                        ElseIf TypeOf wParent.ParentInstance Is ISpecification Then
                            Return Common.Enums.ObjectType.SpecificationInfoField
                        End If
                    End If


                End If

            End If

            ' Catches every info field that the previous block could not classify, for example one
            ' whose card's parent is Nothing.
            If GetType(IInfoField).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.InfoField
            End If

            ' The remaining checks return the plain type. Because each returns at once, an object
            ' implementing both IMethod and IParameter is classed as Method, and one implementing
            ' both IParameter and IParameterGroup as Parameter.
            If GetType(IMethod).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Method
            End If

            If GetType(IParameter).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Parameter

            End If

            If GetType(IParameterGroup).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.ParameterGroup

            End If

            If GetType(IRequest).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Request

            End If

            If GetType(ISample).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Sample

            End If

            If GetType(IWorksheet).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Worksheet

            End If

            If GetType(IEquipment).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Equipment

            End If

            If GetType(ISpecification).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Specification

            End If
            If GetType(IPlate).IsAssignableFrom(wType) Then
                Return Common.Enums.ObjectType.Plate

            End If

            ' Reached for objects matching none of the checks, including info cards whose parent
            ' is missing or of an unlisted type.
            Return Common.Enums.ObjectType.Undefined
        End Function

#End Region

#Region "Method"

        Public Sub AssignMethods(aWorksheetId As Decimal, aMethods As List(Of IMethod)) Implements IAPI.AssignMethods
            Worksheet.AssignMethods(aWorksheetId, aMethods)
        End Sub

        Public Sub AssignMethod(aWorksheetId As Decimal, aRowNr As Decimal, aMethod As IMethod, Optional aFixedPosition As NullableBool = NullableBool.Nothing) Implements IAPI.AssignMethod
            Worksheet.AssignMethod(aWorksheetId, aRowNr, aMethod, aFixedPosition)
        End Sub

#End Region

#Region "Sample"

        Public Sub AssignSample(aWorksheet As IWorksheet, aRowNr As Decimal, aSampleId As Decimal) Implements IAPI.AssignSample
            Worksheet.AssignSample(aWorksheet, aRowNr, aSampleId)
        End Sub

#End Region

#Region "Entities"

        ''' <summary>
        ''' Finds the tracked EF entity for a wrapper through FindFast, using the same composite
        ''' keys as GetObjectIdsArray. The checks are independent, so a later match overwrites an
        ''' earlier one; a type matching none of them returns Nothing, which the callers then cast
        ''' or test.
        ''' </summary>
        Private Function GetEntity(aObject As ICustomizationObject) As IEntity
            Dim wType As System.Type = aObject.GetType()
            Dim wContext As RnD.Model.EF.RnDConnection = _mBusinessObjectFactory.GenericFactorySession.Context
            Dim wEntity As IEntity = Nothing

            If GetType(IDocument).IsAssignableFrom(wType) Then
                Dim wDocument As IDocument = CType(aObject, IDocument)
                ' Documents are found by ID and version together.
                wEntity = wContext.RndvDc.FindFast(wContext, wDocument.ID, wDocument.Version)
            End If

            ' The table is chosen by the card's parent type and keyed by parent id, card id and
            ' node number; a specification card also needs the parent version, matching the
            ' versioned specification key.
            If GetType(IInfoCard).IsAssignableFrom(wType) Then
                Dim wInfoCard As IInfoCard = CType(aObject, IInfoCard)
                If TypeOf wInfoCard.ParentInstance Is IRequest Then
                    wEntity = wContext.RndvRqIc.FindFast(wContext, wInfoCard.ParentId, wInfoCard.ID, wInfoCard.NodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is IWorksheet Then
                    wEntity = wContext.RndvWsIc.FindFast(wContext, wInfoCard.ParentId, wInfoCard.ID, wInfoCard.NodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is IPlate Then
                    wEntity = wContext.RndvPlIc.FindFast(wContext, wInfoCard.ParentId, wInfoCard.ID, wInfoCard.NodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is ISample Then
                    wEntity = wContext.RndvScIc.FindFast(wContext, wInfoCard.ParentId, wInfoCard.ID, wInfoCard.NodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is ISpecification Then
                    wEntity = wContext.RndvSpIc.FindFast(wContext, wInfoCard.ParentId, wInfoCard.ParentVersion, wInfoCard.ID, wInfoCard.NodeNumber)
                End If
            End If

            If GetType(IInfoField).IsAssignableFrom(wType) Then
                Dim wInfoField As IInfoField = CType(aObject, IInfoField)
                ' The field's parent is cast with CType, so a field whose ParentInstance is not an
                ' info card throws InvalidCastException here instead of returning Nothing.
                Dim wInfoCard As IInfoCard = CType(wInfoField.ParentInstance, IInfoCard)
                If TypeOf wInfoCard.ParentInstance Is IRequest Then
                    wEntity = wContext.RndvRqIi.FindFast(wContext, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.ID, wInfoField.InfoFieldNodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is IWorksheet Then
                    wEntity = wContext.RndvWsIi.FindFast(wContext, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.ID, wInfoField.InfoFieldNodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is IPlate Then
                    wEntity = wContext.RndvPlIi.FindFast(wContext, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.ID, wInfoField.InfoFieldNodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is ISample Then
                    wEntity = wContext.RndvScIi.FindFast(wContext, wInfoField.RootId, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.ID, wInfoField.InfoFieldNodeNumber)
                End If
                If TypeOf wInfoCard.ParentInstance Is ISpecification Then
                    ' For specification fields the key starts from the card's ParentId and
                    ' ParentVersion instead of the field's RootId, since specification rows need
                    ' the version as part of the key.
                    wEntity = wContext.RndvSpIi.FindFast(wContext, wInfoCard.ParentId, wInfoCard.ParentVersion, wInfoField.InfoCard, wInfoField.InfoCardNodeNumber, wInfoField.ID, wInfoField.InfoFieldNodeNumber)
                End If
            End If

            If GetType(IMethod).IsAssignableFrom(wType) Then
                Dim wMethod As IMethod = CType(aObject, IMethod)
                ' Uses the same seven-part path as the method keys in GetObjectIdsArray, passed in
                ' path order.
                wEntity = wContext.RndvScMe.FindFast(wContext, wMethod.Sample, wMethod.ParameterGroup, wMethod.ParameterGroupNode, wMethod.Parameter, wMethod.ParameterNode, wMethod.Method, wMethod.MethodNode)
            End If

            If GetType(IParameter).IsAssignableFrom(wType) Then
                Dim wParameter As IParameter = CType(aObject, IParameter)
                wEntity = wContext.RndvScPa.FindFast(wContext, wParameter.Sample, wParameter.ParameterGroup, wParameter.ParameterGroupNode, wParameter.Parameter, wParameter.ParameterNode)
            End If

            If GetType(IParameterGroup).IsAssignableFrom(wType) Then
                Dim wParameterGroup As IParameterGroup = CType(aObject, IParameterGroup)
                wEntity = wContext.RndvScPg.FindFast(wContext, wParameterGroup.Sample, wParameterGroup.ParameterGroup, wParameterGroup.ParameterGroupNode)
            End If

            If GetType(IRequest).IsAssignableFrom(wType) Then
                Dim wRequest As IRequest = CType(aObject, IRequest)
                wEntity = wContext.RndvRq.FindFast(wContext, wRequest.ID)
            End If

            If GetType(ISample).IsAssignableFrom(wType) Then
                Dim wSample As ISample = CType(aObject, ISample)
                wEntity = wContext.RndvSc.FindFast(wContext, wSample.ID)
            End If

            ' Workspaces can be resolved here, although GetObjectIdsArray and GetObjectType have
            ' no workspace branch.
            If GetType(IWorkspace).IsAssignableFrom(wType) Then
                Dim wWorkspace As IWorkspace = CType(aObject, IWorkspace)
                wEntity = wContext.RndvWp.FindFast(wContext, wWorkspace.ID)
            End If

            If GetType(ISpecification).IsAssignableFrom(wType) Then
                Dim wSpecification As ISpecification = CType(aObject, ISpecification)
                wEntity = wContext.RndvSp.FindFast(wContext, wSpecification.ID, wSpecification.Version)
            End If

            If GetType(IEquipment).IsAssignableFrom(wType) Then
                Dim wEquipment As IEquipment = CType(aObject, IEquipment)
                wEntity = wContext.RndvEq.FindFast(wContext, wEquipment.ID, wEquipment.Version)
            End If

            Return wEntity
        End Function

        ''' <summary>
        ''' Returns the wrapper's internal DTO as the type the business layer expects for it. The
        ''' checks are independent, so a later match replaces an earlier DTO; any object matching
        ''' none of them yields Nothing, which GetComments, GetHistory and AddComment pass on.
        ''' </summary>
        Private Function GetDto(aObject As ICustomizationObject) As IBaseDTO
            Dim wType As System.Type = aObject.GetType()
            Dim wDto As IBaseDTO = Nothing

            If GetType(IDocument).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of DocumentDTO)()
            End If

            ' Info card DTOs are taken only when the card's parent is a request, sample or
            ' specification; cards under any other parent leave wDto as Nothing.
            If GetType(IInfoCard).IsAssignableFrom(wType) Then
                Dim wInfoCard As IInfoCard = CType(aObject, IInfoCard)
                If TypeOf wInfoCard.ParentInstance Is IRequest Then
                    wDto = aObject.GetInternalDTO(Of InfoCardFullDTO)()
                End If
                If TypeOf wInfoCard.ParentInstance Is ISample Then
                    wDto = aObject.GetInternalDTO(Of InfoCardFullDTO)()
                End If
                If TypeOf wInfoCard.ParentInstance Is ISpecification Then
                    wDto = aObject.GetInternalDTO(Of InfoCardFullDTO)()
                End If
            End If

            If GetType(IInfoField).IsAssignableFrom(wType) Then
                ' As in GetEntity, the field's parent is cast to IInfoCard with CType and throws
                ' when it is something else.
                Dim wInfoCard As IInfoCard = CType(CType(aObject, IInfoField).ParentInstance, IInfoCard)
                If TypeOf wInfoCard.ParentInstance Is IRequest Then
                    wDto = aObject.GetInternalDTO(Of InfoFieldFullDTO)()
                End If
                If TypeOf wInfoCard.ParentInstance Is ISample Then
                    wDto = aObject.GetInternalDTO(Of InfoFieldFullDTO)()
                End If
                If TypeOf wInfoCard.ParentInstance Is ISpecification Then
                    wDto = aObject.GetInternalDTO(Of InfoFieldFullDTO)()
                End If
            End If

            If GetType(IMethod).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of MethodFullDTO)()
            End If

            If GetType(IParameter).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of ParameterFullDTO)()
            End If

            If GetType(IParameterGroup).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of ParameterGroupFullDTO)()
            End If

            If GetType(IRequest).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of RequestFullDTO)()
            End If

            If GetType(ISample).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of SampleFullDTO)()
            End If

            If GetType(ISpecification).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of SpecificationFullDTO)()
            End If

            If GetType(IEquipment).IsAssignableFrom(wType) Then
                wDto = aObject.GetInternalDTO(Of EquipmentFullDTO)()
            End If

            Return wDto
        End Function

        ''' <summary>
        ''' A Nothing entity passes through the CType as Nothing; an entity that does not implement
        ''' IEntityWithLifecycle throws InvalidCastException.
        ''' </summary>
        Private Function GetEntityWithLifeCycle(aObject As ICustomizationObjectWithLifeCycle) As IEntityWithLifecycle
            Return CType(GetEntity(aObject), IEntityWithLifecycle)
        End Function

#End Region

#Region "Event Insert"

        ''' <summary>
        ''' Takes the target object from the detail under the key ENTITY and inserts an event for
        ''' its entity into the session's event tree, storing the other details with the event.
        ''' Example: details ENTITY=sample and REASON=x produce an event on the sample's entity with
        ''' the single detail REASON=x.
        ''' </summary>
        Sub InsertEvent(aEventType As Common.Enums.EventType, aEventDetails As List(Of KeyValuePair(Of String, Object))) Implements IAPI.InsertEvent

            Dim wSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection) = _mBusinessObjectFactory.GenericFactorySession
            Dim wEventFactory = New EventFactory(wSession)

            ' The details are copied into CustomKeyValuePair objects because the event factory
            ' takes an array of that type; the caller's list itself is not changed.
            Dim wDetails As List(Of CustomKeyValuePair(Of String, Object)) = aEventDetails.Select(Function(xkvp)
                                                                                                       Return New CustomKeyValuePair(Of String, Object)(xkvp.Key, xkvp.Value)
                                                                                                   End Function).ToList()

            ' When no ENTITY key is present, FirstOrDefault returns a default pair whose Value is
            ' Nothing, so the method leaves silently; a value that is not an
            ' ICustomizationObjectWithLifeCycle makes the CType throw.
            Dim wEntityDetail As KeyValuePair(Of String, Object) = aEventDetails.FirstOrDefault(Function(i) i.Key = "ENTITY")
            Dim wEntity As ICustomizationObjectWithLifeCycle = CType(wEntityDetail.Value, ICustomizationObjectWithLifeCycle)

            If wEntity Is Nothing Then Exit Sub

            ' The ENTITY entry is removed from the copied details so the object itself is not
            ' stored as event detail; if the key appears twice, only the first entry is removed.
            wDetails.Remove(wDetails.FirstOrDefault(Function(ix) ix.Key = wEntityDetail.Key))

            Dim wEntityDTO As IEntityWithLifecycle = GetEntityWithLifeCycle(wEntity)
            ' The event is built against the entity from GetEntityWithLifeCycle, with String.Empty
            ' as the third argument to Create, and then inserted into the session's event tree.
            wSession.EventTree.Insert(
                wSession,
                wEventFactory.Create(
                    wEntityDTO,
                    aEventType,
                    String.Empty,
                    wDetails.ToArray())
                )
        End Sub


        ''' <summary>
        ''' Overload that takes the target object directly, so an ENTITY key in the details has no
        ''' special meaning here; a Nothing object means no event is inserted and no error is
        ''' raised.
        ''' </summary>
        Sub InsertEvent(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventType As Common.Enums.EventType, aEventDetails As List(Of KeyValuePair(Of String, Object))) Implements IAPI.InsertEvent

            Dim wSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection) = _mBusinessObjectFactory.GenericFactorySession
            Dim wEventFactory = New EventFactory(wSession)

            Dim wDetails As List(Of CustomKeyValuePair(Of String, Object)) = aEventDetails.Select(Function(xkvp)
                                                                                                       Return New CustomKeyValuePair(Of String, Object)(xkvp.Key, xkvp.Value)
                                                                                                   End Function).ToList()

            If aCustomizationObject IsNot Nothing Then
                Dim wEntityDTO As IEntityWithLifecycle = GetEntityWithLifeCycle(aCustomizationObject)
                wSession.EventTree.Insert(
                    wSession,
                    wEventFactory.Create(
                        wEntityDTO,
                        aEventType,
                        String.Empty,
                        wDetails.ToArray())
                    )
            End If
        End Sub
        ''' <summary>
        ''' Creates a timed event for the object and schedules a task for the execution time. The
        ''' details are converted only after EXECUTE_AT has been ensured, so the stored event always
        ''' carries an execution time.
        ''' </summary>
        Sub InsertTimedEvent(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventType As Common.Enums.EventType, aDateTime As Nullable(Of DateTimeOffset), aEventDetails As List(Of KeyValuePair(Of String, Object))) Implements IAPI.InsertTimedEvent

            Dim wSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection) = _mBusinessObjectFactory.GenericFactorySession
            Dim wEventFactory = New EventFactory(wSession)
            ' A missing time defaults to one minute after the current client time-zone time, so a
            ' call at 10:00 with no date schedules for 10:01.
            aDateTime = If(aDateTime.HasValue, aDateTime.Value, TimeZone.ClientTimeZoneNow().AddMinutes(1))
            ' The EXECUTE_AT entry is added to the caller's own list, which is therefore changed
            ' by this call; a caller-supplied EXECUTE_AT is kept as it is, while the scheduler
            ' below still uses aDateTime.
            If Not aEventDetails.Any(Function(ix) ix.Key = "EXECUTE_AT") Then
                aEventDetails.Add(New KeyValuePair(Of String, Object)("EXECUTE_AT", aDateTime))
            End If
            Dim wDetails = aEventDetails.Select(Function(xkvp)
                                                    Return New CustomKeyValuePair(Of String, Object)(xkvp.Key, xkvp.Value)
                                                End Function).ToList()

            If aCustomizationObject IsNot Nothing Then
                Dim wEntityDTO As IEntityWithLifecycle = GetEntityWithLifeCycle(aCustomizationObject)
                ' The created event is cast to the RndvEvTimed entity type, and the cast throws if
                ' the factory returns another type; Add marks it as added in the EF context, so it
                ' is written when that context saves.
                Dim wEV_TIMED = CType(wEventFactory.Create(
                        wEntityDTO,
                        aEventType,
                        String.Empty,
                        wDetails.ToArray()), RnD.Model.EF.RndvEvTimed)
                wSession.Context.RndvEvTimed.Add(wEV_TIMED)
                Dim wTask As New RnD.BusinessLayer.EF.TaskScheduler.TaskScheduler(wSession)
                ' The task is scheduled for aDateTime, which at this point always has a value
                ' because of the defaulting step above.
                wTask.SetTask(aDateTime.Value)
            End If
        End Sub

        ''' <summary>
        ''' Lets callers build the detail pairs that the InsertEvent and InsertTimedEvent overloads
        ''' take.
        ''' </summary>
        Function CreateEventDetail(aKey As String, aValue As Object) As System.Collections.Generic.KeyValuePair(Of String, Object) Implements IAPI.CreateEventDetail
            Return New KeyValuePair(Of String, Object)(aKey, aValue)
        End Function

#End Region

        ''' <summary>
        ''' Sets WHAT on the tracked entity only; nothing is saved here. When no entity is found, or
        ''' it does not implement IAuditable, the call does nothing.
        ''' </summary>
        Sub SetWhat(aCustomizationObject As ICustomizationObjectWithLifeCycle, aWhat As String) Implements IAPI.SetWhat
            Dim wEntity = TryCast(GetEntity(aCustomizationObject), IAuditable)
            If wEntity IsNot Nothing Then
                wEntity.WHAT = aWhat
            End If
        End Sub

#Region "AccessRight"

        Sub CreateAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight)) Implements IAPI.CreateAccessRight
            ' The entity is cast with CType, so a wrapper whose entity lacks access rights throws
            ' InvalidCastException before any DTO is converted.
            Dim wEntity = CType(GetEntity(aCustomizationObject), IEntityWithAccessRights)
            ' Each access right is converted to its full DTO, and the whole set goes to the
            ' manager in a single call.
            Dim wAccessRightDTOs = aAccessRights.Select(Function(s) s.GetInternalDTO(Of AccessRightDTO)).ToList


            AccessRightManager.CreateAccessRights(wEntity, wAccessRightDTOs)

        End Sub

        Sub UpdateAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight)) Implements IAPI.UpdateAccessRight
            ' Same conversion as CreateAccessRight; which rights are changed is decided by
            ' UpdateAccessRights from these full DTOs.
            Dim wEntity = CType(GetEntity(aCustomizationObject), IEntityWithAccessRights)
            Dim wAccessRightDTOs = aAccessRights.Select(Function(s) s.GetInternalDTO(Of AccessRightDTO)).ToList


            AccessRightManager.UpdateAccessRights(wEntity, wAccessRightDTOs)

        End Sub

        Sub DeleteAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight)) Implements IAPI.DeleteAccessRight
            Dim wEntity = CType(GetEntity(aCustomizationObject), IEntityWithAccessRights)
            ' Only the key fields are sent. An empty or non-numeric id becomes 0, and numbers are
            ' converted with InvariantCulture so the result does not depend on the current locale.
            ' Example: UserProfileId "12" and UserId "" give a key of profile 12 and user 0.
            Dim wAccessRightDTOs = aAccessRights.Select(Function(s) New AccessRightKeyDTO With {
                                                            .UserProfileId = If(String.IsNullOrEmpty(s.UserProfileId) OrElse Not IsNumeric(s.UserProfileId), 0, Convert.ToDecimal(s.UserProfileId, CultureInfo.InvariantCulture)),
                                                            .UserId = If(String.IsNullOrEmpty(s.UserId) OrElse Not IsNumeric(s.UserId), 0, Convert.ToDecimal(s.UserId, CultureInfo.InvariantCulture))
                                                        }
                                                        ).ToList

            ' False is passed as RemoveAccessRights' third argument.
            AccessRightManager.RemoveAccessRights(wEntity, wAccessRightDTOs, False)

        End Sub

#End Region
        ''' <summary>
        ''' Saves one method cell by finding its method under the sample's parameter group and
        ''' parameter, then replacing that cell in both the method's initial and current DTO at the
        ''' same position before sending a one-method update.
        ''' </summary>
        Friend Sub SaveMethodCell(aCell As IMethodCell)
            ' Each Single throws InvalidOperationException if no match, or more than one match,
            ' exists at that level, so the cell's group, parameter and method identifiers and node
            ' numbers must all point to exactly one element.
            Dim wMethod = Sample.GetSample(aCell.Sample.Value).ParameterGroups.Single(
                Function(ix) ix.ParameterGroup.Value = aCell.ParameterGroup.Value AndAlso
                ix.ParameterGroupNode.Value = aCell.ParameterGroupNode.Value).Parameters.Single(
                Function(ix) ix.Parameter.Value = aCell.Parameter.Value AndAlso
                ix.ParameterNode.Value = aCell.ParameterNode.Value).Methods.Single(
                Function(ix) ix.Method.Value = aCell.Method.Value AndAlso
                ix.MethodNode.Value = aCell.MethodNode.Value)
            Dim wCells = wMethod.MethodCells
            Dim wWrkMeDto = wMethod.GetInternalDTO(Of MethodFullDTO)
            Dim wOrgMeDTO = wMethod.GetInitialInternalDTO(Of MethodFullDTO)

            Dim wOrgCells = wOrgMeDTO.MethodCells.ToList()
            ' The cell is matched by CellId and CellNode; First throws if the method's initial
            ' cell list has no such cell.
            Dim wOrgCell = wOrgCells.First(Function(ix) ix.CellId.Value = aCell.Cell.Value AndAlso
                                                   ix.CellNode.Value = aCell.CellNode.Value)
            ' The index is taken before removal so the new DTO goes back into the same slot.
            ' Example: cells A, B, C with B saved gives A, B', C, so the cell order seen by the
            ' update does not change.
            Dim wOrgCellIndex = wOrgCells.IndexOf(wOrgCell)
            wOrgCells.Remove(wOrgCell)
            ' The cell's own initial DTO goes into the original list, and its current DTO into the
            ' working list below, so the update compares the cell's before and after states.
            Dim wNewCellDTO = aCell.GetInitialInternalDTO(Of MethodCellHeaderDTO)
            wOrgCells.Insert(wOrgCellIndex, wNewCellDTO)


            ' The rebuilt list is assigned back because the edits above were made on a copy
            ' produced by ToList.
            wOrgMeDTO.MethodCells = wOrgCells


            Dim wWrkCells = wWrkMeDto.MethodCells.ToList()
            Dim wWrkCell = wWrkCells.First(Function(jx) jx.CellId.Value = aCell.Cell.Value AndAlso
                                                   jx.CellNode.Value = aCell.CellNode.Value)

            Dim wWrkCellIndex = wWrkCells.IndexOf(wWrkCell)
            wWrkCells.Remove(wWrkCell)
            Dim wNewCellFromDTO = aCell.GetInternalDTO(Of MethodCellHeaderDTO)
            wWrkCells.Insert(wWrkCellIndex, wNewCellFromDTO)

            wWrkMeDto.MethodCells = wWrkCells

            Dim wMeList As New List(Of MethodFullDTO)
            wMeList.Add(wWrkMeDto)

            Dim wOldMeList As New List(Of MethodFullDTO)
            wOldMeList.Add(wOrgMeDTO)

            ' The working and original methods sit at the same position in the two lists, which is
            ' how the update pairs them.
            _mBusinessObjectFactory.SampleParameterMethods.Update(wMeList, wOldMeList)

        End Sub

        ''' <summary>
        ''' Stores a result by saving the whole parameter through SaveParameter.
        ''' </summary>
        Public Sub SaveResult(aParameter As IParameter) Implements IAPI.SaveResult
            SaveParameter(aParameter)
        End Sub

#Region "CustomFunctions"
        ''' <summary>
        ''' The resolver is created on first use from the GenericFactorySession; the type argument
        ''' fixes the interface the resolved function is returned as.
        ''' </summary>
        Public Function GetFunction(Of T As RnD.Common.CustomFunctions.IBaseCustomFunction)(aFunctionIdentifier As String) As T Implements IAPI.GetFunction
            Return CustomFunctionResolver.GetCustomFunction(Of T)(aFunctionIdentifier)
        End Function
#End Region

#Region "Comment"
        Public Function GetComments(aCustomizationObject As ICustomizationObject) As List(Of IAuditEntry) Implements IAPI.GetComments
            ' Comments are read for the DTO returned by GetDto, and each HistoryDTO is then
            ' wrapped as an IAuditEntry with the customization object as its parent.
            Dim wCommentDTOs As List(Of HistoryDTO) = BusinessObjectFactory.Comment.GetHeaders(GetDto(aCustomizationObject)).ToList()
            Dim wResult As New List(Of IAuditEntry)
            For Each wDTO As HistoryDTO In wCommentDTOs
                wResult.Add(BusinessLayerAPI.GetInstance(Of IAuditEntry)(wDTO, aCustomizationObject))
            Next
            Return wResult
        End Function

        Public Function GetHistory(aCustomizationObject As ICustomizationObject) As List(Of IAuditEntry) Implements IAPI.GetHistory
            ' History is read through the tracked entity reached from the DTO, as IAuditable; the
            ' two -1 arguments are passed to GetHistory as given.
            Dim wAudit As IAuditable = GetDto(aCustomizationObject).GetEntity(Of IAuditable)(_mBusinessObjectFactory.GenericFactorySession)

            Dim wHistoryDTOs As List(Of HistoryDTO) = BusinessObjectFactory.History.GetHistory(wAudit, -1, -1).ToList()
            Dim wResult As New List(Of IAuditEntry)
            For Each wDTO As HistoryDTO In wHistoryDTOs
                wResult.Add(BusinessLayerAPI.GetInstance(Of IAuditEntry)(wDTO, aCustomizationObject))
            Next
            Return wResult
        End Function

        Public Function AddComment(aCustomizationObject As ICustomizationObject, aComment As String) As IAuditEntry Implements IAPI.AddComment
            ' TryCast hands Nothing to Comment.Add when the DTO does not implement
            ' IDTOWithLifecycle; the returned HistoryDTO is wrapped like the entries in
            ' GetComments.
            Dim wComment As HistoryDTO = BusinessObjectFactory.Comment.Add(TryCast(GetDto(aCustomizationObject), BusinessLayer.Interfaces.Model.Interfaces.IDTOWithLifecycle), aComment)
            Return BusinessLayerAPI.GetInstance(Of IAuditEntry)(wComment, aCustomizationObject)
        End Function
#End Region

        ''' <summary>
        ''' Builds an unsaved access right for a user profile, with aTarget as its parent. The
        ''' access type is stored as the enum's description text rather than its numeric value.
        ''' </summary>
        Public Function GetAccesRightInstance(aUserProfileId As Decimal, aAccessType As Common.Enums.AccessRight, aTarget As ICustomizationObject) As IAccessRight Implements IAPI.GetAccesRightInstance
            If aAccessType = Common.Enums.AccessRight.NoAccess Then Throw New BusinessException(INVALID_UP_ACCESS_TYPE_MSG)

            Dim wDto As New AccessRightDTO With {.UserProfileId = aUserProfileId,
                .AccessType = aAccessType.GetDescription}
            Return BusinessLayerAPI.GetInstance(Of IAccessRight)(wDto, aTarget)
        End Function

        ''' <summary>
        ''' Same check and conversion as the id overload, but copies the profile's description and
        ''' leaves the parent as Nothing.
        ''' </summary>
        Public Function GetAccesRightInstance(aUserProfile As IUserProfile, aAccessType As Common.Enums.AccessRight) As IAccessRight Implements IAPI.GetAccesRightInstance
            If aAccessType = Common.Enums.AccessRight.NoAccess Then Throw New BusinessException(INVALID_UP_ACCESS_TYPE_MSG)

            Dim wDto As New AccessRightDTO With {.UserProfileId = aUserProfile.UserProfileId,
                                                .UserProfileDescription = aUserProfile.Description,
                                                .AccessType = aAccessType.GetDescription}
            Return BusinessLayerAPI.GetInstance(Of IAccessRight)(wDto, Nothing)
        End Function

        ''' <summary>
        ''' User-based rights skip the NoAccess check, so this is the only overload that can build a
        ''' NoAccess right. A user without a contact gets Nothing for full name and email.
        ''' </summary>
        Public Function GetAccesRightInstance(aUser As Model.IUser, aAccessType As Common.Enums.AccessRight) As IAccessRight Implements IAPI.GetAccesRightInstance
            Dim wDto As New AccessRightDTO With {.UserId = aUser.ID,
                .UserName = aUser.UserName,
                .UserFullName = If(aUser.Contact IsNot Nothing, aUser.Contact.FullName, Nothing),
                .UserEmail = If(aUser.Contact IsNot Nothing, aUser.Contact.PrimaryEmail, Nothing),
                .AccessType = aAccessType.GetDescription}


            Return BusinessLayerAPI.GetInstance(Of IAccessRight)(wDto, Nothing)
        End Function

        ''' <summary>
        ''' The child-element generator is used for sample children and the unique-code generator
        ''' otherwise, with the reference date, object id and object type passed through; the object
        ''' type defaults to "rq".
        ''' </summary>
        Public Function GenerateCodeMask(aUniqueCodeMask As String, aReferenceDate As Nullable(Of DateTimeOffset), Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq", Optional aIsSampleChild As Boolean = False) As String Implements IAPI.GenerateCodeMask
            Dim wCodeMask As String
            If aIsSampleChild Then
                wCodeMask = BusinessObjectFactory.SampleChildElementCodeGenerator.Generate(aUniqueCodeMask, aReferenceDate, aObjectId, aObjectType)
            Else
                wCodeMask = BusinessObjectFactory.UniqueCodeGenerator.Generate(aUniqueCodeMask, aReferenceDate, aObjectId, aObjectType)
            End If
            Return wCodeMask

        End Function

        ''' <summary>
        ''' Mirrors GenerateCodeMask but calls Evaluate on the same two generators, and here the
        ''' reference date is required rather than nullable.
        ''' </summary>
        Public Function EvaluateCodeMask(aValue As String, aReferenceDate As DateTimeOffset, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq", Optional aIsSampleChild As Boolean = False) As String Implements IAPI.EvaluateCodeMask
            Dim wCodeMask As String
            If aIsSampleChild Then
                wCodeMask = BusinessObjectFactory.SampleChildElementCodeGenerator.Evaluate(aValue, aReferenceDate, aObjectId, aObjectType)
            Else
                wCodeMask = BusinessObjectFactory.UniqueCodeGenerator.Evaluate(aValue, aReferenceDate, aObjectId, aObjectType)
            End If
            Return wCodeMask
        End Function

        ''' <summary>
        ''' The day, week, month and year counters all come from the factory's calendar member for
        ''' the given reference date; no calculation happens here.
        ''' </summary>
        Public Function GetDayCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetDayCounter
            Return BusinessObjectFactory.UnilabCalendar.GetDayCounter(aReferenceDate)
        End Function

        Public Function GetWeekCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetWeekCounter
            Return BusinessObjectFactory.UnilabCalendar.GetWeekCounter(aReferenceDate)
        End Function

        Public Function GetMonthCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetMonthCounter
            Return BusinessObjectFactory.UnilabCalendar.GetMonthCounter(aReferenceDate)
        End Function

        Public Function GetYearCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetYearCounter
            Return BusinessObjectFactory.UnilabCalendar.GetYearCounter(aReferenceDate)
        End Function
        ''' <summary>
        ''' Builds the customization session once, from the logged-in user's header and, when the
        ''' session runs a task, that task's definition; the cached value is returned on later
        ''' reads, even after SetSession.
        ''' </summary>
        Public ReadOnly Property CustomizationSession As ICustomizationSession Implements IAPI.CustomizationSession
            Get
                If mCustomizationSession Is Nothing Then
                    Dim wUserDTO As UserFullDTO = BusinessObjectFactory.User.GetHeader(BusinessObjectFactory.GenericFactorySession.User.UserId)
                    Dim wUser As IUser = New User(wUserDTO, Me)
                    If BusinessObjectFactory.GenericFactorySession.Task IsNot Nothing Then
                        Dim wTaskid As String = BusinessObjectFactory.GenericFactorySession.Task.Task
                        Dim wTaskType As String = BusinessObjectFactory.GenericFactorySession.Task.TaskType
                        ' A task definition is loaded only when both the task id and the task type
                        ' are non-empty; otherwise the check below creates a session with Nothing
                        ' as its task.
                        If Not String.IsNullOrEmpty(wTaskid) AndAlso Not String.IsNullOrEmpty(wTaskType) Then
                            ' The task id is stored as a string and converted with ParseToInt
                            ' before the header lookup.
                            Dim wTaskDefDto = BusinessObjectFactory.TaskDefinition.GetHeader(wTaskType, wTaskid.ParseToInt)
                            Dim wStartedTask = New TaskDefinition(wTaskDefDto, Me)
                            mCustomizationSession = New CustomizationSession(wUser, wStartedTask, BusinessObjectFactory)
                        End If

                    End If
                    If mCustomizationSession Is Nothing Then
                        mCustomizationSession = New CustomizationSession(wUser, Nothing, BusinessObjectFactory)
                    End If


                End If
                Return mCustomizationSession
            End Get
        End Property

#Region "Save Instances"

        ''' <summary>
        ''' Contacts are updated from the current DTO alone; no initial DTO is passed. The CType
        ''' throws InvalidCastException for any IContact that is not the Contact class.
        ''' </summary>
        Public Sub SaveContact(ByVal aContact As IContact)
            Dim wContact = CType(aContact, Contact)
            Dim wDTO As ContactFullDTO = aContact.GetInternalDTO(Of ContactFullDTO)
            BusinessObjectFactory.Contact.UpdateContact(wDTO)
            wContact.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Follows the shared save sequence: the initial and current DTOs go to UpdateWorksheet,
        ''' and the wrapper copy is refreshed only after that call succeeds.
        ''' </summary>
        Public Sub SaveWorksheet(ByVal aWorksheet As IWorksheet)
            Dim wWorksheet = CType(aWorksheet, Worksheet)
            Dim wOldDTO As WorksheetFullDTO = aWorksheet.GetInitialInternalDTO(Of WorksheetFullDTO)()
            Dim wDTO As WorksheetFullDTO = aWorksheet.GetInternalDTO(Of WorksheetFullDTO)()
            BusinessObjectFactory.Worksheet.UpdateWorksheet(wDTO, wOldDTO)
            wWorksheet.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Sample types and request types use the same sequence; a request type is saved through
        ''' the request-template update.
        ''' </summary>
        Public Sub SaveSampleType(ByVal aSampleType As ISampleType)
            Dim wSampleType = CType(aSampleType, SampleType)
            Dim wOldDTO = aSampleType.GetInitialInternalDTO(Of SampleTypeFullDTO)()
            Dim wDTO = aSampleType.GetInternalDTO(Of SampleTypeFullDTO)()
            BusinessObjectFactory.SampleType.UpdateSampleType(wDTO, wOldDTO)
            wSampleType.UpdateCopy(wDTO)
        End Sub

        Public Sub SaveRequestType(ByVal aRequestType As IRequestType)
            Dim wRequestType = CType(aRequestType, RequestType)
            Dim wOldDTO = aRequestType.GetInitialInternalDTO(Of RequestTemplateFullDTO)()
            Dim wDTO = aRequestType.GetInternalDTO(Of RequestTemplateFullDTO)()
            BusinessObjectFactory.RequestTemplate.UpdateRequestTemplate(wDTO, wOldDTO)
            wRequestType.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Both DTOs are given empty Parameters lists, so the update receives only group-level data
        ''' and no child parameters; parameters have their own save.
        ''' </summary>
        Public Sub SaveParameterGroup(ByVal aParameterGroup As IParameterGroup)
            Dim wParameterGroup = CType(aParameterGroup, ParameterGroup)
            Dim wDTO As ParameterGroupFullDTO = aParameterGroup.GetInternalDTO(Of ParameterGroupFullDTO)()
            Dim wOldDTO As ParameterGroupFullDTO = aParameterGroup.GetInitialInternalDTO(Of ParameterGroupFullDTO)()
            wDTO.Parameters = New List(Of ParameterFullDTO)
            wOldDTO.Parameters = New List(Of ParameterFullDTO)
            Dim wDTOs As New List(Of ParameterGroupFullDTO)
            wDTOs.Add(wDTO)
            Dim wOldDTOs As New List(Of ParameterGroupFullDTO)
            wOldDTOs.Add(wOldDTO)

            ' The group update takes lists, so the single group is wrapped in one-element lists
            ' whose positions pair the new and old DTOs.
            _mBusinessObjectFactory.SampleParameterGroups.Update(wDTOs, wOldDTOs)
            wParameterGroup.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Methods are emptied on both DTOs for the same reason as in SaveParameterGroup: only the
        ''' parameter's own fields reach the update.
        ''' </summary>
        Public Sub SaveParameter(ByVal aParameter As IParameter)
            Dim wParameter = CType(aParameter, Parameter)
            Dim wDTO As ParameterFullDTO = aParameter.GetInternalDTO(Of ParameterFullDTO)()
            Dim wOldDTO As ParameterFullDTO = aParameter.GetInitialInternalDTO(Of ParameterFullDTO)()
            wDTO.Methods = New List(Of MethodFullDTO)
            wOldDTO.Methods = New List(Of MethodFullDTO)
            Dim wDTOs As New List(Of ParameterFullDTO)
            wDTOs.Add(wDTO)
            Dim wOldDTOs As New List(Of ParameterFullDTO)
            wOldDTOs.Add(wOldDTO)

            _mBusinessObjectFactory.SampleParameters.Update(wDTOs, wOldDTOs)
            wParameter.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Method cells are emptied on both DTOs here; a single cell is saved through
        ''' SaveMethodCell instead.
        ''' </summary>
        Public Sub SaveMethod(ByVal aMethod As IMethod)
            Dim wMethod = CType(aMethod, Method)
            Dim wDTO As MethodFullDTO = aMethod.GetInternalDTO(Of MethodFullDTO)()
            Dim wOldDTO As MethodFullDTO = aMethod.GetInitialInternalDTO(Of MethodFullDTO)()
            wDTO.MethodCells = New List(Of MethodCellHeaderDTO)
            wOldDTO.MethodCells = New List(Of MethodCellHeaderDTO)
            Dim wDTOs As New List(Of MethodFullDTO)
            wDTOs.Add(wDTO)
            Dim wOldDTOs As New List(Of MethodFullDTO)
            wOldDTOs.Add(wOldDTO)

            _mBusinessObjectFactory.SampleParameterMethods.Update(wDTOs, wOldDTOs)
            wMethod.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Spec sets go through AddOrUpdate rather than an update, so a spec set without an
        ''' existing row is passed to the same call as one that has one.
        ''' </summary>
        Public Sub SaveSpecSets(ByVal aSpecSet As ISpecSet)
            Dim wSpecSet = CType(aSpecSet, SpecSet)
            Dim wDTO As SpecSetDTO = wSpecSet.GetInternalDTO(Of SpecSetDTO)()
            Dim wOldDTO As SpecSetDTO = wSpecSet.GetInitialInternalDTO(Of SpecSetDTO)()
            Dim wDTOs As New List(Of SpecSetDTO)
            wDTOs.Add(wDTO)
            Dim wOldDTOs As New List(Of SpecSetDTO)
            wOldDTOs.Add(wOldDTO)

            _mBusinessObjectFactory.SampleParametersSpecs.AddOrUpdate(wDTOs, wOldDTOs)
            wSpecSet.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Saves an info card through its parent's info-card service, chosen by the parent type.
        ''' Request, sample and specification branches send only this card, while worksheet and
        ''' plate branches send every card of the parent. A parent of any other type saves nothing
        ''' and raises no error.
        ''' </summary>
        Public Sub SaveInfoCard(ByVal aInfoCard As IInfoCard)
            Dim wParent = aInfoCard.ParentInstance
            If TypeOf wParent Is IRequest Then
                ' DirectCast to the concrete Request class throws InvalidCastException for any
                ' other IRequest implementation; the sample and specification branches do the same
                ' with their own classes.
                Dim wRequest = DirectCast(wParent, Request)
                Dim wRequestDto As RequestFullDTO = aInfoCard.ParentInstance.GetInternalDTO(Of RequestFullDTO)
                Dim wInfoCard As InfoCard(Of RnD.Model.EF.RndvRqIc, RnD.Model.EF.RndvRqIcAu, RnD.Model.EF.RndvRqIi) = CType(aInfoCard, InfoCard(Of RnD.Model.EF.RndvRqIc, RnD.Model.EF.RndvRqIcAu, RnD.Model.EF.RndvRqIi))
                Dim wIcs As New List(Of InfoCardFullDTO)
                Dim wOldIcs As New List(Of InfoCardFullDTO)
                wIcs.Add(wInfoCard.InternalDTO)
                wOldIcs.Add(wInfoCard.InitialInternalDTO)
                ' The request's current InternalDTO is passed as the fourth argument; the parent
                ' copy is refreshed before the card copy.
                _mBusinessObjectFactory.RequestInfoCards.UpdateInfoCards(wIcs, wOldIcs, wRequestDto.ID, wRequest.InternalDTO)
                wRequest.UpdateCopy(wRequestDto)
                wInfoCard.UpdateCopy(wInfoCard.InternalDTO)
            ElseIf TypeOf wParent Is IWorksheet Then
                Dim wWorksheet = DirectCast(wParent, Worksheet)
                Dim wInfoCard = CType(aInfoCard, BaseCustomisationObject(Of InfoCardFullDTO))
                Dim wOldWsDto = aInfoCard.ParentInstance.GetInitialInternalDTO(Of WorksheetFullDTO)
                Dim wWsDto = aInfoCard.ParentInstance.GetInternalDTO(Of WorksheetFullDTO)

                ' The worksheet branch sends the full current and initial card lists of the
                ' worksheet DTOs, and its fourth argument is the worksheet's initial DTO.
                _mBusinessObjectFactory.WorksheetInfoCards.UpdateInfoCards(wWsDto.InfoCards.ToList, wOldWsDto.InfoCards.ToList, wWsDto.ID, wWorksheet.InitialInternalDTO)

                wWorksheet.UpdateCopy(wWsDto)
                wInfoCard.UpdateCopy(wInfoCard.InternalDTO)
            ElseIf TypeOf wParent Is IPlate Then
                Dim wPlate = DirectCast(wParent, Plate)
                Dim wInfoCard = CType(aInfoCard, BaseCustomisationObject(Of InfoCardFullDTO))
                Dim wOldPlateDto = aInfoCard.ParentInstance.GetInitialInternalDTO(Of PlateFullDTO)
                Dim wPlateDto = aInfoCard.ParentInstance.GetInternalDTO(Of PlateFullDTO)

                ' Same as the worksheet branch, with the plate's card lists and the plate's
                ' initial DTO.
                _mBusinessObjectFactory.PlateInfoCards.UpdateInfoCards(wPlateDto.InfoCards.ToList, wOldPlateDto.InfoCards.ToList, wPlateDto.ID, wPlate.InitialInternalDTO)

                wPlate.UpdateCopy(wPlateDto)
                wInfoCard.UpdateCopy(wInfoCard.InternalDTO)
            ElseIf TypeOf wParent Is ISample Then
                Dim wSample = DirectCast(wParent, Sample)
                Dim wSampleDto As SampleFullDTO = aInfoCard.ParentInstance.GetInternalDTO(Of SampleFullDTO)
                Dim wInfoCard As InfoCard(Of RnD.Model.EF.RndvScIc, RnD.Model.EF.RndvScIcAu, RnD.Model.EF.RndvScIi) = CType(aInfoCard, InfoCard(Of RnD.Model.EF.RndvScIc, RnD.Model.EF.RndvScIcAu, RnD.Model.EF.RndvScIi))
                Dim wIcs As New List(Of InfoCardFullDTO)
                Dim wOldIcs As New List(Of InfoCardFullDTO)
                wIcs.Add(wInfoCard.InternalDTO)
                wOldIcs.Add(wInfoCard.InitialInternalDTO)
                _mBusinessObjectFactory.SampleInfoCards.UpdateInfoCards(wIcs, wOldIcs, wSampleDto.ID, wSample.InternalDTO)
                wSample.UpdateCopy(wSampleDto)
                wInfoCard.UpdateCopy(wInfoCard.InternalDTO)
            ElseIf TypeOf wParent Is ISpecification Then
                Dim wSpecification = DirectCast(wParent, Specification)
                Dim wSpecificationDto As SpecificationFullDTO = aInfoCard.ParentInstance.GetInternalDTO(Of SpecificationFullDTO)
                Dim wInfoCard As InfoCard(Of RnD.Model.EF.RndvSpIc, RnD.Model.EF.RndvSpIcAu, RnD.Model.EF.RndvSpIi) = CType(aInfoCard, InfoCard(Of RnD.Model.EF.RndvSpIc, RnD.Model.EF.RndvSpIcAu, RnD.Model.EF.RndvSpIi))
                Dim wIcs As New List(Of InfoCardFullDTO)
                Dim wOldIcs As New List(Of InfoCardFullDTO)
                wIcs.Add(wInfoCard.InternalDTO)
                wOldIcs.Add(wInfoCard.InitialInternalDTO)
                ' Specification cards are saved through the nested Belmebex factory rather than a
                ' top-level member.
                _mBusinessObjectFactory.Belmebex.SpecificationInfoCards.UpdateInfoCards(wIcs, wOldIcs, wSpecificationDto.ID, wSpecification.InternalDTO)
                wSpecification.UpdateCopy(wSpecificationDto)
                wInfoCard.UpdateCopy(wInfoCard.InternalDTO)
            End If


        End Sub

        ''' <summary>
        ''' Saves a field by saving the info card that contains it, then refreshes the field's own
        ''' copy.
        ''' </summary>
        Friend Sub SaveInfoField(ByVal aInfoField As IInfoField)
            Dim wInfoField = CType(aInfoField, BaseCustomisationObject(Of InfoFieldFullDTO))
            Dim wParentIC As IInfoCard = Nothing
            If TypeOf aInfoField.ParentInstance Is RnD.Model.BaseTypes.IHasInfoCards Then
                ' When the parent holds info cards itself, the card is picked by id and node
                ' number; Single throws when no card, or more than one, matches.
                wParentIC = CType(aInfoField.ParentInstance, RnD.Model.BaseTypes.IHasInfoCards).InfoCards.Single(Function(x) x.ID.Value = aInfoField.InfoCard.Value AndAlso x.NodeNumber.Value = aInfoField.InfoCardNodeNumber.Value)
            ElseIf TypeOf aInfoField.ParentInstance Is IInfoCard Then
                ' When the parent is an info card, the lookup goes one level up to that card's
                ' parent, so the card passed on is the instance held in the parent's list.
                wParentIC = CType(CType(aInfoField.ParentInstance, IInfoCard).ParentInstance, RnD.Model.BaseTypes.IHasInfoCards).InfoCards.Single(Function(x) x.ID.Value = aInfoField.InfoCard.Value AndAlso x.NodeNumber.Value = aInfoField.InfoCardNodeNumber.Value)
            End If
            ' When the parent is neither kind, wParentIC is still Nothing when it is handed to
            ' SaveInfoCard.
            SaveInfoCard(wParentIC)
            wInfoField.UpdateCopy(wInfoField.InternalDTO)

        End Sub

        ''' <summary>
        ''' The definition saves below, for info fields, info profiles, methods, parameters,
        ''' parameter profiles and attributes, use the shared sequence with their own factory
        ''' members.
        ''' </summary>
        Friend Sub SaveInfoFieldDefinition(ByVal aInfoFieldDefinition As IInfoFieldDefinition)
            Dim wInfoFieldDefinition = CType(aInfoFieldDefinition, InfoFieldDefinition)
            Dim wOldDTO As InfoFieldFullDTO = aInfoFieldDefinition.GetInitialInternalDTO(Of InfoFieldFullDTO)()
            Dim wDTO As InfoFieldFullDTO = aInfoFieldDefinition.GetInternalDTO(Of InfoFieldFullDTO)()
            BusinessObjectFactory.InfoFieldDefinition.UpdateInfoField(wDTO, wOldDTO)
            wInfoFieldDefinition.UpdateCopy(wDTO)
        End Sub

        Friend Sub SaveInfoProfile(ByVal aInfoProfile As IInfoProfile)
            Dim wInfoProfile = CType(aInfoProfile, InfoProfile)
            Dim wOldDTO As BusinessLayer.Interfaces.InfoProfileFullDTO = aInfoProfile.GetInitialInternalDTO(Of BusinessLayer.Interfaces.InfoProfileFullDTO)()
            Dim wDTO As BusinessLayer.Interfaces.InfoProfileFullDTO = aInfoProfile.GetInternalDTO(Of BusinessLayer.Interfaces.InfoProfileFullDTO)()
            BusinessObjectFactory.InfoProfile.UpdateInfoProfile(wDTO, wOldDTO)
            wInfoProfile.UpdateCopy(wDTO)

        End Sub

        Friend Sub SaveMethodDefinition(ByVal aMethodDefinition As IMethodDefinition)
            Dim wMethodDefinition = CType(aMethodDefinition, MethodDefinition)
            Dim wOldDTO = aMethodDefinition.GetInitialInternalDTO(Of MethodDefinitionFullDTO)()
            Dim wDTO = aMethodDefinition.GetInternalDTO(Of MethodDefinitionFullDTO)()
            BusinessObjectFactory.MethodDefinition.UpdateMethodDefinition(wDTO, wOldDTO)
            wMethodDefinition.UpdateCopy(wDTO)
        End Sub

        Friend Sub SaveParameterDefinition(ByVal aParameterDefinition As IParameterDefinition)
            Dim wParameterDefinition = CType(aParameterDefinition, ParameterDefinition)
            Dim wOldDTO = aParameterDefinition.GetInitialInternalDTO(Of ParameterDefinitionFullDTO)()
            Dim wDTO = aParameterDefinition.GetInternalDTO(Of ParameterDefinitionFullDTO)()
            BusinessObjectFactory.ParameterDefinition.UpdateParameterDefinition(wDTO, wOldDTO)
            wParameterDefinition.UpdateCopy(wDTO)
        End Sub

        Friend Sub SaveParameterProfile(ByVal aParameterProfile As IParameterProfile)
            Dim wParameterProfile = CType(aParameterProfile, ParameterProfile)
            Dim wOldDTO As ParameterProfileFullDTO = aParameterProfile.GetInitialInternalDTO(Of ParameterProfileFullDTO)()
            Dim wDTO As ParameterProfileFullDTO = aParameterProfile.GetInternalDTO(Of ParameterProfileFullDTO)()
            BusinessObjectFactory.ParameterProfiles.UpdateParameterProfile(wDTO, wOldDTO)
            wParameterProfile.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' Attribute definitions are saved through Attribute.UpdateAttribute with AttributeDTO
        ''' pairs, the same DTO type GetAttribute returns.
        ''' </summary>
        Friend Sub SaveAttributeDefinition(ByVal aAttributeDefinition As IAttributeDefinition)
            Dim wAttributeDefinition = CType(aAttributeDefinition, Attributedefinition)
            Dim wOldDTO As AttributeDTO = aAttributeDefinition.GetInitialInternalDTO(Of AttributeDTO)()
            Dim wDTO As AttributeDTO = aAttributeDefinition.GetInternalDTO(Of AttributeDTO)()
            BusinessObjectFactory.Attribute.UpdateAttribute(wDTO, wOldDTO)
            wAttributeDefinition.UpdateCopy(wDTO)
        End Sub

        ''' <summary>
        ''' The current DTO is read before the initial one here; the order has no effect because
        ''' both are only read before the update.
        ''' </summary>
        Public Sub SaveDocument(ByVal aDocument As RnD.Model.IDocument)
            Dim wDoc = CType(aDocument, RnD.Model.Document)
            Dim wDTO As DocumentDTO = aDocument.GetInternalDTO(Of DocumentDTO)
            Dim wOldDTO As DocumentDTO = aDocument.GetInitialInternalDTO(Of DocumentDTO)
            BusinessObjectFactory.Document.UpdateDocument(wDTO, wOldDTO)
            wDoc.UpdateCopy(wDTO)
        End Sub

        Public Sub SaveEquipment(ByVal aEquipment As RnD.Model.IEquipment)
            Dim wEq = CType(aEquipment, RnD.Model.Equipment)
            Dim wOldDTO As EquipmentFullDTO = aEquipment.GetInitialInternalDTO(Of EquipmentFullDTO)
            Dim wDTO As EquipmentFullDTO = aEquipment.GetInternalDTO(Of EquipmentFullDTO)
            BusinessObjectFactory.Equipment.UpdateEquipment(wDTO, wOldDTO)
            wEq.UpdateCopy(wDTO)
        End Sub

        Public Sub SaveSchedulerTemplate(ByVal aSchedulerTemplate As RnD.Model.ISchedulerTemplate)
            Dim wSchedulerTemplate = CType(aSchedulerTemplate, RnD.Model.SchedulerTemplate)
            Dim wOldDTO = aSchedulerTemplate.GetInitialInternalDTO(Of SchedulerTemplateFullDTO)
            Dim wDTO = aSchedulerTemplate.GetInternalDTO(Of SchedulerTemplateFullDTO)
            BusinessObjectFactory.SchedulerTemplate.UpdateSchedulerTemplate(wDTO, wOldDTO)
            wSchedulerTemplate.UpdateCopy(wDTO)

        End Sub

        ''' <summary>
        ''' Frames are saved through the nested Belmebex factory, as specification cards are.
        ''' </summary>
        Public Sub SaveFrame(ByVal aFrame As RnD.Model.IFrame)
            Dim wFrame = CType(aFrame, RnD.Model.Frame)
            Dim wOldDTO As FrameFullDTO = wFrame.GetInitialInternalDTO(Of FrameFullDTO)
            Dim wDTO As FrameFullDTO = wFrame.GetInternalDTO(Of FrameFullDTO)
            BusinessObjectFactory.Belmebex.Frame.UpdateFrame(wDTO, wOldDTO)
            wFrame.UpdateCopy(wDTO)
        End Sub

        Public Sub SaveEventTemplate(ByVal aEventTemplate As RnD.Model.IEventTemplate)
            Dim wEventTemplate = CType(aEventTemplate, RnD.Model.EventTemplate)
            Dim wOldDTO As EventTemplateFullDTO = aEventTemplate.GetInitialInternalDTO(Of EventTemplateFullDTO)
            Dim wDTO As EventTemplateFullDTO = aEventTemplate.GetInternalDTO(Of EventTemplateFullDTO)
            BusinessObjectFactory.EventTemplate.UpdateEventTemplate(wDTO, wOldDTO)
            wEventTemplate.UpdateCopy(wDTO)
        End Sub
#End Region
#Region "Dispatcher Save Instance"
        ''' <summary>
        ''' Routes an access-right save to its parent. Requests, samples, worksheets and
        ''' specifications have dedicated access-right updates; groups, parameters, info cards,
        ''' fields and documents are saved whole. Checks are ElseIf, so the first matching interface
        ''' wins, and a parent of any unlisted type saves nothing.
        ''' </summary>
        Public Sub SaveAccessRight(aAccessRight As IAccessRight)
            Dim wParent = aAccessRight.ParentInstance
            If TypeOf wParent Is IRequest Then
                SaveRequestAccessRights(wParent)
            ElseIf TypeOf wParent Is ISample Then
                SaveSampleAccessRights(wParent)
            ElseIf TypeOf wParent Is IParameterGroup Then
                SaveParameterGroup(wParent)
            ElseIf TypeOf wParent Is IParameter Then
                SaveParameter(wParent)
            ElseIf TypeOf wParent Is IInfoCard Then
                SaveInfoCard(wParent)
            ElseIf TypeOf wParent Is IInfoField Then
                SaveInfoField(wParent)
            ElseIf TypeOf wParent Is IDocument Then
                SaveDocument(wParent)
            ElseIf TypeOf wParent Is IWorksheet Then
                SaveWorksheetAccessRights(CType(wParent, IWorksheet))
            ElseIf TypeOf wParent Is ISpecification Then
                SaveSpecificationAccessRights(CType(wParent, ISpecification))
            End If

        End Sub


        ''' <summary>
        ''' Same routing for attributes, adding methods and materials; request, sample, worksheet,
        ''' specification and material parents use attribute-specific updates, and other listed
        ''' parents are saved whole.
        ''' </summary>
        Public Sub SaveAttribute(aAttribute As IAttribute)
            Dim wParent = aAttribute.ParentInstance
            If TypeOf wParent Is IRequest Then
                SaveRequestAttributes(wParent)
            ElseIf TypeOf wParent Is ISample Then
                SaveSampleAttributes(wParent)
            ElseIf TypeOf wParent Is IParameterGroup Then
                SaveParameterGroup(wParent)
            ElseIf TypeOf wParent Is IParameter Then
                SaveParameter(wParent)
            ElseIf TypeOf wParent Is IMethod Then
                SaveMethod(wParent)
            ElseIf TypeOf wParent Is IInfoCard Then
                SaveInfoCard(wParent)
            ElseIf TypeOf wParent Is IInfoField Then
                SaveInfoField(wParent)
            ElseIf TypeOf wParent Is IDocument Then
                SaveDocument(wParent)
            ElseIf TypeOf wParent Is IWorksheet Then
                SaveWorksheetAttributes(CType(wParent, IWorksheet))
            ElseIf TypeOf wParent Is ISpecification Then
                SaveSpecificationAttributes(wParent)
            ElseIf TypeOf wParent Is IMaterial Then
                SaveMaterialAttributes(wParent)
            End If
        End Sub

#End Region


#Region "SavingObjects"

        ''' <summary>
        ''' The private savers below hand the full initial and current parent DTOs to an attributes
        ''' or access-rights updater, then refresh the parent's copy after that call returns.
        ''' </summary>
        Private Sub SaveWorksheetAttributes(aWorksheet As IWorksheet)
            Dim wWorksheet = CType(aWorksheet, Worksheet)
            Dim wOldDTO = aWorksheet.GetInitialInternalDTO(Of WorksheetFullDTO)()
            Dim wDTO = aWorksheet.GetInternalDTO(Of WorksheetFullDTO)()
            ' Only the worksheet-attributes updater is called, so other worksheet changes are not
            ' sent by this path.
            BusinessObjectFactory.WorksheetAttributes.UpdateAttributes(wDTO, wOldDTO)
            wWorksheet.UpdateCopy(wDTO)
        End Sub

        Private Sub SaveWorksheetAccessRights(aWorksheet As IWorksheet)
            Dim wWorksheet = CType(aWorksheet, Worksheet)
            Dim wOldDTO = aWorksheet.GetInitialInternalDTO(Of WorksheetFullDTO)()
            Dim wDTO = aWorksheet.GetInternalDTO(Of WorksheetFullDTO)()
            BusinessObjectFactory.WorksheetAccessRights.UpdateAccessRights(wDTO, wOldDTO)
            wWorksheet.UpdateCopy(wDTO)
        End Sub

        Private Sub SaveSampleAccessRights(aSample As ISample)
            Dim wSample = CType(aSample, Sample)
            Dim wOldDTO = aSample.GetInitialInternalDTO(Of SampleFullDTO)()
            Dim wDTO = aSample.GetInternalDTO(Of SampleFullDTO)()
            BusinessObjectFactory.SampleAccessRights.UpdateAccessRights(wDTO, wOldDTO)
            wSample.UpdateCopy(wDTO)
        End Sub

        Private Sub SaveSpecificationAccessRights(aSpecification As ISpecification)
            Dim wSpecification = CType(aSpecification, Specification)
            Dim wOldDTO = aSpecification.GetInitialInternalDTO(Of SpecificationFullDTO)()
            Dim wDTO = aSpecification.GetInternalDTO(Of SpecificationFullDTO)()
            ' Specification access rights and attributes use the nested Belmebex factory's
            ' updaters.
            BusinessObjectFactory.Belmebex.SpecificationAccessRights.UpdateAccessRights(wDTO, wOldDTO)
            wSpecification.UpdateCopy(wDTO)
        End Sub

        Private Sub SaveSpecificationAttributes(aSpecification As ISpecification)
            Dim wSpecification = CType(aSpecification, Specification)
            Dim wOldDTO = aSpecification.GetInitialInternalDTO(Of SpecificationFullDTO)()
            Dim wDTO = aSpecification.GetInternalDTO(Of SpecificationFullDTO)()
            BusinessObjectFactory.Belmebex.SpecificationAttributes.UpdateAttributes(wDTO, wOldDTO)
            wSpecification.UpdateCopy(wDTO)

        End Sub

        Private Sub SaveMaterialAttributes(aMaterial As IMaterial)
            Dim wMaterial = CType(aMaterial, Material)
            Dim wOldDTO = aMaterial.GetInitialInternalDTO(Of MaterialDTO)()
            Dim wDTO = aMaterial.GetInternalDTO(Of MaterialDTO)()
            ' Materials are reached only through SaveAttribute; their attribute updater also
            ' belongs to the nested factory.
            BusinessObjectFactory.Belmebex.MaterialAttributes.UpdateAttributes(wDTO, wOldDTO)
            wMaterial.UpdateCopy(wDTO)

        End Sub

        Private Sub SaveRequestAccessRights(aRequest As IRequest)
            Dim wRequest = CType(aRequest, Request)
            Dim wOldDTO = aRequest.GetInitialInternalDTO(Of RequestFullDTO)()
            Dim wDTO = aRequest.GetInternalDTO(Of RequestFullDTO)()
            ' Request access rights use the request-specific updater with the full request DTOs.
            BusinessObjectFactory.RequestAccessRights.UpdateAccessRights(wDTO, wOldDTO)
            wRequest.UpdateCopy(wDTO)
        End Sub

        Private Sub SaveRequestAttributes(aRequest As IRequest)
            Dim wRequest = CType(aRequest, Request)
            Dim wOldDTO = aRequest.GetInitialInternalDTO(Of RequestFullDTO)()
            Dim wDTO = aRequest.GetInternalDTO(Of RequestFullDTO)()
            BusinessObjectFactory.RequestAttributes.UpdateAttributes(wDTO, wOldDTO)
            wRequest.UpdateCopy(wDTO)
        End Sub

        Private Sub SaveSampleAttributes(aSample As ISample)
            Dim wSample = CType(aSample, Sample)
            Dim wOldDTO = aSample.GetInitialInternalDTO(Of SampleFullDTO)()
            Dim wDTO = aSample.GetInternalDTO(Of SampleFullDTO)()
            ' The sample's attributes are sent with the full sample DTOs; the copy is refreshed
            ' only after the update returns.
            BusinessObjectFactory.SampleAttributes.UpdateAttributes(wDTO, wOldDTO)
            wSample.UpdateCopy(wDTO)

        End Sub

#End Region

#Region "Indexers"

        ''' <summary>
        ''' Created on first read from the GenericFactorySession and kept afterwards.
        ''' </summary>
        Public ReadOnly Property CustomizationHelper As RnD.BusinessLayer.Interfaces.ICustomizationHelper.ICustomizationHelper Implements IAPI.CustomizationHelper
            Get
                If mCustHelper Is Nothing Then
                    mCustHelper = New BusinessLayer.EF.CustomizationHelpers.CustomizationHelper(Me.BusinessObjectFactory.GenericFactorySession)
                End If
                Return mCustHelper
            End Get
        End Property

        ''' <summary>
        ''' Returns the field directly, so a factory replaced by SetSession is visible here at once,
        ''' unlike in the cached helpers below.
        ''' </summary>
        ReadOnly Property BusinessObjectFactory As BusinessObjectFactory
            Get
                Return _mBusinessObjectFactory
            End Get
        End Property


        ''' <summary>
        ''' The manager is created from the GenericFactorySession held at first use.
        ''' </summary>
        Private ReadOnly Property AccessRightManager As BusinessLayer.EF.AccessRight.AccessRightsManager
            Get
                If mAccessRightManager Is Nothing Then
                    mAccessRightManager = New BusinessLayer.EF.AccessRight.AccessRightsManager(BusinessObjectFactory.GenericFactorySession)
                End If

                Return mAccessRightManager
            End Get
        End Property


        ''' <summary>
        ''' The backing field has the concrete type, while callers see only IBusinessLayerAPI.
        ''' </summary>
        Private ReadOnly Property BusinessLayerAPI As IBusinessLayerAPI
            Get
                If mBusinessLayerAPI Is Nothing Then
                    mBusinessLayerAPI = New BusinessLayerAPI(_mBusinessObjectFactory)
                End If

                Return mBusinessLayerAPI
            End Get
        End Property

        Private ReadOnly Property CustomFunctionResolver As BusinessLayer.Interfaces.CustomFunctions.ICustomFunctionResolver
            Get
                If mCustomFunctionResolver Is Nothing Then
                    mCustomFunctionResolver = New BusinessLayer.EF.CustomFunctions.CustomFunctionResolver(_mBusinessObjectFactory.GenericFactorySession)
                End If
                Return mCustomFunctionResolver

            End Get
        End Property

        ''' <summary>
        ''' The Utilities object and every procedures property below follow one pattern: create the
        ''' object from the current factory on first read, then return that same object on every
        ''' later read.
        ''' </summary>
        ReadOnly Property Utilities As IUtilities Implements IAPI.Utilities
            Get
                If mUtilities Is Nothing Then
                    mUtilities = New Utilities(_mBusinessObjectFactory)
                End If
                Return mUtilities
            End Get
        End Property


        ''' <summary>
        ''' Read by InsertTimedEvent to get the client time-zone time used as the default execution
        ''' time.
        ''' </summary>
        ReadOnly Property TimeZone As RnD.API.Procedures.ITimeZoneProcedures Implements IAPI.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New Procedures.TimeZoneProcedures(_mBusinessObjectFactory)
                End If
                Return mTimeZone
            End Get
        End Property

        ReadOnly Property Status As RnD.API.Procedures.IStatusProcedures Implements IAPI.Status
            Get
                If mStatus Is Nothing Then
                    mStatus = New Procedures.StatusProcedures(_mBusinessObjectFactory)
                End If
                Return mStatus
            End Get
        End Property

        ReadOnly Property Attribute As RnD.API.Procedures.IAttributeProcedures Implements IAPI.Attribute
            Get
                If mAttributeProcedures Is Nothing Then
                    mAttributeProcedures = New Procedures.AttributeProcedures(_mBusinessObjectFactory)
                End If
                Return mAttributeProcedures
            End Get
        End Property

        ''' <summary>
        ''' Used by GetActiveRequestTypes and GetActiveRequests, so the first of those calls creates
        ''' this object.
        ''' </summary>
        ReadOnly Property Request As RnD.API.Procedures.IRequestProcedures Implements IAPI.Request
            Get
                If mRequestProcedures Is Nothing Then
                    mRequestProcedures = New Procedures.RequestProcedures(_mBusinessObjectFactory)
                End If
                Return mRequestProcedures
            End Get
        End Property

        ReadOnly Property FormulaWorkbench As RnD.API.Procedures.IFormulaWorkbenchProcedures Implements IAPI.FormulaWorkbench
            Get
                If mFwbProcedures Is Nothing Then
                    mFwbProcedures = New Procedures.FormulaWorkbenchProcedures(_mBusinessObjectFactory)
                End If
                Return mFwbProcedures
            End Get
        End Property


        ''' <summary>
        ''' SaveMethodCell uses this property to load the sample that contains the cell being saved.
        ''' </summary>
        ReadOnly Property Sample As RnD.API.Procedures.ISampleProcedures Implements IAPI.Sample
            Get
                If mSampleProcedures Is Nothing Then
                    mSampleProcedures = New Procedures.SampleProcedures(_mBusinessObjectFactory)
                End If
                Return mSampleProcedures
            End Get
        End Property


        ReadOnly Property Workflow As RnD.API.Procedures.IWorkflowProcedures Implements IAPI.Workflow
            Get
                If mWorkflowProcedures Is Nothing Then
                    mWorkflowProcedures = New Procedures.WorkflowProcedures(_mBusinessObjectFactory)
                End If
                Return mWorkflowProcedures
            End Get
        End Property

        ''' <summary>
        ''' Backs the worksheet forwards and the AssignMethods, AssignMethod and AssignSample calls.
        ''' </summary>
        ReadOnly Property Worksheet As RnD.API.Procedures.IWorksheetProcedures Implements IAPI.Worksheet
            Get
                If mWorksheetProcedures Is Nothing Then
                    mWorksheetProcedures = New Procedures.WorksheetProcedures(_mBusinessObjectFactory)
                End If
                Return mWorksheetProcedures
            End Get
        End Property

        ''' <summary>
        ''' All plate forwards near the top of the class reach the plate procedures through this
        ''' property.
        ''' </summary>
        ReadOnly Property Plate As RnD.API.Procedures.IPlateProcedures Implements IAPI.Plate
            Get
                If mPlateProcedures Is Nothing Then
                    mPlateProcedures = New Procedures.PlateProcedures(_mBusinessObjectFactory)
                End If
                Return mPlateProcedures
            End Get
        End Property

        ReadOnly Property Chart As RnD.API.Procedures.IChartProcedures Implements IAPI.Chart
            Get
                If mChartProcedures Is Nothing Then
                    mChartProcedures = New Procedures.ChartProcedures(_mBusinessObjectFactory)
                End If
                Return mChartProcedures
            End Get
        End Property

        ReadOnly Property ParameterGroup As RnD.API.Procedures.IParameterGroupProcedures Implements IAPI.ParameterGroup
            Get
                If mParameterGroupProcedures Is Nothing Then
                    mParameterGroupProcedures = New Procedures.ParameterGroupProcedures(_mBusinessObjectFactory)
                End If
                Return mParameterGroupProcedures
            End Get
        End Property

        ReadOnly Property Parameter As RnD.API.Procedures.IParameterProcedures Implements IAPI.Parameter
            Get
                If mParameterProcedures Is Nothing Then
                    mParameterProcedures = New Procedures.ParameterProcedures(_mBusinessObjectFactory)
                End If
                Return mParameterProcedures
            End Get
        End Property

        ReadOnly Property Method As RnD.API.Procedures.IMethodProcedures Implements IAPI.Method
            Get
                If mMethodProcedures Is Nothing Then
                    mMethodProcedures = New Procedures.MethodProcedures(_mBusinessObjectFactory)
                End If
                Return mMethodProcedures
            End Get
        End Property

        ''' <summary>
        ''' Declared here beside its property rather than in the Members region; it is used the same
        ''' way as the other backing fields.
        ''' </summary>
        Private mInfoFieldProcedures As RnD.API.Procedures.IInfoFieldProcedures
        ReadOnly Property InfoField As RnD.API.Procedures.IInfoFieldProcedures Implements IAPI.InfoField
            Get
                If mInfoFieldProcedures Is Nothing Then
                    mInfoFieldProcedures = New Procedures.InfoFieldProcedures(_mBusinessObjectFactory)
                End If
                Return mInfoFieldProcedures
            End Get
        End Property


        ReadOnly Property SpreadSheet As RnD.API.Procedures.ISpreadSheetProcedures Implements IAPI.SpreadSheet
            Get
                If mSpreadSheetProcedures Is Nothing Then
                    mSpreadSheetProcedures = New Procedures.SpreadSheetProcedures(_mBusinessObjectFactory)
                End If
                Return mSpreadSheetProcedures
            End Get
        End Property

        ReadOnly Property InfoCard As RnD.API.Procedures.IInfoCardProcedures Implements IAPI.InfoCard
            Get
                If mInfoCardProcedures Is Nothing Then
                    mInfoCardProcedures = New Procedures.InfoCardProcedures(_mBusinessObjectFactory)
                End If
                Return mInfoCardProcedures
            End Get
        End Property

        ReadOnly Property Document As RnD.API.Procedures.IDocumentProcedures Implements IAPI.Document
            Get
                If mDocumentProcedures Is Nothing Then
                    mDocumentProcedures = New Procedures.DocumentProcedures(_mBusinessObjectFactory)
                End If
                Return mDocumentProcedures
            End Get
        End Property
        ReadOnly Property Equipment As RnD.API.Procedures.IEquipmentProcedures Implements IAPI.Equipment
            Get
                If mEquipmentProcedures Is Nothing Then
                    mEquipmentProcedures = New Procedures.EquipmentProcedures(_mBusinessObjectFactory)
                End If
                Return mEquipmentProcedures
            End Get
        End Property


        ReadOnly Property User As RnD.API.Procedures.IUserProcedures Implements IAPI.User
            Get
                If mUserProcedures Is Nothing Then
                    mUserProcedures = New Procedures.UserProcedures(_mBusinessObjectFactory)
                End If
                Return mUserProcedures
            End Get
        End Property

        ReadOnly Property Contact As RnD.API.Procedures.IContactProcedures Implements IAPI.Contact
            Get
                If mContactProcedures Is Nothing Then
                    mContactProcedures = New Procedures.ContactProcedures(_mBusinessObjectFactory)
                End If
                Return mContactProcedures
            End Get
        End Property

        ReadOnly Property EmailSender As RnD.API.Procedures.IEmailSenderProcedures Implements IAPI.EmailSender
            Get
                If mEmailSenderProcedures Is Nothing Then
                    mEmailSenderProcedures = New Procedures.EmailSenderProcedures(_mBusinessObjectFactory)
                End If
                Return mEmailSenderProcedures
            End Get
        End Property

        ReadOnly Property UserProfile As RnD.API.Procedures.IUserProfileProcedures Implements IAPI.UserProfile
            Get
                If mUserProfileProcedures Is Nothing Then
                    mUserProfileProcedures = New Procedures.UserProfileProcedures(_mBusinessObjectFactory)
                End If
                Return mUserProfileProcedures
            End Get
        End Property

        ReadOnly Property Workspace As RnD.API.Procedures.IWorkspaceProcedures Implements IAPI.Workspace
            Get
                If mWorkspaceProcedures Is Nothing Then
                    mWorkspaceProcedures = New Procedures.WorkspaceProcedures(_mBusinessObjectFactory)
                End If
                Return mWorkspaceProcedures
            End Get
        End Property

        ReadOnly Property TimedEvent As RnD.API.Procedures.ITimedEventProcedures Implements IAPI.TimedEvent
            Get
                If mTimedEventProcedures Is Nothing Then
                    mTimedEventProcedures = New Procedures.TimedEventProcedures(_mBusinessObjectFactory)
                End If
                Return mTimedEventProcedures
            End Get
        End Property

        ReadOnly Property Uniconnect As RnD.API.Procedures.IUniconnectProcedures Implements IAPI.Uniconnect
            Get
                If mUniconnectProcedures Is Nothing Then
                    mUniconnectProcedures = New Procedures.UniconnectProcedures(_mBusinessObjectFactory)
                End If
                Return mUniconnectProcedures
            End Get
        End Property

        ReadOnly Property UnitConverter As RnD.API.Procedures.IUnitConverterProcedures Implements IAPI.UnitConverter
            Get
                If mUnitConverterProcedures Is Nothing Then
                    mUnitConverterProcedures = New Procedures.UnitConverterProcedures(_mBusinessObjectFactory)
                End If
                Return mUnitConverterProcedures
            End Get
        End Property

        ReadOnly Property Specification As RnD.API.Procedures.ISpecificationProcedures Implements IAPI.Specification
            Get
                If mSpecificationProcedures Is Nothing Then
                    mSpecificationProcedures = New Procedures.SpecificationProcedures(_mBusinessObjectFactory)
                End If
                Return mSpecificationProcedures
            End Get
        End Property

        ReadOnly Property SchedulerEvent As RnD.API.Procedures.ISchedulerEventProcedures Implements IAPI.SchedulerEvent
            Get
                If mSchedulerEventProcedures Is Nothing Then
                    mSchedulerEventProcedures = New Procedures.SchedulerEventProcedures(_mBusinessObjectFactory)
                End If
                Return mSchedulerEventProcedures
            End Get
        End Property

        ReadOnly Property Material As RnD.API.Procedures.IMaterialProcedures Implements IAPI.Material
            Get
                If mMaterialProcedures Is Nothing Then
                    mMaterialProcedures = New Procedures.MaterialProcedures(_mBusinessObjectFactory)
                End If
                Return mMaterialProcedures
            End Get
        End Property

        ReadOnly Property Training As RnD.API.Procedures.ITrainingProcedures Implements IAPI.Training
            Get
                If mTrainingProceduresAPI Is Nothing Then
                    mTrainingProceduresAPI = New Procedures.TrainingProcedures(_mBusinessObjectFactory)
                End If
                Return mTrainingProceduresAPI
            End Get
        End Property


        ''' <summary>
        ''' Builds RnD.ComponentProcedures from the root namespace rather than the Procedures
        ''' namespace, and the component-related properties below do the same.
        ''' </summary>
        ReadOnly Property Component As RnD.API.Procedures.IComponentProcedures Implements IAPI.Component
            Get
                If mComponentProcedures Is Nothing Then
                    mComponentProcedures = New RnD.ComponentProcedures(_mBusinessObjectFactory)
                End If
                Return mComponentProcedures
            End Get
        End Property


        ReadOnly Property SpecificationComponent As RnD.API.Procedures.ISpecificationComponentProcedures Implements IAPI.SpecificationComponent
            Get
                If mSpecificationComponentProcedures Is Nothing Then
                    mSpecificationComponentProcedures = New RnD.SpecificationComponentProcedures(_mBusinessObjectFactory)
                End If
                Return mSpecificationComponentProcedures
            End Get
        End Property

        ''' <summary>
        ''' Shares its backing field with EXFN, so both properties return the same EXFNProcedures
        ''' instance, whichever is read first.
        ''' </summary>
        ReadOnly Property UAF As RnD.API.Procedures.IUAFProcedures Implements IAPI.UAF
            Get
                If mExecutionFoundationAPI Is Nothing Then
                    mExecutionFoundationAPI = New Procedures.EXFNProcedures(_mBusinessObjectFactory)
                End If
                Return mExecutionFoundationAPI
            End Get
        End Property

        ''' <summary>
        ''' Reads and fills the same field as UAF, so no second instance is ever created.
        ''' </summary>
        ReadOnly Property EXFN As RnD.API.Procedures.IEXFNProcedures Implements IAPI.EXFN
            Get
                If mExecutionFoundationAPI Is Nothing Then
                    mExecutionFoundationAPI = New Procedures.EXFNProcedures(_mBusinessObjectFactory)
                End If
                Return mExecutionFoundationAPI
            End Get

        End Property

        ''' <summary>
        ''' Builds RnD.ValueFormatterProcedures from the root namespace and keeps it for later
        ''' reads.
        ''' </summary>
        Public ReadOnly Property ValueFormatter As Procedures.IValueFormatterProcedures Implements IAPI.ValueFormatter
            Get
                If mValueFormatter Is Nothing Then
                    mValueFormatter = New RnD.ValueFormatterProcedures(_mBusinessObjectFactory)
                End If
                Return mValueFormatter
            End Get
        End Property

        Public ReadOnly Property CustomFunction As Procedures.ICustomFunctionProcedures Implements IAPI.CustomFunction
            Get
                If mCustomFunctionAPI Is Nothing Then
                    mCustomFunctionAPI = New Procedures.CustomFunctionProcedures(_mBusinessObjectFactory)
                End If
                Return mCustomFunctionAPI
            End Get
        End Property

        ''' <summary>
        ''' The component list tree, label translator, label and group formatter properties create
        ''' their objects from the root namespace and cache them like the others.
        ''' </summary>
        ReadOnly Property ComponentListTree As RnD.API.Procedures.IComponentListTreeProcedures Implements IAPI.ComponentListTree
            Get
                If mComponentListTree Is Nothing Then
                    mComponentListTree = New RnD.ComponentListTreeProcedures(_mBusinessObjectFactory)
                End If

                Return mComponentListTree

            End Get

        End Property

        ReadOnly Property ComponentLabelTranslator As Procedures.IComponentLabelTranslatorProcedures Implements IAPI.ComponentLabelTranslator
            Get
                If mComponentLabelTranslator Is Nothing Then
                    mComponentLabelTranslator = New RnD.ComponentLabelTranslatorProcedures(_mBusinessObjectFactory)
                End If
                Return mComponentLabelTranslator
            End Get
        End Property

        ReadOnly Property ComponentLabel As RnD.IComponentLabelProcedures Implements IAPI.ComponentLabel
            Get
                If mComponentLabel Is Nothing Then
                    mComponentLabel = New RnD.ComponentLabelProcedures(_mBusinessObjectFactory)
                End If
                Return mComponentLabel
            End Get
        End Property
        ''' <summary>
        ''' Created from the current factory on first read and returned unchanged on every later
        ''' read.
        ''' </summary>
        ReadOnly Property GroupFormatter As RnD.IGroupFormatterProcedures Implements IAPI.GroupFormatter
            Get
                If mGroupFormatter Is Nothing Then
                    mGroupFormatter = New RnD.GroupFormatterProcedures(_mBusinessObjectFactory)
                End If
                Return mGroupFormatter
            End Get
        End Property

#End Region

    End Class

End Namespace
