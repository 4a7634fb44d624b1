Imports RnD.API.Procedures
Imports RnD.Common.CustomFunctions
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.Interfaces

Namespace API
    ''' <summary>
    ''' This is the root entry point for scripts. Object-specific work goes through the procedure
    ''' properties, but this interface also keeps direct members for events, access rights, code
    ''' masks, lifecycle evaluation and plates. GetFunction and the generic members elsewhere need
    ''' their type argument given explicitly. GenerateCodeMask and EvaluateCodeMask default
    ''' aObjectType to "rq" and aIsSampleChild to False, so any other object type or a sample child
    ''' must be passed explicitly. GenerateCodeMask accepts a Nothing reference date, but
    ''' EvaluateCodeMask does not.
    ''' </summary>
    Public Interface IAPI
#Region "Properties"

        ''' <summary>
        ''' Gets the customization session
        ''' </summary>
        ReadOnly Property CustomizationSession As ICustomizationSession

        ''' <summary>
        ''' Gets the utilities
        ''' </summary>
        ReadOnly Property Utilities As IUtilities

#End Region

#Region "Procedures"

        ''' <summary>
        ''' Each property exposes one procedure group. Members such as ChangeStatus live on the
        ''' group for their object kind, with only a generic variant kept on this interface.
        ''' </summary>
        ReadOnly Property TimeZone As ITimeZoneProcedures
        ReadOnly Property Status As IStatusProcedures
        ReadOnly Property Attribute As IAttributeProcedures
        ReadOnly Property Request As IRequestProcedures
        ReadOnly Property FormulaWorkbench As IFormulaWorkbenchProcedures
        ReadOnly Property Sample As ISampleProcedures
        ReadOnly Property Workflow As IWorkflowProcedures
        ReadOnly Property Document As IDocumentProcedures
        ReadOnly Property Equipment As IEquipmentProcedures
        ReadOnly Property Worksheet As IWorksheetProcedures
        ReadOnly Property Plate As IPlateProcedures
        ReadOnly Property Chart As IChartProcedures
        ReadOnly Property ParameterGroup As IParameterGroupProcedures
        ReadOnly Property Parameter As IParameterProcedures
        ReadOnly Property Method As IMethodProcedures
        ReadOnly Property InfoField As IInfoFieldProcedures
        ReadOnly Property SpreadSheet As ISpreadSheetProcedures
        ReadOnly Property InfoCard As IInfoCardProcedures
        ReadOnly Property User As IUserProcedures
        ReadOnly Property Contact As IContactProcedures
        ReadOnly Property EmailSender As IEmailSenderProcedures
        ReadOnly Property UserProfile As IUserProfileProcedures
        ReadOnly Property Workspace As IWorkspaceProcedures
        ReadOnly Property TimedEvent As ITimedEventProcedures
        ReadOnly Property Uniconnect As IUniconnectProcedures
        ReadOnly Property UnitConverter As IUnitConverterProcedures
        ReadOnly Property Specification As ISpecificationProcedures
        ReadOnly Property SchedulerEvent As ISchedulerEventProcedures
        ReadOnly Property Material As IMaterialProcedures
        ReadOnly Property Component As IComponentProcedures
        ReadOnly Property SpecificationComponent As ISpecificationComponentProcedures
        ''' <summary>
        ''' Marked obsolete with error set to False, so existing scripts still compile, with a
        ''' warning. IEXFNProcedures inherits IUAFProcedures, so moving a call from UAF to EXFN
        ''' keeps every member and adds CallCommand.
        ''' </summary>
        <Obsolete("This property is obsolete and will be removed in the next version. Use the 'EXFN' property instead.", False)>
        ReadOnly Property UAF As IUAFProcedures
        ReadOnly Property EXFN As IEXFNProcedures
        ReadOnly Property Training As ITrainingProcedures
        ReadOnly Property ValueFormatter As IValueFormatterProcedures
        ReadOnly Property CustomFunction As ICustomFunctionProcedures
        ReadOnly Property ComponentListTree As IComponentListTreeProcedures
        ReadOnly Property ComponentLabelTranslator As IComponentLabelTranslatorProcedures
        ReadOnly Property ComponentLabel As IComponentLabelProcedures
        ReadOnly Property GroupFormatter As IGroupFormatterProcedures

#End Region

#Region "Customization Helper"

        ReadOnly Property CustomizationHelper As BusinessLayer.Interfaces.ICustomizationHelper.ICustomizationHelper

#End Region

