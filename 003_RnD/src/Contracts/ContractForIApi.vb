' Gives IAPI a concrete base type whose members carry no behaviour. Most methods raise
' NotSupportedException with NOT_PUBLIC_MSG, and most property getters raise it with
' NOT_PUBLIC_PROPERTY_MSG. The two message constants are the only state, so no data flows between
' members and no call order matters. Being MustInherit and Friend, the class can serve only as a
' base type inside its own assembly. None of its members is Overridable, so derived types inherit
' these bodies as they are. The imported namespaces supply the model, procedure and common types
' named in the signatures.
Imports RnD.Common
Imports RnD.API
Imports RnD.API.Procedures
Imports RnD.Model

Namespace Contracts
''' <summary>
''' Contract for the source code of the API. Not intended to use publicly.
''' </summary>
''' <remarks>
''' Because of the problem of extending interfaces, but having the extension methods still hidden on implementations of the interface,
''' the original interface contains extension methods, and this class contains interface implementations.
''' All the implementations are NotSupported, the real implementations reside in the API classes.
''' </remarks>
Friend MustInherit Class ContractForIApi
    Implements IAPI

    ''' <summary>
    ''' Shared by the method bodies so that each raised NotSupportedException carries the same text,
    ''' which makes this class easy to spot as the source in logs and stack traces.
    ''' </summary>
    Private Const NOT_PUBLIC_MSG As String = "This method should not be called explicitly, this class is only for interface contract definitions."
    ''' <summary>
    ''' Counterpart used by the property getters. The two texts differ only in saying "method" or
    ''' "property".
    ''' </summary>
    Private Const NOT_PUBLIC_PROPERTY_MSG As String = "This property should not be called explicitly, this class is only for interface contract definitions."

