' Declares the contracts that pluggable custom functions implement, one interface per extension
' point, covering specification approvers, file parsing, equipment lookup, plate and worksheet
' assignment, formulation calculations, validation, and hooks that run after edits. Most
' interfaces inherit IBaseCustomFunction directly, while the calculation contracts derive from
' ICustomFunctionCalculationBase or IInfoFieldCustomCalculation. The interfaces hold no state and
' impose no call order on each other: a host passes model objects in and uses what comes back.
' Several hooks take an object and return one of the same type, so an implementation may hand back
' the passed instance or a different one.
Imports System.Web.Http.OData.Query
Imports RnD.Common.CustomFunctions
Imports RnD.Model

Namespace CustomFunctionTypes

    Public Interface ICustomSpecificationApprovers
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Receives the specification, the status transition as two decimal status values, and the
        ''' current list of user approvals. It returns a list of the same element type, so an
        ''' implementation can filter, extend or replace the approvers for that transition.
        ''' </summary>
        Function Execute(aSpecification As ISpecification, aStatusFrom As Decimal, aStatusTo As Decimal, aUserIds As List(Of IUserCustomApproval)) As List(Of IUserCustomApproval)
    End Interface

    Public Interface ICustomUniconnectFileParser
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Text form of the parser: the whole file content arrives already read as a string, along
        ''' with the database name, file name and source folder path, and a string comes back.
        ''' </summary>
        Function Execute(aFileContent As String, aDatabaseName As String, aFileName As String, aSourceFolderPath As String) As String
    End Interface

    Public Interface ICustomUniconnectFileParserEncoded
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Byte-array counterpart of the string parser, so the implementation decodes the content
        ''' itself; the other arguments and the string result match.
        ''' </summary>
        Function Execute(aFileContent As Byte(), aDatabaseName As String, aFileName As String, aSourceFolderPath As String) As String
    End Interface

    Public Interface ICustomUnilinkOperation
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Has no return value, so any outcome surfaces only through the passed object or side
        ''' effects. Input values arrive as a name-to-Object dictionary, and the implementation must
        ''' cast each one.
        ''' </summary>
        Sub Execute(aCustomizationObject As ICustomizationObject, aInputValues As Dictionary(Of String, Object))
    End Interface

    Public Interface IEquipmentsForMethod
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Returns IEnumerable, which may be a lazy sequence, so enumerating it twice can repeat
        ''' the work; the method-cell variant below follows the same pattern.
        ''' </summary>
        Function GetEquipmentsForMethod(aMethod As IMethod) As IEnumerable(Of IEquipment)
    End Interface

    Public Interface IEquipmentsForMethodCell
        Inherits IBaseCustomFunction
        Function GetEquipmentsForMethodCell(aMethodCell As IMethodCell) As IEnumerable(Of IEquipment)
    End Interface

    Public Interface IEvaluatePlanFrequency
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Passes a time zone id with the plannable entity, so date handling during frequency
        ''' evaluation can use that zone; nothing is returned.
        ''' </summary>
        Sub EvaluatePlanFrequency(aEntity As Model.BaseTypes.ICustomizationPlannableEntity, aTimeZoneId As Common.TimeZone.TimeZoneId)
    End Interface

    Public Interface IFillingPatternCustomFunction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Looks up a plate by its decimal id and returns the filling pattern as an IPlateHeader.
        ''' </summary>
        Function GetPlateFillingPattern(aPlateId As Decimal) As IPlateHeader
    End Interface

    Public Interface IFixedPositionSetting
        Inherits IBaseCustomFunction
        Sub Execute(aWorkSheetId As Decimal, aMethod As IMethod)
    End Interface

    Public Interface IFormulaWorkbenchCustomCalculation
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Positional arguments arrive as untyped Objects together with the request, the current
        ''' formulation material and the calculated parameter; the result is an IValueType rather
        ''' than a raw number.
        ''' </summary>
        Function Execute(aArguments As List(Of Object), aRequest As IRequest, aCurrentMaterial As Model.FWB.IFormulationMaterial, aCalculatedParameter As Model.FWB.IFormulationCalculatedParameter) As IValueType
    End Interface

    Public Interface IFormulationBuilderAttributeStyling
        Inherits IBaseCustomFunction
        Function GetStyleForAttributeValue(aValue As String) As Model.FWB.FormulationBuilderAttributeStyling
    End Interface

    Public Interface IFormulationSaveToSpecificationHandler
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Receives both the formulation materials and the BOM items already on the specification,
        ''' so an implementation can compare the two lists against the header.
        ''' </summary>
        Sub SaveToSpecificationBomItems(aHeader As Model.EF.RndvBomHeader, aMaterials As List(Of Model.FWB.IFormulationMaterial), aBomItemsFromSpec As List(Of Model.EF.RndvBomItem))
    End Interface

    Public Interface IFwbLoadDefaultSolverSettingsHandler
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' The argument is typed as ICustomizationObject, not IRequest, but the result is an
        ''' IRequest carrying the default solver settings.
        ''' </summary>
        Function LoadDefaultSolverSettings(aRequest As ICustomizationObject) As IRequest
    End Interface

    Public Interface IGenericFunction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Two overloads, one taking a JSON string and one taking a customization object; both
        ''' return an untyped Object that callers must cast.
        ''' </summary>
        Function Execute(aJson As String) As Object
        Function Execute(aCustomizationObject As ICustomizationObject) As Object
    End Interface

    Public Interface IGetPlateForMethods
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Maps methods to plates plus their plate types; the request and sample variants below
        ''' return the same PlatesAndPlateTypes, and IGetRequestsForPlate maps in the opposite
        ''' direction.
        ''' </summary>
        Function Execute(aMethods As List(Of IMethod)) As PlatesAndPlateTypes
    End Interface

    Public Interface IGetPlateForRequests
        Inherits IBaseCustomFunction
        Function Execute(aRequests As List(Of IRequest)) As PlatesAndPlateTypes
    End Interface

    Public Interface IGetPlateForSamples
        Inherits IBaseCustomFunction
        Function Execute(aSample As List(Of ISample)) As PlatesAndPlateTypes
    End Interface

    Public Interface IGetRequestsForPlate
        Inherits IBaseCustomFunction
        Function Execute(aPlates As List(Of IPlate)) As RequestsAndRequestTypes
    End Interface

    Public Interface IGetSamplesForPlate
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Addresses a single well by plate id, row number and column number, and returns the
        ''' Samples found there.
        ''' </summary>
        Function Execute(aPlateId As Decimal, aRowNumber As Decimal, aColumnNumber As Decimal) As Samples
    End Interface

    Public Interface IGetWorksheetsForMethod
        Inherits IBaseCustomFunction
        Function Execute(aMethods As List(Of IMethod)) As WorksheetsAndWorksheetTypes
    End Interface

    Public Interface IHandleMeasurementRanges
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' All four limit handlers share one signature: each takes the input value, the measurement
        ''' ranges and the method cell, and returns the decimal value for its limit case (low
        ''' detection, low determination, high determination, high detection).
        ''' </summary>
        Function GetValueOnLowDetectionLimit(aInputValue As Decimal, aMeasurementRanges As IMeasurementRanges, aMethodCell As IMethodCell) As Decimal
        Function GetValueOnLowDeterminationLimit(aInputValue As Decimal, aMeasurementRanges As IMeasurementRanges, aMethodCell As IMethodCell) As Decimal
        Function GetValueOnHighDeterminationLimit(aInputValue As Decimal, aMeasurementRanges As IMeasurementRanges, aMethodCell As IMethodCell) As Decimal
        Function GetValueOnHighDetectionLimit(aInputValue As Decimal, aMeasurementRanges As IMeasurementRanges, aMethodCell As IMethodCell) As Decimal
    End Interface

    ''' <summary>
    ''' Generic over T, so the ValidationResult is typed to the same context object that was passed
    ''' in; the info field is identified by id plus node number.
    ''' </summary>
    Public Interface IInfoFieldValidationFunction(Of T As ICustomizationObject)
        Inherits IBaseCustomFunction
        Function Execute(aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, aContext As T) As Common.Model.ValidationResult(Of T)
    End Interface

    Public Interface IInitialUserProfileFunction
        Inherits IBaseCustomFunction
        Function GetInitialUserProfiles() As List(Of IUserProfile)
    End Interface

    Public Interface IIntegrationFunction
        Inherits IBaseCustomFunction
        Sub Execute(aIntegrationObject As Common.Model.IntegrationObject)
    End Interface

    Public Interface IMethodCellCustomCalculation
        Inherits ICustomFunctionCalculationBase
        ''' <summary>
        ''' Inherits ICustomFunctionCalculationBase instead of IBaseCustomFunction. It takes
        ''' positional arguments, the method and the cell being calculated, and returns a
        ''' MethodCellCustomCalculationResult.
        ''' </summary>
        Function Execute(aArguments As List(Of Object), aMethod As IMethod, aCalculatedCell As IMethodCell) As MethodCellCustomCalculationResult
    End Interface

    Public Interface INumericInfoFieldCustomCalculationFuncion
        Inherits IInfoFieldCustomCalculation
        ''' <summary>
        ''' Returns a nullable Double, so Nothing can stand for no value. The string calculation
        ''' variant further down takes the same arguments and returns a String.
        ''' </summary>
        Function Execute(aArguments As List(Of Object), aInfoCard As IInfoCard, aCalculatedInfoField As IInfoField) As Double?
    End Interface

    Public Interface INutritionalConfiguration
        Inherits IBaseCustomFunction
        Function GetNutritionalParameterProfileGrid(aSpecificationHeader As ISpecification, aParameterProfileGridInfoFields As List(Of IInfoFieldDefinition)) As Model.Belmebex.NutritionalGridConfiguration
    End Interface

    Public Interface IOverrideParameterSpecs
        Inherits IBaseCustomFunction
        Function GetOverridenParameterSpecs(aParameter As IParameter) As Common.Interfaces.ISpecValues
    End Interface

    Public Interface IParameterProfileGridValidationFunction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Numeric cells compare nullable Double old and new values, and string cells compare
        ''' strings. Attributes pass the IAttribute where the others pass a property name. Every
        ''' method receives the parameter specification, field and card, and returns a
        ''' ValidationResult.
        ''' </summary>
        Function ValidateNumericCell(aNewValue As Double?, aOldValue As Double?, aPropertyName As String, aParameterSpecification As IParameterSpecification, aInfoField As IInfoField, aInfoCard As IInfoCard) As Common.Model.ValidationResult
        Function ValidateStringCell(aNewValue As String, aOldValue As String, aPropertyName As String, aParameterSpecification As IParameterSpecification, aInfoField As IInfoField, aInfoCard As IInfoCard) As Common.Model.ValidationResult
        Function ValidateAttribute(aNewValue As String, aOldValue As String, aAttribute As IAttribute, aParameterSpecification As IParameterSpecification, aInfoField As IInfoField, aInfoCard As IInfoCard) As Common.Model.ValidationResult
    End Interface

    Public Interface IPlateAssignmentStyle
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' The assignment, data-entry and validation style hooks share this signature: plate
        ''' details and the plate id go in, and plate details come back, either the same instance or
        ''' a replacement.
        ''' </summary>
        Function ResolveStyle(aPlateDetails As IPlateDetailsData, aPlateId As Decimal) As IPlateDetailsData
    End Interface

    Public Interface IPlateCommonFunctions
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Identifies the plate by id, type and type version, and adds row and column numbers plus
        ''' a manual-assignment flag. GetPlateFreeWells drops row and column and returns the wells
        ''' themselves rather than a count.
        ''' </summary>
        Function GetPlateFreeWellsCount(aPlateId As Decimal, aPlateType As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColNr As Decimal, aManualAssign As Boolean) As Integer
        Function GetPlateFreeWells(aPlateId As Decimal, aPlateType As Decimal, aPlateTypeVersion As Decimal, aManualAssign As Boolean) As List(Of IPlateTypeWell)
        ''' <summary>
        ''' Returns decimal ids for the control samples configured on a given plate type version.
        ''' </summary>
        Function GetConfigControlSamples(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal) As List(Of Decimal)
    End Interface

    Public Interface IPlateDataEntryStyle
        Inherits IBaseCustomFunction
        Function ResolveStyle(aPlateDetails As IPlateDetailsData, aPlateId As Decimal) As IPlateDetailsData
    End Interface

    Public Interface IPlateHeaderCustomFunction
        Inherits IBaseCustomFunction
        Function GetPlateHeader(aPlateId As Decimal) As IPlateHeader
        Function GetPlateTypeHeader(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal) As IPlateHeader
    End Interface

    Public Interface IPlateMethodAssignment
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Overloaded to take either a plate short description or an IPlate. The OnCreation method
        ''' is a separate entry point for methods assigned when a plate is created.
        ''' </summary>
        Sub EvaluateAssignMethodsToPlate(aPlateShortDescription As String, aMethodList As List(Of IMethod))
        Sub EvaluateAssignMethodsToPlate(aPlate As IPlate, aMethodList As List(Of IMethod))
        Sub EvaluateMethodsAssignedToPlateOnCreation(aPlateShortDescription As String, aMethodList As List(Of IMethod))
    End Interface

    Public Interface IPlateRequestAssignment
        Inherits IBaseCustomFunction
        Sub AssignRequestsToPlate(aPlateShortDescription As String, aRequestList As List(Of IRequest))
    End Interface

    Public Interface IPlateSampleAssignment
        Inherits IBaseCustomFunction
        Sub AssignSamplesToPlate(aPlateShortDescription As String, aSampleList As List(Of ISample))
        ''' <summary>
        ''' Targets one well and returns an ISampleToPlateValidationResult, unlike the bulk call
        ''' above. AssignSampleToPlate then takes a single sample id with a manual-assignment flag
        ''' and returns nothing.
        ''' </summary>
        Function AssignValidatedSamplesToPlate(aPlateID As Decimal, aPlateWell As IPlateTypeWell, aSampleList As List(Of ISample)) As ISampleToPlateValidationResult
        Sub AssignSampleToPlate(aPlateID As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal, aManualAssign As Boolean)
    End Interface

    Public Interface IPlateSampleRemoval
        Inherits IBaseCustomFunction
        Sub RemoveSampleFromPlate(aPlateShortDescription As String, aSample As Decimal)
    End Interface

    Public Interface IPlateValidationStyle
        Inherits IBaseCustomFunction
        Function ResolveStyle(aPlateDetails As IPlateDetailsData, aPlateId As Decimal) As IPlateDetailsData
    End Interface

    Public Interface IPlatesToRequestAssignment
        Inherits IBaseCustomFunction
        Sub AssignPlatesToRequest(aRequestId As Decimal, aPlateList As List(Of IPlate))
    End Interface

    Public Interface IPostBomEditAction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Every post-BOM-edit hook returns an IInfoCard, so the card handed back after a header
        ''' edit, item edit, addition, removal or reorder may differ from the one passed in. Item
        ''' edits are overloaded by property name or by IAttribute.
        ''' </summary>
        Function OnBomHeaderEdited(aEditedBomHeader As Model.Belmebex.ISpecificationBomHeader, aEditedPropertyName As String, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnBomItemEdited(aEditedBomItem As Model.Belmebex.ISpecificationBomItem, aEditedPropertyName As String, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnBomItemEdited(aEditedBomItem As Model.Belmebex.ISpecificationBomItem, aEditedAttribute As IAttribute, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnBomItemsAdded(aAddedBomItems As List(Of Model.Belmebex.ISpecificationBomItem), aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnBomItemRemoved(aRemovedBomItem As Model.Belmebex.ISpecificationBomItem, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        ''' <summary>
        ''' aNewIndex is the reordered item's target position as an Integer.
        ''' </summary>
        Function OnBomItemOrderChanged(aReorderedItem As Model.Belmebex.ISpecificationBomItem, aNewIndex As Integer, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
    End Interface

    Public Interface IPostComponentListEditAction
        Inherits IBaseCustomFunction
        Function OnComponentEdited(aEditedSpecificationComponent As ISpecificationComponent, aEditedPropertyName As String, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnComponentEdited(aEditedSpecificationComponent As ISpecificationComponent, aEditedAttribute As IAttribute, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnComponentsAdded(aAddedComponents As List(Of ISpecificationComponent), aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnComponentRemoved(aRemovedComponent As ISpecificationComponent, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnComponentOrderChanged(aReorderedComponent As ISpecificationComponent, aNewIndex As Integer, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        ''' <summary>
        ''' Allergen hooks receive the parent component along with the added or removed allergen,
        ''' and return the card just as the component hooks do.
        ''' </summary>
        Function OnAllergenAdded(aParentComponent As ISpecificationComponent, aAddedAllergen As Model.Belmebex.IAllergen, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnAllergenRemoved(aParentComponent As ISpecificationComponent, aRemovedAllergen As Model.Belmebex.IAllergen, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
    End Interface

    Public Interface IPostInfofieldEditAction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' The single-field post-edit hook: it takes the edited field and its card, and returns the
        ''' card to use afterwards.
        ''' </summary>
        Function Execute(aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
    End Interface

    Public Interface IPostPPSGEditAction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Same overload pattern as the BOM and component hooks, applied to parameter specification
        ''' items.
        ''' </summary>
        Function OnPPSGItemEdited(aEditedPPSGItem As IParameterSpecification, aEditedPropertyName As String, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnPPSGItemEdited(aEditedPPSGItem As IParameterSpecification, aEditedAttribute As IAttribute, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnPPSGItemsAdded(aAddedPPSGItems As List(Of IParameterSpecification), aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnPPSGItemRemoved(aRemovedPPSGItem As IParameterSpecification, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
        Function OnItemOrderChanged(aReorderedItem As IParameterSpecification, aNewIndex As Integer, aInfoField As IInfoField, aInfoCard As IInfoCard) As IInfoCard
    End Interface

    Public Interface IResultValidationParameterFilterAndDesign
        Inherits IBaseCustomFunction
        Function GetUserAttributesForResultValidation(aUserId As Decimal) As IEnumerable(Of String)
    End Interface

    Public Interface ISampleToPlateAssignmentValidation
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Returns a Boolean verdict for placing one sample into one well of one plate.
        ''' </summary>
        Function Validate(aPlateId As Decimal, aPlateTypeWell As IPlateTypeWell, aSample As ISample) As Boolean
    End Interface

    Public Interface ISpecificationAccessRightFunctions
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Identifies the source and target specifications each by an id and version pair; nothing
        ''' is returned.
        ''' </summary>
        Sub UpdateAccessRights(aSourceSpecId As Decimal, aSourceSpecVersion As Decimal, aTargetSpecId As Decimal, aTargetSpecVersion As Decimal)
    End Interface

    Public Interface ISpecificationApprovalAuthorization
        Inherits IBaseCustomFunction
        Function CanEditApproval(aSpecification As ISpecification, aUser As IUser) As Boolean
    End Interface

    Public Interface ISpecificationPlantInitializer
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Takes info card and field ids with their node numbers plus the specification id and
        ''' version. The nullable Decimal result lets Nothing be returned when no value applies.
        ''' </summary>
        Function Initialize(aInfoCardId As Decimal, aInfoCardNode As Decimal, aInfoFieldId As Decimal, aInfoFieldNode As Decimal, aSpecId As Decimal, aSpecVersion As Decimal) As Decimal?
    End Interface

    Public Interface IStringInfoFieldCustomCalculationFuncion
        Inherits IInfoFieldCustomCalculation
        Function Execute(aArguments As List(Of Object), aInfoCard As IInfoCard, aCalculatedInfoField As IInfoField) As String
    End Interface

    Public Interface ITaskKeyDefaultValueFunction
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Takes no arguments and returns the default task key as a string.
        ''' </summary>
        Function Execute() As String
    End Interface

    Public Interface ITestPlanAssignment
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' queryOptions is optional here and defaults to Nothing, whereas GetSearchResults requires
        ''' it. The object type and args string are passed to every lookup in this interface.
        ''' </summary>
        Function GetAssignableParameterProfiles(type As Common.Enums.ObjectType, args As String, Optional queryOptions As ODataQueryOptions(Of Common.Interfaces.ITestPlanItem) = Nothing) As List(Of Common.Interfaces.ITestPlanItem)
        Function GetChildParameterDefinitions(parentItem As Common.Interfaces.ITestPlanItem, type As Common.Enums.ObjectType, args As String) As List(Of Common.Interfaces.ITestPlanItem)
        Function GetChildMethodDefinitions(parentItem As Common.Interfaces.ITestPlanItem, type As Common.Enums.ObjectType, args As String) As List(Of Common.Interfaces.ITestPlanItem)
        Function GetSearchResults(type As Common.Enums.ObjectType, args As String, queryOptions As ODataQueryOptions(Of Common.Interfaces.ITestPlanItem), showMethods As Boolean) As List(Of Common.Interfaces.ITestPlanItem)
        ''' <summary>
        ''' Accepts an array of decimal ids, so a single call can assign the same item list to
        ''' several objects of the given type.
        ''' </summary>
        Sub AssignTestPlan(type As Common.Enums.ObjectType, ids As Decimal(), assignedItems As List(Of Common.Interfaces.ITestPlanItem))
    End Interface

    Public Interface ITimeBasedEventScheduler
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Scheduling takes a time zone, but removal identifies the task by event id, execution
        ''' date and database name alone.
        ''' </summary>
        Sub ScheduleTask(aEventId As Decimal, aExecutionDate As DateTimeOffset, aDatabaseName As String, aDescription As String, aTimeZoneId As Common.TimeZone.TimeZoneId)
        Sub RemoveTask(aEventId As Decimal, aExecutionDate As DateTimeOffset, aDatabaseName As String)
    End Interface

    Public Interface IValidationFunction(Of T As ICustomizationObject)
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Generic over T like the info-field validator, so the returned ValidationResult is typed
        ''' to the passed context; the object is identified by a decimal id.
        ''' </summary>
        Function Execute(aObjectId As Decimal, aContext As T) As Common.Model.ValidationResult(Of T)
    End Interface

    Public Interface IWorksheetMethodAssignment
        Inherits IBaseCustomFunction
        ''' <summary>
        ''' Worksheets are addressed by short description. The OnCreation method is a separate entry
        ''' point for methods assigned when a worksheet is created.
        ''' </summary>
        Sub AssignMethodsToWorksheet(aWorksheetShortDescription As String, aMethodList As List(Of IMethod))
        Sub EvaluateMethodsAssignedToWorksheetOnCreation(aWorksheetShortDescription As String, aMethodList As List(Of IMethod))
    End Interface

    Public Interface IWorksheetMethodRemoval
        Inherits IBaseCustomFunction
        Sub RemoveMethodFromWorksheet(aWorksheetShortDescription As String, aMethod As IMethod)
    End Interface

    Public Interface IWorkspaceFiltering
        Inherits IBaseCustomFunction
        Function GetAvailableWorkspaces() As List(Of Common.Model.WorkspaceDropdownObjectDTO)
    End Interface

End Namespace