#Region "Evaluate SubstitutionSyntaxes"

        ''' <summary>
        ''' Evaluates text in which substitution syntaxes are embedded
        ''' </summary>
        ''' <param name="aTemplate">Text holding the syntaxes. Syntaxes are delimited between a leading '@' and trailing '@'</param>
        ''' <param name="aContext">Object holding the info required to evaluate the syntaxes</param>
        ''' <returns>Text with the evaluated syntaxes replaced by their resulting values  </returns>
        ''' <seealso cref="RnD.Model.SubstitutionSyntax.SubstitutionContext"/>
        Function EvaluateSubstitutionSyntax(aTemplate As String, aContext As RnD.Model.SubstitutionSyntax.SubstitutionContext) As String

#End Region


#Region "Evaluate Lifecycle"

        ''' <summary>
        ''' Executes the lifecycle of a customization object
        ''' </summary>
        ''' <param name="aCustomizationObject">Customization object to execute the lifecycle on</param>
        ''' <param name="aEventData">Event data driving the execution of the lifecycle</param>
        ''' <remarks></remarks>
        Sub EvaluateLifecycle(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventData As IEventData)

        ''' <summary>
        ''' Executes the lifecycle of a customization object
        ''' </summary>
        ''' <param name="aCustomizationObject">Customization object to execute the lifecycle on</param>
        ''' <remarks></remarks>
        Sub EvaluateLifecycle(aCustomizationObject As ICustomizationObjectWithLifeCycle)
#End Region


#Region "Get Attribute"

        ''' <summary>
        ''' Gets the attribute with the given short description
        ''' </summary>
        ''' <param name="aShortDescription">The short description of the attribute to get</param>
        ''' <returns>Attribute instance if found, Nothing otherwise</returns>
        Function GetAttribute(aShortDescription As String) As IAttribute

#End Region

#Region "Method assignment"

        ''' <summary>
        ''' Assigns Methods to the worksheet, creating a Direct Run worksheet
        ''' </summary>
        ''' <param name="aWorksheetID">The id of worksheet to assign to</param>
        ''' <param name="aMethods">List of methods to assign</param>
        ''' <remarks></remarks>
        Sub AssignMethods(aWorksheetId As System.Decimal, aMethods As List(Of IMethod))

        ''' <summary>
        ''' Assigns a Method to the worksheet, creating a Direct Run worksheet
        ''' </summary>
        ''' <param name="aWorksheetID">The id of worksheet to assign to</param>
        ''' <param name="aRowNr">The RowNr to assign the method to</param>
        ''' <param name="aMethod">The method to assign</param>
        ''' <param name="aFixedPosition">Optional parameter indicating if the layout can move methods</param>
        ''' <remarks></remarks>
        Sub AssignMethod(aWorksheetId As System.Decimal, aRowNr As System.Decimal, aMethod As Model.IMethod, Optional aFixedPosition As NullableBool = NullableBool.Nothing)


        ''' <summary>
        ''' Assigns a sample to the worksheet.
        ''' </summary>
        ''' <param name="aWorksheet">The worksheet instance to assign to</param>
        ''' <param name="aRowNr">The row number to assign at.</param>
        ''' <param name="aSampleId">The id of the sample to assign.</param>
        ''' <remarks>The specifcation of the sample will directly determine how the sample will be assigned.</remarks>
        Sub AssignSample(aWorksheet As Model.IWorksheet, aRowNr As Decimal, aSampleId As Decimal)

#End Region

#Region "Event handling"

        ''' <summary>
        ''' Inserts an event.
        ''' </summary>
        ''' <param name="aEventType">Type of the event</param>
        ''' <remarks>Insert the event with the given type and no object id. If no Event Details are passed, the first
        ''' Event Detail will be filled with a new GUID</remarks>
        Sub InsertEvent(aEventType As EventType, aEventDetails As List(Of KeyValuePair(Of String, Object)))


        ''' <summary>
        ''' Inserts an event.
        ''' </summary>
        ''' <param name="aCustomizationObject">CustomizationObject for which the event is intended</param>
        ''' <param name="aEventType">Type of the event</param>
        ''' <remarks>If no Event Details are passed, the first
        ''' Event Detail will be filled with a new GUID</remarks>
        Sub InsertEvent(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventType As EventType, aEventDetails As List(Of KeyValuePair(Of String, Object)))

        ''' <summary>
        ''' Inserts a timed event.
        ''' </summary>
        ''' <param name="aCustomizationObject">CustomizationObject for which the event is intended</param>
        ''' <param name="aEventType">Type of the event</param>
        ''' <param name="aDateTime">Time at which the event should be fired. Default (Nothing - VB, null - C#) results in last entry as current date.</param>
        ''' <param name="aEventDetails">Details to pass to the raised event</param>
        ''' <remarks></remarks>
        Sub InsertTimedEvent(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventType As EventType, aDateTime? As DateTimeOffset, aEventDetails As List(Of KeyValuePair(Of String, Object)))

        ''' <summary>
        ''' Creates an eventdetail with the given key and value.
        ''' </summary>
        ''' <param name="aKey">Key for the detail</param>
        ''' <param name="aValue">Value for the detail</param>
        ''' <returns>KeyValue pair</returns>
        ''' <remarks>Use this method to create a keyvalue pair to create an eventdetail.</remarks>
        Function CreateEventDetail(aKey As String, aValue As Object) As KeyValuePair(Of String, Object)

        Sub SetWhat(aCustomizationObject As ICustomizationObjectWithLifeCycle, aWhat As String)