#Region "Extension Methods"
    ''' <summary>
    ''' No lookup runs. The exception is raised before aStatusShortDescription is used, so a null,
    ''' empty or unknown value ends the same way.
    ''' </summary>
    Public Function GetStatusID(aStatusShortDescription As String) As List(Of Decimal) Implements IAPI.GetStatusID
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' First CreatePlate overload, selected by a single String argument. It throws without creating
    ''' or returning an IPlate.
    ''' </summary>
    Public Function CreatePlate(aShortDescription As String) As IPlate Implements IAPI.CreatePlate
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Second overload, chosen for two Decimal? arguments. Passing Nothing for either still reaches
    ''' the throw, because no argument is checked.
    ''' </summary>
    Public Function CreatePlate(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IPlate Implements IAPI.CreatePlate
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Row and column arrive as Decimal. There is no range check here, so zero, negative or
    ''' fractional positions raise the same exception.
    ''' </summary>
    Public Sub RemoveSample(aPlateId As Decimal, aRowNr As Decimal, aColumnNr As Decimal) Implements IAPI.RemoveSample
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Takes both plate and sample IDs plus a grid position. Nothing is removed; the call only
    ''' raises NotSupportedException.
    ''' </summary>
    Public Sub RemoveMethodCellsFromPlate(aPlateId As Decimal, aSampleId As Decimal, aRowNr As Decimal, aColumnNr As Decimal) Implements IAPI.RemoveMethodCellsFromPlate
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' The plate type is identified by ID and version together. No IPlateTypeWell is returned from
    ''' this body.
    ''' </summary>
    Public Function GetPlateTypeWell(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColumnNr As Decimal) As IPlateTypeWell Implements IAPI.GetPlateTypeWell
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Accepts any IStatusChangingEntity. The entity is left untouched because the throw comes
    ''' first.
    ''' </summary>
    Public Sub ChangeStatus(aEntityWithLifecycle As Common.Interfaces.IStatusChangingEntity, aStatusId As Decimal) Implements IAPI.ChangeStatus
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Overload that also takes event data. It pairs with the one-argument overload below, and both
    ''' raise the same exception.
    ''' </summary>
    Public Sub EvaluateLifecycle(aRequest As Model.Interfaces.ICustomizationObjectWithLifeCycle, aEventData As IEventData) Implements IAPI.EvaluateLifecycle
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Declared without an access modifier, so it is Public by the VB default for class members. It
    ''' throws just like its sibling.
    ''' </summary>
    Sub EvaluateLifecycle(aCustomizationObject As Model.Interfaces.ICustomizationObjectWithLifeCycle) Implements IAPI.EvaluateLifecycle
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' List form of AssignMethod. An empty or null list still triggers the exception.
    ''' </summary>
    Public Sub AssignMethods(aWorksheetId As Decimal, aMethods As List(Of IMethod)) Implements IAPI.AssignMethods
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' aFixedPosition defaults to NullableBool.NULL, so callers may omit it. The default has no
    ''' effect here because the body throws.
    ''' </summary>
    Public Sub AssignMethod(aWorksheetId As Decimal, aRowNr As Decimal, aMethod As IMethod, Optional aFixedPosition As Enums.NullableBool = Enums.NullableBool.NULL) Implements IAPI.AssignMethod
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Takes the worksheet object itself rather than an ID, unlike AssignMethods. It still throws.
    ''' </summary>
    Public Sub AssignSample(aWorksheet As IWorksheet, aRowNr As Decimal, aSampleId As Decimal) Implements IAPI.AssignSample
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Event details are a List of key-value pairs, so the type permits repeated keys. None are
    ''' read here.
    ''' </summary>
    Public Sub InsertEvent(aEventType As Common.Enums.EventType, aEventDetails As List(Of KeyValuePair(Of String, Object))) Implements IAPI.InsertEvent
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Overload that ties the event to a lifecycle object. Overload resolution picks it when three
    ''' arguments are passed.
    ''' </summary>
    Public Sub InsertEvent(aCustomizationObject As Model.Interfaces.ICustomizationObjectWithLifeCycle, aEventType As Common.Enums.EventType, aEventDetails As List(Of KeyValuePair(Of String, Object))) Implements IAPI.InsertEvent
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' aDateTime is nullable. Whether it is null or set, NotSupportedException is raised before it
    ''' is used.
    ''' </summary>
    Public Sub InsertTimedEvent(aCustomizationObject As Model.Interfaces.ICustomizationObjectWithLifeCycle, aEventType As Common.Enums.EventType, aDateTime As DateTimeOffset?, aEventDetails As List(Of KeyValuePair(Of String, Object))) Implements IAPI.InsertTimedEvent
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Its return type matches the element type of the aEventDetails lists taken by InsertEvent and
    ''' InsertTimedEvent. The body throws instead of building a pair.
    ''' </summary>
    Public Function CreateEventDetail(aKey As String, aValue As Object) As KeyValuePair(Of String, Object) Implements IAPI.CreateEventDetail
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Sub SetWhat(aCustomizationObject As Model.Interfaces.ICustomizationObjectWithLifeCycle, aWhat As String) Implements IAPI.SetWhat
    End Sub

    ''' <summary>
    ''' The create, update and delete access-right members share one signature shape: a target
    ''' object plus a list of IAccessRight.
    ''' </summary>
    Public Sub CreateAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight)) Implements IAPI.CreateAccessRight
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Same parameters as CreateAccessRight. No rights are changed.
    ''' </summary>
    Public Sub UpdateAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight)) Implements IAPI.UpdateAccessRight
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' An empty list gives the same exception as a populated one.
    ''' </summary>
    Public Sub DeleteAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight)) Implements IAPI.DeleteAccessRight
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Three GetAccesRightInstance overloads exist: one by profile object, one by user object, and
    ''' one by profile ID with a target. This is the profile-object one.
    ''' </summary>
    Public Function GetAccesRightInstance(aUserProfile As IUserProfile, aAccessType As Enums.AccessRight) As IAccessRight Implements IAPI.GetAccesRightInstance
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' User overload. The compiler picks it when the argument's static type is IUser.
    ''' </summary>
    Public Function GetAccesRightInstance(aUser As IUser, aAccessType As Enums.AccessRight) As IAccessRight Implements IAPI.GetAccesRightInstance
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Nothing is persisted; the parameter is never read.
    ''' </summary>
    Public Sub SaveResult(aParameter As IParameter) Implements IAPI.SaveResult
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Generic method constrained to IBaseCustomFunction. T is fixed at the call site, but no
    ''' instance of T is produced.
    ''' </summary>
    Public Function GetFunction(Of T As CustomFunctions.IBaseCustomFunction)(aFunctionIdentifier As String) As T Implements IAPI.GetFunction
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' History, comments and AddComment all use IAuditEntry. Each of the three bodies throws.
    ''' </summary>
    Public Function GetHistory(aCustomizationObject As ICustomizationObject) As List(Of IAuditEntry) Implements IAPI.GetHistory
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetComments(aCustomizationObject As ICustomizationObject) As List(Of IAuditEntry) Implements IAPI.GetComments
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Returns a single IAuditEntry, the element type listed by GetComments. No comment is added.
    ''' </summary>
    Public Function AddComment(aCustomizationObject As ICustomizationObject, aComment As String) As IAuditEntry Implements IAPI.AddComment
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' ID-based overload, the only one of the three that also takes a target ICustomizationObject.
    ''' </summary>
    Public Function GetAccesRightInstance(aUserProfileId As Decimal, aAccessType As Enums.AccessRight, aTarget As ICustomizationObject) As IAccessRight Implements IAPI.GetAccesRightInstance
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Promises an IAttribute for a short description but throws before returning one.
    ''' </summary>
    Public Function GetAttribute(aShortDescription As String) As IAttribute Implements IAPI.GetAttribute
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' aObjectType defaults to the string "rq" and aIsSampleChild to False. These are the values
    ''' callers get when they omit those arguments; here they go unused.
    ''' </summary>
    Public Function GenerateCodeMask(aUniqueCodeMask As String, aReferenceDate As DateTimeOffset?, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq", Optional aIsSampleChild As Boolean = False) As String Implements IAPI.GenerateCodeMask
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Shares the trailing optional parameters with GenerateCodeMask but takes a non-nullable
    ''' reference date.
    ''' </summary>
    Public Function EvaluateCodeMask(aValue As String, aReferenceDate As DateTimeOffset, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq", Optional aIsSampleChild As Boolean = False) As String Implements IAPI.EvaluateCodeMask
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' The day, week, month and year counters all take a DateTimeOffset and return Decimal. None of
    ''' them computes a value here.
    ''' </summary>
    Public Function GetDayCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetDayCounter
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetWeekCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetWeekCounter
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetMonthCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetMonthCounter
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetYearCounter(aReferenceDate As DateTimeOffset) As Decimal Implements IAPI.GetYearCounter
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' The argument-less GetActive functions all return typed lists, and each of them throws.
    ''' </summary>
    Public Function GetActiveWorksheets() As List(Of IWorksheet) Implements IAPI.GetActiveWorksheets
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetActiveRequests() As List(Of IRequest) Implements IAPI.GetActiveRequests
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetActiveSamples() As List(Of ISample) Implements IAPI.GetActiveSamples
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    <Obsolete("This function is obsolete and will be removed in the next version. Use the GetPlatesActive function instead.", False)>
    Public Function GetActivePlates() As List(Of Decimal) Implements IAPI.GetActivePlates
        ' The Obsolete attribute above passes False, so calling code compiles with a warning
        ' rather than an error. This overload returns plate IDs as Decimal, whereas
        ' GetPlatesActive returns IPlate objects.
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Replacement named in the Obsolete message.
    ''' </summary>
    Public Function GetPlatesActive() As List(Of IPlate) Implements IAPI.GetPlatesActive
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Filters by LayoutType alone. GetLayout below adds an ID but still declares a list result.
    ''' </summary>
    Public Function GetLayoutsByType(aLayoutType As Enums.LayoutType) As List(Of ILayout) Implements IAPI.GetLayoutsByType
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Public Function GetLayout(aLayoutID As Decimal, aLayoutType As Enums.LayoutType) As List(Of ILayout) Implements IAPI.GetLayout
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Has no access modifier, so it is Public by default. The template is never parsed.
    ''' </summary>
    Function EvaluateSubstitutionSyntax(aTemplate As String, aContext As Model.SubstitutionSyntax.SubstitutionContext) As String Implements IAPI.EvaluateSubstitutionSyntax
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' Like the two type functions after it, this is declared without a modifier and is therefore
    ''' Public.
    ''' </summary>
    Function GetActiveWorksheetTypes() As List(Of IWorksheetType) Implements IAPI.GetActiveWorksheetTypes
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Function GetActiveRequestTypes() As List(Of IRequestType) Implements IAPI.GetActiveRequestTypes
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    Function GetActivePlateTypes() As List(Of IPlateType) Implements IAPI.GetActivePlateTypes
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Function

    ''' <summary>
    ''' AssignSampleToPlate and AssignSingleSample have identical parameter lists, so callers tell
    ''' them apart only by name. Both throw.
    ''' </summary>
    Public Sub AssignSampleToPlate(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal) Implements IAPI.AssignSampleToPlate
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Works at plate level by request ID, with no well argument. No assignment happens.
    ''' </summary>
    Public Sub AssignRequestToPlate(aPlateId As Decimal, aRequestId As Decimal) Implements IAPI.AssignRequestToPlate
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    Public Sub AssignSingleSample(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal) Implements IAPI.AssignSingleSample
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub

    ''' <summary>
    ''' Takes an IMethod where the two previous members take a sample ID. It throws the same
    ''' exception.
    ''' </summary>
    Public Sub AssignSampleMethodCells(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleMethod As IMethod) Implements IAPI.AssignSampleMethodCells
        Throw New NotSupportedException(NOT_PUBLIC_MSG)
    End Sub
#End Region

#Region "Property Getters"

    ''' <summary>
    ''' Reading any getter in this region raises an exception, even an implicit read such as a
    ''' debugger watch or a serializer walking the properties.
    ''' </summary>
    Public ReadOnly Property CustomizationSession As ICustomizationSession Implements IAPI.CustomizationSession
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    ''' <summary>
    ''' There is no setter and no backing field, so nothing is cached between reads.
    ''' </summary>
    Public ReadOnly Property Utilities As IUtilities Implements IAPI.Utilities
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property TimeZone As ITimeZoneProcedures Implements IAPI.TimeZone
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Status As IStatusProcedures Implements IAPI.Status
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Attribute As IAttributeProcedures Implements IAPI.Attribute
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Request As IRequestProcedures Implements IAPI.Request
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property FormulaWorkbench As IFormulaWorkbenchProcedures Implements IAPI.FormulaWorkbench
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Sample As ISampleProcedures Implements IAPI.Sample
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Workflow As IWorkflowProcedures Implements IAPI.Workflow
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Worksheet As IWorksheetProcedures Implements IAPI.Worksheet
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Plate As IPlateProcedures Implements IAPI.Plate
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Chart As IChartProcedures Implements IAPI.Chart
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property ParameterGroup As IParameterGroupProcedures Implements IAPI.ParameterGroup
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Parameter As IParameterProcedures Implements IAPI.Parameter
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Method As IMethodProcedures Implements IAPI.Method
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property InfoField As IInfoFieldProcedures Implements IAPI.InfoField
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property InfoCard As IInfoCardProcedures Implements IAPI.InfoCard
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Document As IDocumentProcedures Implements IAPI.Document
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Equipment As IEquipmentProcedures Implements IAPI.Equipment
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property User As IUserProcedures Implements IAPI.User
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Contact As IContactProcedures Implements IAPI.Contact
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property EmailSender As IEmailSenderProcedures Implements IAPI.EmailSender
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property UserProfile As IUserProfileProcedures Implements IAPI.UserProfile
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Workspace As IWorkspaceProcedures Implements IAPI.Workspace
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property TimedEvent As ITimedEventProcedures Implements IAPI.TimedEvent
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Uniconnect As IUniconnectProcedures Implements IAPI.Uniconnect
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property UnitConverter As IUnitConverterProcedures Implements IAPI.UnitConverter
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Specification As ISpecificationProcedures Implements IAPI.Specification
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Component As IComponentProcedures Implements IAPI.Component
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property SpecificationComponent As ISpecificationComponentProcedures Implements IAPI.SpecificationComponent
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property Training As ITrainingProcedures Implements IAPI.Training
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property UAF As IUAFProcedures Implements IAPI.UAF
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property EXFN As IEXFNProcedures Implements IAPI.EXFN
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property SpreadSheet As ISpreadSheetProcedures Implements IAPI.SpreadSheet
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property


    Public ReadOnly Property Material As IMaterialProcedures Implements IAPI.Material
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property ValueFormatter As IValueFormatterProcedures Implements IAPI.ValueFormatter
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property SchedulerEvent As ISchedulerEventProcedures Implements IAPI.SchedulerEvent
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public Readonly Property CustomFunction As ICustomFunctionProcedures Implements IAPI.CustomFunction
        Get
            throw new NotImplementedException()
        End Get
    End Property

    Public Readonly Property CustomizationHelper As BusinessLayer.Interfaces.ICustomizationHelper.ICustomizationHelper Implements IAPI.CustomizationHelper
        Get
            throw new NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' The component-list, label-translator, label and group-formatter getters follow the same
    ''' throwing pattern.
    ''' </summary>
    Public ReadOnly Property ComponentListTree As IComponentListTreeProcedures Implements IAPI.ComponentListTree
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    Public ReadOnly Property ComponentLabelTranslator As IComponentLabelTranslatorProcedures Implements IAPI.ComponentLabelTranslator
        Get
            Throw New NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    ''' <summary>
    ''' Its IComponentLabelProcedures type declares CreateNewLabel. This getter throws instead of
    ''' returning an implementation.
    ''' </summary>
    Public ReadOnly Property ComponentLabel As IComponentLabelProcedures Implements IAPI.ComponentLabel
        Get
            throw new NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property

    ''' <summary>
    ''' Its IGroupFormatterProcedures type hands out IGroupAndFunctionFormatter instances through
    ''' GetFormatter. This getter returns none.
    ''' </summary>
    Public ReadOnly Property GroupFormatter As IGroupFormatterProcedures Implements IAPI.GroupFormatter
        Get
            throw new NotSupportedException(NOT_PUBLIC_PROPERTY_MSG)
        End Get
    End Property
#End Region

End Class
End Namespace