#End Region

#Region "Access Right"

        ''' <summary>
        ''' Creates the access right with given access mode
        ''' </summary>
        ''' <param name="aCustomizationObject"></param>
        ''' <param name="aAccessRights"></param>
        Sub CreateAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight))

        ''' <summary>
        ''' Updates the access right with given access mode
        ''' </summary>
        ''' <param name="aCustomizationObject"></param>
        ''' <param name="aAccessRights"></param>
        Sub UpdateAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight))

        ''' <summary>
        ''' Deletes acces rights for the given customization object
        ''' </summary>
        ''' <param name="aCustomizationObject"></param>
        ''' <param name="aAccessRights"></param>
        Sub DeleteAccessRight(aCustomizationObject As ICustomizationObject, aAccessRights As List(Of IAccessRight))

        ''' <summary>
        ''' Create the AccessRight instance
        ''' </summary>
        ''' <param name="aUserProfileId">User Profile Id</param>
        ''' <param name="aAccessType"></param>
        ''' <param name="aTarget"></param>
        ''' <returns></returns>
        Function GetAccesRightInstance(aUserProfileId As Decimal, aAccessType As Common.Enums.AccessRight, aTarget As ICustomizationObject) As IAccessRight

        ''' <summary>
        ''' Grants the current user access rigths on the calling customization object
        ''' </summary>
        ''' <param name="aUserProfile"></param>
        ''' <param name="aAccessType"></param>
        Function GetAccesRightInstance(aUserProfile As IUserProfile, aAccessType As AccessRight) As IAccessRight

        ''' <summary>
        ''' Grants the current user access rigths on the calling customization object
        ''' </summary>
        ''' <param name="aUser"></param>
        ''' <param name="aAccessType"></param>
        Function GetAccesRightInstance(aUser As IUser, aAccessType As AccessRight) As IAccessRight
#End Region

#Region "TestResult"

        ''' <summary>
        ''' Stores a test result
        ''' </summary>
        ''' <param name="aParameter"></param>
        Sub SaveResult(aParameter As IParameter)
#End Region

#Region "CustomFunction"

        ''' <summary>
        ''' Gets the function with the given short description
        ''' </summary>
        ''' <param name="aFunctionIdentifier">The short description of the function to execute</param>
        ''' <returns>Function instance if found</returns>
        ''' <remarks>Throws exception if function is not found</remarks>
        Function GetFunction(Of T As IBaseCustomFunction)(aFunctionIdentifier As String) As T

#End Region

#Region "Customization object history"

        Function GetHistory(aCustomizationObject As ICustomizationObject) As List(Of IAuditEntry)

#End Region

#Region "Customization object history"

        ''' <summary>
        ''' Comments are returned as IAuditEntry lists, the same type as history, and AddComment
        ''' returns an IAuditEntry.
        ''' </summary>
        Function GetComments(aCustomizationObject As ICustomizationObject) As List(Of IAuditEntry)
        Function AddComment(aCustomizationObject As ICustomizationObject, aComment As String) As IAuditEntry


#End Region

#Region "CodeMask"

        ''' <summary>
        ''' Generates a CodeMask string
        ''' </summary>
        ''' <param name="aUniqueCodeMask">The unique codemask.</param>
        ''' <param name="aReferenceDate">The date to use in the custom function token.</param>
        ''' <returns>The code mask variable.</returns>
        Function GenerateCodeMask(aUniqueCodeMask As String, aReferenceDate As DateTimeOffset?, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq", Optional aIsSampleChild As Boolean = False) As String

        ''' <summary>
        ''' Gets the day counter for the given date
        ''' </summary>
        ''' <param name="aReferenceDate">The date for which we get the day counter</param>
        ''' <returns>The day counter</returns>
        Function GetDayCounter(aReferenceDate As DateTimeOffset) As Decimal

        ''' <summary>
        ''' Gets the week counter for the given date
        ''' </summary>
        ''' <param name="aReferenceDate">The date for which we get the week counter</param>
        ''' <returns>The week counter</returns>
        Function GetWeekCounter(aReferenceDate As DateTimeOffset) As Decimal

        ''' <summary>
        ''' Gets the month counter for the given date
        ''' </summary>
        ''' <param name="aReferenceDate">The date for which we get the month counter</param>
        ''' <returns>The month counter</returns>
        Function GetMonthCounter(aReferenceDate As DateTimeOffset) As Decimal

        ''' <summary>
        ''' Gets the year counter for the given date
        ''' </summary>
        ''' <param name="aReferenceDate">The date for which we get the year counter</param>
        ''' <returns>The year counter</returns>
        Function GetYearCounter(aReferenceDate As DateTimeOffset) As Decimal

        ''' <summary>
        ''' Evaluates a codemask string
        ''' </summary>
        ''' <param name="aValue">The value of the codemask to evaluate.</param>
        ''' <param name="aReferenceDate">The date to use in the custom function token.</param>
        ''' <returns>The resolved codemas variable.</returns>
        Function EvaluateCodeMask(aValue As String, aReferenceDate As DateTimeOffset, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq", Optional aIsSampleChild As Boolean = False) As String

#End Region

#Region "Active Instances"

        ''' <summary>
        '''Gets the active worksheets
        ''' </summary>
        ''' <returns>List of active worksheet ids</returns>
        Function GetActiveWorksheets() As List(Of IWorksheet)

        ''' <summary>
        '''Gets the active requests
        ''' </summary>
        ''' <returns>List of active request ids</returns>
        Function GetActiveRequests() As List(Of IRequest)

        ''' <summary>
        '''Gets the active samples
        ''' </summary>
        ''' <returns>List of active sample ids</returns>
        Function GetActiveSamples() As List(Of ISample)


        ''' <summary>
        '''Gets the active worksheet types
        ''' </summary>
        ''' <returns>List of active worksheet Type ids</returns>
        Function GetActiveWorksheetTypes() As List(Of IWorksheetType)

        ''' <summary>
        '''Gets the active plates
        ''' </summary>
        ''' <returns>List of active plate ids</returns>
        <Obsolete("This Function Is obsolete And  will be removed In the Next major version. Use GetPlatesActive instead", False)>
        Function GetActivePlates() As List(Of Decimal)

        ''' <summary>
        '''Gets the active plates
        ''' </summary>
        ''' <returns>List of active plates</returns>
        Function GetPlatesActive() As List(Of IPlate)


        ''' <summary>
        '''Gets the active plate types
        ''' </summary>
        ''' <returns>List of active plate Type ids</returns>
        Function GetActivePlateTypes() As List(Of IPlateType)

#End Region

#Region "Layout framework"

        ''' <summary>
        ''' Gets a layout by the type of the layout
        ''' </summary>
        ''' <returns>List of layouts with the given type</returns>
        Function GetLayoutsByType(aLayoutType As LayoutType) As List(Of ILayout)

        ''' <summary>
        ''' Gets a layout by the id of the layout. 
        ''' </summary>
        ''' <returns>List of layouts with the given type</returns>
        ''' <remarks></remarks>
        Function GetLayout(aLayoutID As Decimal, aLayoutType As LayoutType) As List(Of ILayout)

#End Region

#Region "Status"
        ''' <summary>
        ''' This returns a list, not a single id, so callers must handle an empty list or several
        ''' ids for one short description.
        ''' </summary>
        Function GetStatusID(aStatusShortDescription As String) As List(Of Decimal)


#End Region

#Region "Plate APIs"

        ''' <summary>
        ''' These plate members mirror the members of the same names and signatures on
        ''' IPlateProcedures.
        ''' </summary>
        Function CreatePlate(aShortDescription As String) As IPlate
        Function CreatePlate(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IPlate
        Function GetPlateTypeWell(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColumnNr As Decimal) As IPlateTypeWell
        Sub AssignSampleToPlate(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal)
        Sub AssignSingleSample(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal)
        Sub AssignRequestToPlate(aPlateId As Decimal, aRequestId As Decimal)
        Sub AssignSampleMethodCells(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleMethod As IMethod)
        Sub RemoveSample(aPlateId As Decimal, aRowNr As Decimal, aColumnNr As Decimal)
        Sub RemoveMethodCellsFromPlate(aPlateId As Decimal, aSampleId As Decimal, aRowNr As Decimal, aColumnNr As Decimal)

#End Region

#Region "Document APIs"

        ''' <summary>
        ''' Change the Document status
        ''' </summary>
        ''' <param name="aEntityWithLifecycle"> The Document </param>
        ''' <param name="aStatusId">The status to change to</param>
        ''' <remarks></remarks>
        Sub ChangeStatus(aEntityWithLifecycle As IStatusChangingEntity, aStatusId As Decimal)

#End Region


#Region "RequestType APIs"

        ''' <summary>
        ''' Get the Active RequestTypes
        ''' </summary>
        ''' <remarks></remarks>
        Function GetActiveRequestTypes() As List(Of IRequestType)

#End Region

    End Interface
End Namespace
