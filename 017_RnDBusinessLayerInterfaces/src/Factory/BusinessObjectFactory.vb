' Defines the contracts through which callers reach the business layer. One large interface
' exposes a read-only property for each service, repository or helper, plus SaveChanges to persist
' the work done through them. The hierarchy runs from IObjectFactory to IBusinessObjectFactory,
' then to IEventAwareObjectFactory and ITransactionalObjectFactory, with ISaveableObjectFactory as
' a separate branch, so any of these can be passed where IBusinessObjectFactory is expected. The
' event-aware level splits saving from event processing, and the transactional level adds
' BeginTransaction plus flags that suppress disposal or saving. Because IBusinessObjectFactory
' also inherits IDisposable, a factory is disposed when its work ends.
Imports BLL = RnD.BusinessLayer

Namespace Factory

    ''' <summary>
    ''' Business Object Factory Interface
    ''' </summary>
    Public Interface IBusinessObjectFactory
        Inherits IDisposable, IObjectFactory


        ''' <summary>
        ''' Every member of IBusinessObjectFactory except SaveChanges is a ReadOnly property, so
        ''' callers can obtain these services through the factory but can never replace them.
        ''' Whether a property hands out a fresh or a shared instance is up to the implementing
        ''' class.
        ''' </summary>
        ReadOnly Property ActionBar() As BLL.Interfaces.ActionBar.IActionBar

        ReadOnly Property EmailSender() As SendEmail.IEmailSender
        ''' <summary>
        ''' Many areas come as singular and plural pairs, such as TaskDefinition and TaskDefinitions
        ''' or TaskKey and TaskKeys. The two members of a pair return distinct interface types, so
        ''' code that needs both must read both properties.
        ''' </summary>
        ReadOnly Property TaskDefinition() As BLL.Interfaces.TaskDefinition.ITaskDefinition
        ReadOnly Property TaskDefinitions() As BLL.Interfaces.TaskDefinition.ITaskDefinitions
        ReadOnly Property TaskKey() As BLL.Interfaces.TaskDefinition.ITaskKey
        ReadOnly Property TaskKeys() As BLL.Interfaces.TaskDefinition.ITaskKeys
        ReadOnly Property TaskTypes() As BLL.Interfaces.TaskDefinition.ITaskTypes
        ReadOnly Property TaskSelectDialog() As BLL.Interfaces.Task.ITaskSelectDialog
        ReadOnly Property Status() As BLL.Interfaces.LifeCycle.IStatus
        ReadOnly Property StatusTransitions() As BLL.Interfaces.LifeCycle.IStatusTransitions
        ReadOnly Property StatusTransition() As BLL.Interfaces.LifeCycle.IStatusTransition
        ReadOnly Property LifeCycle() As BLL.Interfaces.LifeCycle.ILifeCycle
        ReadOnly Property LifeCycles() As BLL.Interfaces.LifeCycle.ILifeCycles
        ReadOnly Property Statuses() As BLL.Interfaces.LifeCycle.IStatuses
        ''' <summary>
        ''' Request starts a group that is repeated in similar form for Worksheet, Plate, Workflow
        ''' and Sample: the entity, its collection, attributes, access rights, info cards and info
        ''' fields each get a separate property. Adding an aspect to one area therefore means adding
        ''' another property here, and every implementing class must supply it.
        ''' </summary>
        ReadOnly Property Request() As BLL.Interfaces.Request.IRequest
        ReadOnly Property RequestAccessRights() As BLL.Interfaces.Request.IRequestAccessRights
        ReadOnly Property RequestAttributes() As BLL.Interfaces.Request.IRequestAttributes
        ReadOnly Property RequestInfoCardAccessRights() As BLL.Interfaces.Request.IRequestInfoCardAccessRights
        ReadOnly Property RequestInfoCards() As BLL.Interfaces.Request.IRequestInfoCards
        ReadOnly Property RequestInfoField() As BLL.Interfaces.Request.IRequestInfoField
        ReadOnly Property RequestSpreadSheetInfoField() As BLL.Interfaces.Request.IRequestSpreadSheetInfoField
        ReadOnly Property RequestParameterProfiles() As BLL.Interfaces.Request.IRequestParameterProfiles
        ReadOnly Property Requests() As BLL.Interfaces.Request.IRequests
        ReadOnly Property RequestTemplate() As BLL.Interfaces.RequestTemplate.IRequestTemplate
        ReadOnly Property RequestTemplateAttributes() As IRequestTemplateAttributes
        ReadOnly Property RequestTemplateAccessRights() As IRequestTemplateAccessRights
        ReadOnly Property RequestTemplates() As BLL.Interfaces.RequestTemplate.IRequestTemplates
        ReadOnly Property RequestTemplateInfoProfile() As IRequestTemplateInfoProfile
        ReadOnly Property RequestTemplateInfoProfileAttributes() As IRequestTemplateInfoProfileAttributes
        ReadOnly Property RequestTemplateInfoProfiles() As IRequestTemplateInfoProfiles
        ReadOnly Property RequestTemplateSampleType() As IRequestTemplateSampleType
        ReadOnly Property RequestTemplateSampleTypes() As IRequestTemplateSampleTypes
        ReadOnly Property SchedulerTemplate() As BLL.Interfaces.SchedulerTemplate.ISchedulerTemplate
        ReadOnly Property SchedulerTemplates() As BLL.Interfaces.SchedulerTemplate.ISchedulerTemplates
        ReadOnly Property Protocol() As BLL.Interfaces.Protocol.IProtocol
        ReadOnly Property Protocols() As BLL.Interfaces.Protocol.IProtocols
        ReadOnly Property Location() As BLL.Interfaces.Location.ILocation
        ReadOnly Property Locations() As BLL.Interfaces.Location.ILocations
        ReadOnly Property LocationType() As BLL.Interfaces.Location.ILocationType
        ReadOnly Property LocationLink() As BLL.Interfaces.Location.ILocationLinks
        ReadOnly Property ConditionSet() As BLL.Interfaces.ConditionSet.IConditionSet

        ''' <summary>
        ''' Worksheet and Plate have matching sets of members, down to a SpreadSheetInfoField each,
        ''' but every one is typed in its own namespace. A Worksheet member cannot stand in for the
        ''' Plate member of the same name.
        ''' </summary>
        ReadOnly Property Study() As BLL.Interfaces.Study.IStudy
        ReadOnly Property Studies() As BLL.Interfaces.Study.IStudies
        ReadOnly Property Worksheet() As BLL.Interfaces.Worksheet.IWorksheet
        ReadOnly Property WorksheetInfoCards() As BLL.Interfaces.Worksheet.IWorksheetInfoCards
        ReadOnly Property Worksheets() As BLL.Interfaces.Worksheet.IWorksheets
        ReadOnly Property WorksheetAccessRights() As BLL.Interfaces.Worksheet.IWorksheetAccessRights
        ReadOnly Property WorksheetAttributes() As BLL.Interfaces.Worksheet.IWorksheetAttributes
        ReadOnly Property WorksheetInfoFields() As BLL.Interfaces.Worksheet.IWorksheetInfoField
        ReadOnly Property WorksheetSpreadSheetInfoField() As BLL.Interfaces.Worksheet.IWorksheetSpreadSheetInfoField

        ReadOnly Property Plate() As BLL.Interfaces.Plate.IPlate
        ReadOnly Property PlateAssignProcedures() As BLL.Interfaces.Plate.IPlateAssignProcedure
        ReadOnly Property PlateInfoCards() As BLL.Interfaces.Plate.IPlateInfoCards
        ReadOnly Property Plates() As BLL.Interfaces.Plate.IPlates
        ReadOnly Property PlateAccessRights() As BLL.Interfaces.Plate.IPlateAccessRights
        ReadOnly Property PlateAttributes() As BLL.Interfaces.Plate.IPlateAttributes
        ReadOnly Property PlateInfoFields() As BLL.Interfaces.Plate.IPlateInfoField
        ReadOnly Property PlateSpreadSheetInfoField() As BLL.Interfaces.Plate.IPlateSpreadSheetInfoField

        ''' <summary>
        ''' The Workflow group has no plural collection property, unlike Request, Worksheet, Plate
        ''' and Sample.
        ''' </summary>
        ReadOnly Property Workflow() As BLL.Interfaces.Workflow.IWorkflow
        ReadOnly Property WorkflowAccessRights() As BLL.Interfaces.Workflow.IWorkflowAccessRights
        ReadOnly Property WorkflowInfoCards() As BLL.Interfaces.Workflow.IWorkflowInfoCards
        ReadOnly Property WorkflowInfoCardAccessRights() As BLL.Interfaces.Workflow.IWorkflowInfoCardAccessRights
        ReadOnly Property WorkflowInfoField() As BLL.Interfaces.Workflow.IWorkflowInfoField
        ReadOnly Property WorkflowAttributes() As BLL.Interfaces.Workflow.IWorkflowAttributes

        ReadOnly Property Price() As BLL.Interfaces.Pricebook.IPrice
        ReadOnly Property Prices() As BLL.Interfaces.Pricebook.IPrices
        ReadOnly Property PriceAttributes() As BLL.Interfaces.Pricebook.IPriceAttributes

        ''' <summary>
        ''' SchedulerEvent, SchedulerEventInfoCard, SchedulerEventInfoField and
        ''' SchedulerEventPlanner all sit under the Scheduler namespace but return separate
        ''' interfaces. A caller needing several of them reads several properties.
        ''' </summary>
        ReadOnly Property Scheduler() As BLL.Interfaces.Scheduler.IScheduler
        ReadOnly Property SchedulerEvent() As BLL.Interfaces.Scheduler.ISchedulerEvent
        ReadOnly Property Schedulers() As BLL.Interfaces.Scheduler.ISchedulers
        ReadOnly Property SchedulerEventInfoCard() As BLL.Interfaces.Scheduler.ISchedulerEventInfoCards
        ReadOnly Property SchedulerEventInfoField() As BLL.Interfaces.Scheduler.ISchedulerEventInfoField
        ReadOnly Property SchedulerEventPlanner() As BLL.Interfaces.Scheduler.ISchedulerEventAdvancedPlanner

        ReadOnly Property Sample() As BLL.Interfaces.Sample.ISample
        ReadOnly Property SampleAccessRights() As BLL.Interfaces.Sample.ISampleAccessRights
        ReadOnly Property SchedulerAccessRights() As BLL.Interfaces.Scheduler.ISchedulerAccessRights
        ReadOnly Property SampleAttributes() As BLL.Interfaces.Sample.ISampleAttributes
        ReadOnly Property SampleInfoCards() As BLL.Interfaces.Sample.ISampleInfoCards
        ReadOnly Property SampleInfoField() As BLL.Interfaces.Sample.ISampleInfoField
        ReadOnly Property SampleSpreadSheetInfoField() As BLL.Interfaces.Sample.ISampleSpreadSheetInfoField
        ReadOnly Property SampleParameterGroups() As BLL.Interfaces.Sample.ISampleParameterGroups
        ReadOnly Property SampleParameterGroupAttributes() As BLL.Interfaces.Sample.ISampleParameterGroupAttributes
        ReadOnly Property SampleParameterGroupAccessRights() As BLL.Interfaces.Sample.ISampleParameterGroupAccessRights
        ReadOnly Property SampleInfoCardAccessRights() As BLL.Interfaces.Sample.ISampleInfoCardAccessRights
        ReadOnly Property SampleInfoCardAttributes() As BLL.Interfaces.Sample.ISampleInfoCardAttributes
        ReadOnly Property RequestInfoCardAttributes() As BLL.Interfaces.Request.IRequestInfoCardAttributes
        ReadOnly Property WorksheetInfoCardAccessRights() As BLL.Interfaces.Worksheet.IWorksheetInfoCardAccessRights

        ReadOnly Property PlateInfoCardAccessRights() As BLL.Interfaces.Plate.IPlateInfoCardAccessRights
        ReadOnly Property PlateInfoCardAttributes() As BLL.Interfaces.Plate.IPlateInfoCardAttributes

        ReadOnly Property WorksheetInfoCardAttributes() As BLL.Interfaces.Worksheet.IWorkSheetInfoCardAttributes


        ReadOnly Property SampleParameterMethods() As BLL.Interfaces.Sample.ISampleParameterMethods
        ReadOnly Property SampleParameters() As BLL.Interfaces.Sample.ISampleParameters
        ReadOnly Property SampleResultValidation() As BLL.Interfaces.Sample.ISampleResultValidation
        ReadOnly Property SampleParameterAttributes() As BLL.Interfaces.Sample.ISampleParameterAttributes
        ReadOnly Property SampleParameterAccessRights() As BLL.Interfaces.Sample.ISampleParameterAccessRights
        ReadOnly Property SampleParameterMethodAttributes() As BLL.Interfaces.Sample.ISampleParameterMethodAttributes
        ReadOnly Property SampleParameterMethodAccessRights() As BLL.Interfaces.Sample.ISampleParameterMethodAccessRights

        ReadOnly Property SampleParametersSpecs() As BLL.Interfaces.Sample.ISampleParametersSpecs
        ReadOnly Property Samples() As BLL.Interfaces.Sample.ISamples
        ReadOnly Property SampleMethodCells() As BLL.Interfaces.Sample.ISampleMethodCells
        ReadOnly Property SampleSpreadSheetMethodCell() As BLL.Interfaces.Sample.ISampleSpreadSheetMethodCell
        ReadOnly Property SampleType() As BLL.Interfaces.SampleType.ISampleType
        ReadOnly Property SampleTypeParameterDefinition() As BLL.Interfaces.SampleType.ISampleTypeParameterDefinition
        ReadOnly Property SampleTypeParameterProfile() As BLL.Interfaces.SampleType.ISampleTypeParameterProfile
        ReadOnly Property SampleTypeParameterDefinitions() As BLL.Interfaces.SampleType.ISampleTypeParameterDefinitions
        ReadOnly Property SampleTypeMethodDefinitions() As BLL.Interfaces.SampleType.ISampleTypeMethodDefinitions
        ReadOnly Property SampleTypeMethodDefinition() As BLL.Interfaces.SampleType.ISampleTypeMethodDefinition
        ReadOnly Property SampleTypeParameterProfiles() As BLL.Interfaces.SampleType.ISampleTypeParameterProfiles
        ReadOnly Property SampleTypes() As BLL.Interfaces.SampleType.ISampleTypes
        ReadOnly Property SampleTypesInfoProfiles() As BLL.Interfaces.SampleType.ISampleTypeInfoProfiles
        ''' <summary>
        ''' The generic InfoCards and InfoField return different types from the area-specific
        ''' members such as RequestInfoCards or SampleInfoField. Switching between them means
        ''' switching the property that is read, not just a cast.
        ''' </summary>
        ReadOnly Property InfoCards() As BLL.Interfaces.InfoCard.IInfoCards
        ReadOnly Property InfoField() As BLL.Interfaces.InfoField.IInfoField
        ReadOnly Property ParameterDefinition() As IParameterDefinition
        ReadOnly Property ParameterProfile() As BLL.Interfaces.Parameter.IParameterProfile
        ReadOnly Property ParameterProfileAttributes() As IParameterProfileAttributes
        ReadOnly Property ParameterProfileParameterDefinitionAttributes() As IParameterProfileParameterDefinitionAttributes
        ReadOnly Property SampleTypeAttributes() As ISampleTypeAttributes
        ReadOnly Property SchedulerTemplateAttributes() As ISchedulerTemplateAttributes
        ReadOnly Property SampleTypeParameterProfileAttributes() As ISampleTypeParameterProfileAttributes
        ReadOnly Property SampleTypeInfoProfileAttributes() As ISampleTypeInfoProfileAttributes
        ReadOnly Property SampleTypeAccessRights() As ISampleTypeAccessRights
        ReadOnly Property SchedulerTemplateAccessRights() As ISchedulerTemplateAccessRights
        ReadOnly Property SchedulerTemplateEventTemplates() As ISchedulerTemplateEventTemplate
        ReadOnly Property ParameterProfileAccessRights() As BLL.Interfaces.Parameter.IParameterProfileAccessRights
        ReadOnly Property ParameterProfiles() As BLL.Interfaces.Parameter.IParameterProfiles
        ReadOnly Property ParameterDefinitions() As IParameterDefinitions
        ReadOnly Property ParameterProfileParameterDefinition() As IParameterProfileParameterDefinition
        ReadOnly Property ParameterProfileParameterDefinitionSpecs() As IParameterProfileParameterDefinitionSpecs 'only ILIMS can implement this Interface for ILIMS
        ''' <summary>
        ''' Optional defaults in VB come from the declaration that the call binds to. Through an
        ''' IBusinessObjectFactory reference, SaveChanges() is therefore compiled as
        ''' SaveChanges(Nothing, True), whatever defaults an implementing class declares.
        ''' ISaveableObjectFactory redeclares SaveChanges with only aReason and without Overloads,
        ''' which shadows this member by name. Through that interface only the one-argument form is
        ''' visible, while an implementing class must still supply both.
        ''' </summary>
        Sub SaveChanges(Optional ByVal aReason As String = Nothing, Optional ByVal aProcessEvents As Boolean = True)

        ReadOnly Property FactorySession() As ISession

        ''' <summary>
        ''' The user-related members come from the UserManagement namespace: preferences, user,
        ''' profile and attributes here, the Contact members next, and AccessRightDefinition near
        ''' the end of the interface.
        ''' </summary>
        ReadOnly Property UserPreferences() As BLL.Interfaces.UserManagement.IUserPreferences
        ReadOnly Property User() As BLL.Interfaces.UserManagement.IUser
        ReadOnly Property UserProfile() As BLL.Interfaces.UserManagement.IUserProfile
        ReadOnly Property UserAttributes() As BLL.Interfaces.UserManagement.IUserAttributes

        ReadOnly Property Contact() As BLL.Interfaces.UserManagement.IContact
        ReadOnly Property ContactImage() As BLL.Interfaces.UserManagement.IContactImage
        ReadOnly Property ContactAttributes() As BLL.Interfaces.UserManagement.IContactAttributes

        ReadOnly Property Document() As BLL.Interfaces.Documents.IDocument
        ReadOnly Property DocumentAttributes() As BLL.Interfaces.Documents.IDocumentAttributes
        ReadOnly Property DocumentAccessRights() As BLL.Interfaces.Documents.IDocumentAccessRights

        ReadOnly Property Attributes() As IAttributes
        ReadOnly Property Attribute() As IAttribute
        ReadOnly Property Comment() As BLL.Interfaces.Comment.IComment
        ReadOnly Property Layout() As BLL.Interfaces.Layout.ILayout
        ReadOnly Property Layouts() As BLL.Interfaces.Layout.ILayouts
        ReadOnly Property PivotTable() As BLL.Interfaces.PivotTable.IPivotTable
        ReadOnly Property ValueFormatter() As BLL.Interfaces.Common.IValueFormatter

        ReadOnly Property Authorization() As BLL.Interfaces.Authorize.IAuthorization

        ReadOnly Property InfoProfile() As IInfoProfile
        ReadOnly Property InfoProfileInfoFieldAttributes() As IInfoProfileInfoFieldAttributes
        ReadOnly Property InfoFieldDefinition() As BLL.Interfaces.InfoFieldDefinition.IInfoFieldDefinition
        ReadOnly Property InfoFields() As IInfoProfileInfoFields
        ReadOnly Property MethodCell() As IMethodCell
        ReadOnly Property MethodDefinition() As IMethodDefinition
        ReadOnly Property MethodDefinitions() As IMethodDefinitions
        ReadOnly Property MultiColumn() As BLL.Interfaces.MultiColumn.IMultiColumnValueList
        ReadOnly Property CustomFunction() As BLL.Interfaces.CustomFunctions.ICustomFunction
        ReadOnly Property CustomFunctionResolver() As BLL.Interfaces.CustomFunctions.ICustomFunctionResolver
        ReadOnly Property StatusModifier() As BLL.Interfaces.Common.IStatusModifier

        ''' <summary>
        ''' EsqlQueryProvider and SqlQueryProvider share the IDbQueryProvider type, so the property
        ''' chosen, not the type, decides which provider a caller gets. A method that accepts an
        ''' IDbQueryProvider parameter cannot tell the two apart, so the choice has to be made where
        ''' the property is read.
        ''' </summary>
        ReadOnly Property EsqlQueryProvider() As BLL.Interfaces.Common.IDbQueryProvider
        ReadOnly Property SqlQueryProvider() As BLL.Interfaces.Common.IDbQueryProvider

        ReadOnly Property History() As BLL.Interfaces.History.IHistory
        ReadOnly Property VersionHelper() As BLL.Interfaces.Versioning.IVersionHelper

        ReadOnly Property SqlQueryMethods() As BLL.Interfaces.QueryObject.ISqlQueryMethods

        ReadOnly Property Condition() As BLL.Interfaces.Condition.ICondition

        ''' <summary>
        ''' SequenceGenerator and UniqueCodeGenerator both come from the Common namespace but are
        ''' different interfaces. They are not interchangeable.
        ''' </summary>
        ReadOnly Property SequenceGenerator() As BLL.Interfaces.Common.ISequenceGenerator
        ReadOnly Property BarcodeScanner() As BLL.Interfaces.BarcodeScanner.IBarcodeScanner
        ReadOnly Property Utilities() As BLL.Interfaces.Utilities.IUtilities
        ReadOnly Property MeasurementRanges() As BLL.Interfaces.MeasurementRanges.IMeasurementRanges
        ReadOnly Property SpreadSheetMeasurementRanges() As BLL.Interfaces.MeasurementRanges.ISpreadSheetMeasurementRanges
        ReadOnly Property SubstitutionSyntax() As BLL.Interfaces.SubstitutionSyntax.ISubstitutionSyntax
        ReadOnly Property Context() As BLL.Interfaces.Context.IContext
        ReadOnly Property ContextKey() As BLL.Interfaces.Context.IContextKey
        ReadOnly Property TestPlan() As BLL.Interfaces.TestPlan.ITestPlan

        ''' <summary>
        ''' UniqueCodeGenerator and SampleChildElementCodeGenerator return the same
        ''' IUniqueCodeGenerator type. As with the two query providers, only the property name
        ''' distinguishes them once a value has been passed on.
        ''' </summary>
        ReadOnly Property UniqueCodeGenerator() As BLL.Interfaces.Common.IUniqueCodeGenerator
        ReadOnly Property SampleChildElementCodeGenerator() As BLL.Interfaces.Common.IUniqueCodeGenerator
        ReadOnly Property UnilabCalendar() As BLL.Interfaces.Common.IUnilabCalendar
        ''' <summary>
        ''' IDisposable offers no way to ask whether Dispose has run, so this flag lets callers test
        ''' the factory's state before touching other members. What those members do after disposal
        ''' is left to the implementing class.
        ''' </summary>
        ReadOnly Property IsDisposed() As Boolean

        ReadOnly Property Launchpad() As BLL.Interfaces.Launchpad.ILaunchpad

        ReadOnly Property License() As BLL.Interfaces.License.ILicense
        ReadOnly Property Report() As BLL.Interfaces.Report.IReport
        ReadOnly Property Reports() As BLL.Interfaces.Report.IReports

        ''' <summary>
        ''' This is the Unilink IEntityLoader. GenericEntityLoader below is the RALSATO IEntityLoader, a
        ''' different interface with the same short name, so both must stay fully qualified.
        ''' </summary>
        ReadOnly Property EntityLoader() As BLL.Interfaces.Unilink.IEntityLoader
        ''' <summary>
        ''' WorksheetType, PlateType and WorkflowTemplate each expose the same five members: the
        ''' item, its attributes, its info-profile attributes, its access rights and its plural
        ''' collection. PlateType adds WellTypes and WellType on top of those five.
        ''' </summary>
        ReadOnly Property WorksheetType() As BLL.Interfaces.WorksheetType.IWorksheetType
        ReadOnly Property WorksheetTypeAttributes() As IWorksheetTypeAttributes
        ReadOnly Property WorksheetTypeInfoProfileAttributes() As IWorksheetTypeInfoProfileAttributes
        ReadOnly Property WorksheetTypeAccessRights() As IWorksheetTypeAccessRights
        ReadOnly Property WorksheetTypes() As BLL.Interfaces.WorksheetType.IWorksheetTypes
        ReadOnly Property PlateType() As BLL.Interfaces.PlateType.IPlateType
        ReadOnly Property PlateTypeAttributes() As IPlateTypeAttributes
        ReadOnly Property PlateTypeInfoProfileAttributes() As IPlateTypeInfoProfileAttributes
        ReadOnly Property PlateTypeAccessRights() As IPlateTypeAccessRights
        ReadOnly Property PlateTypes() As BLL.Interfaces.PlateType.IPlateTypes
        ReadOnly Property WellTypes() As BLL.Interfaces.PlateType.IWellTypes
        ReadOnly Property WellType() As BLL.Interfaces.PlateType.IWellType
        ReadOnly Property WorkflowTemplate() As BLL.Interfaces.WorkflowTemplate.IWorkflowTemplate
        ReadOnly Property WorkflowTemplateAttributes() As IWorkflowTemplateAttributes
        ReadOnly Property WorkflowTemplateInfoProfileAttributes() As IWorkflowTemplateInfoProfileAttributes
        ReadOnly Property WorkflowTemplateAccessRights() As IWorkflowTemplateAccessRights
        ReadOnly Property WorkflowTemplates() As BLL.Interfaces.WorkflowTemplate.IWorkflowTemplates

        ''' <summary>
        ''' Chart and ChartType are separate groups in separate namespaces. Chart also offers data
        ''' points in singular and plural form, while ChartType has only the item and its
        ''' collection.
        ''' </summary>
        ReadOnly Property Chart() As BLL.Interfaces.Chart.IChart
        ReadOnly Property Charts() As BLL.Interfaces.Chart.ICharts
        ReadOnly Property ChartDataPoint() As BLL.Interfaces.Chart.IChartDataPoint
        ReadOnly Property ChartDataPoints() As BLL.Interfaces.Chart.IChartDataPoints

        ReadOnly Property ChartType() As BLL.Interfaces.ChartType.IChartType
        ReadOnly Property ChartTypes() As BLL.Interfaces.ChartType.IChartTypes

        'Calendar
        ReadOnly Property EventTemplates() As BLL.Interfaces.EventTemplate.IEventTemplates
        ReadOnly Property EventTemplate() As BLL.Interfaces.EventTemplate.IEventTemplate

        ''' <summary>
        ''' Equipment types and equipment are separate groups. EquipmentTypeEquipments is typed
        ''' under the EquipmentType namespace, while interventions and constants belong to the
        ''' Equipment namespace.
        ''' </summary>
        ReadOnly Property EquipmentType() As BLL.Interfaces.EquipmentType.IEquipmentType
        ReadOnly Property EquipmentTypeEquipments() As BLL.Interfaces.EquipmentType.IEquipmentTypeEquipments
        ReadOnly Property EquipmentTypes() As BLL.Interfaces.EquipmentType.IEquipmentTypes
        ReadOnly Property Equipment() As BLL.Interfaces.Equipment.IEquipment
        ReadOnly Property EquipmentAccessRights() As BLL.Interfaces.Equipment.IEquipmentAccessRights
        ReadOnly Property EquipmentAttributes() As BLL.Interfaces.Equipment.IEquipmentAttributes

        ReadOnly Property Equipments() As BLL.Interfaces.Equipment.IEquipments
        ReadOnly Property EquipmentInterventions() As BLL.Interfaces.Equipment.IEquipmentInterventions
        ReadOnly Property EquipmentConstants() As BLL.Interfaces.Equipment.IEquipmentConstants


        ReadOnly Property Workspaces() As BLL.Interfaces.Workspace.IWorkspaces
        ReadOnly Property WorkspaceAttributes() As BLL.Interfaces.Workspace.IWorkspaceAttributes
        ReadOnly Property WorkspaceAccessRights() As IWorkspaceAccessRights

        ''' <summary>
        ''' GlossarySynchronizerForWorkspace and GlossarySynchronizerSettings are declared here,
        ''' while the plain GlossarySynchronizer comes from IObjectFactory. Code holding only an
        ''' IObjectFactory reference can reach the latter but not these two.
        ''' </summary>
        ReadOnly Property GlossarySynchronizerForWorkspace() As BLL.Interfaces.GlossarySync.IGlossarySynchronizerForWorkspace
        ReadOnly Property GlossarySynchronizerSettings() As BLL.Interfaces.GlossarySync.IGlossarySynchronizerSettings
        ReadOnly Property MultiLanguage() As BLL.Interfaces.MultiLanguage.IMultiLanguage
        ReadOnly Property UnitConverter() As BLL.Interfaces.Converters.IUnitConverter
        ReadOnly Property Style() As BLL.Interfaces.Style.IStyle
        ReadOnly Property Styles() As BLL.Interfaces.Style.IStyles

        ''' <summary>
        ''' DataLanguages, ApplicationCultures and ApplicationLanguage are three separate services.
        ''' ApplicationLanguage is singular and written without the BLL prefix.
        ''' </summary>
        ReadOnly Property DataLanguages() As BLL.Interfaces.DataLanguages.IDataLanguages
        ReadOnly Property ApplicationCultures() As BLL.Interfaces.ApplicationCultures.IApplicationCultures

        ReadOnly Property ApplicationLanguage() As IApplicationLanguage

        ReadOnly Property TimeZone() As BLL.Interfaces.TimeZone.ITimeZone

        ReadOnly Property TimedEvent() As BLL.Interfaces.TimedEvents.ITimedEvent
        ReadOnly Property SystemConfiguration() As BLL.Interfaces.SystemConfiguration.ISystemConfiguration


        ''' <summary>
        ''' Belmebex, SCC and FWB each return a further factory interface, so their services are
        ''' reached in two steps through this factory.
        ''' </summary>
        ReadOnly Property Belmebex() As BLL.Interfaces.Belmebex.IBelmebexBusinessObjectFactory
        ''' <summary>
        ''' Integration sits between the sub-factory properties but returns a single service
        ''' interface, not a further factory.
        ''' </summary>
        ReadOnly Property Integration() As BLL.Interfaces.Integration.IIntegration

        ReadOnly Property SCC() As BLL.Interfaces.SCC.ISCCBusinessObjectFactory

        ReadOnly Property FWB() As BLL.Interfaces.FWB.Factory.IFWBBusinessObjectFactory

        ''' <summary>
        ''' Competence, CompetenceTrainingTemplates and Training all come from the
        ''' CompetenceManagement namespace, but they are read through separate properties.
        ''' </summary>
        ReadOnly Property Competence() As BLL.Interfaces.CompetenceManagement.ICompetence

        ReadOnly Property CompetenceTrainingTemplates() As BLL.Interfaces.CompetenceManagement.ICompetenceTrainingTemplates
        ReadOnly Property Training() As BLL.Interfaces.CompetenceManagement.ITraining

        ReadOnly Property ObjectExporter() As BLL.Interfaces.ExportObject.IObjectExporter

        ''' <summary>
        ''' RequestInfoFieldParameterSpecSet and InfoFieldParameterSpecSet return two distinct
        ''' interfaces, following the same split between request-specific and generic info-field
        ''' members seen earlier.
        ''' </summary>
        ReadOnly Property RequestInfoFieldParameterSpecSet() As IRequestInfoFieldParameterSpecSet
        ReadOnly Property InfoFieldParameterSpecSet() As IInfoFieldParameterSpecSet
        ReadOnly Property AccessRightDefinition() As BLL.Interfaces.UserManagement.IAccessRightDefinition
        ''' <summary>
        ''' GetEntities on this loader returns an IQueryable of IEntity for a type name. Callers can
        ''' therefore add further query operators before the query is enumerated.
        ''' </summary>
        ReadOnly Property GenericEntityLoader() As BLL.Interfaces.RALSATO.IEntityLoader
        ''' <summary>
        ''' The property is typed As Object, so callers must cast the result to the type they
        ''' expect. A wrong cast is caught only at run time, as an InvalidCastException under
        ''' DirectCast or CType.
        ''' </summary>
        ReadOnly Property GetCustomizationObjectFactory() As Object
        ''' <summary>
        ''' A Boolean probe rather than a service, so callers can branch on it before reading any
        ''' member whose use depends on it.
        ''' </summary>
        ReadOnly Property IsSolverInstalled() As Boolean
    End Interface

    ''' <summary>
    ''' Availabe Objectfactories are only EventAware ObjectFactories
    ''' i.e. only those factories are instanciatable which can be aware of event management
    ''' </summary>
    Public Interface IEventAwareObjectFactory
        Inherits IBusinessObjectFactory
        ''' <summary>
        ''' Sets the eventmanager type
        ''' </summary>
        Property EventManagerType() As RnD.Common.Enums.EventManagerType


        ''' <summary>
        ''' Saves the changes
        ''' </summary>
        ''' <remarks>WARNING This method is not designed to be called directly from the usage area, 
        ''' it should be called by the Unit of Work or in a testing scenario !!!</remarks>
        Sub SaveChangesWithoutProcessingEvents(Optional ByVal aReason As String = Nothing)

        ''' <summary>
        ''' Process all in unitOfWork contained Events
        ''' </summary>
        ''' <remarks>WARNING This method is not designed to be called directly from the usage area, 
        ''' it should be called by the Unit of Work or in a testing scenario !!!</remarks>
        Sub ProcessEvents()

    End Interface

    ''' <summary>
    ''' BeginTransaction returns this interface. Because it inherits IDisposable, it fits a Using
    ''' block with Commit or Rollback called inside. What disposal does to a transaction that was
    ''' neither committed nor rolled back is left to the implementing class.
    ''' </summary>
    Public Interface IRDNLTransaction
        Inherits IDisposable
        ''' <summary>
        ''' Commit and Rollback take no arguments and return nothing, so a failure can only surface
        ''' as an exception.
        ''' </summary>
        Sub Commit()
        Sub Rollback()
    End Interface

    ''' <summary>
    ''' Availabe Objectfactories are only Saveable ObjectFactories
    ''' i.e. only those factories are instanciatable which can be usefull to save their changes
    ''' </summary>
    Public Interface ISaveableObjectFactory
        Inherits IBusinessObjectFactory

        ''' <summary>
        ''' Saves the changes
        ''' </summary>        
        Sub SaveChanges(Optional ByVal aReason As String = Nothing)

    End Interface

    ''' <summary>
    ''' Available Object Factorys are only Transactional ObjectFactories
    ''' i.e. which support hierarchincal or parallel BusinessSession
    ''' </summary>
    Public Interface ITransactionalObjectFactory
        Inherits IEventAwareObjectFactory

        ''' <summary>
        ''' BeginTransaction is available only on ITransactionalObjectFactory, which reaches
        ''' IBusinessObjectFactory through IEventAwareObjectFactory. A transactional factory
        ''' therefore also carries EventManagerType, SaveChangesWithoutProcessingEvents and
        ''' ProcessEvents. A factory typed as ISaveableObjectFactory cannot begin a transaction,
        ''' because that branch never leads here.
        ''' </summary>
        Function BeginTransaction() As IRDNLTransaction

        ''' <summary>
        ''' True: The Unit Of Work will not be destroyed on dispose.
        ''' Defaults to false
        ''' </summary>
        Property PreventDispose() As Boolean

        ''' <summary>
        ''' true: Changes will not be saved. Could be very dangerous.
        ''' </summary>
        Property PreventSaveChanges() As Boolean

    End Interface

    ''' <summary>
    ''' IObjectFactory is the root of the hierarchy and has just two members. Every factory
    ''' interface in this file inherits it, directly or through IBusinessObjectFactory, so
    ''' EnumConverter and GlossarySynchronizer are available on all of them. Code needing only those
    ''' two can depend on IObjectFactory alone.
    ''' </summary>
    Public Interface IObjectFactory
        ReadOnly Property EnumConverter() As BLL.Interfaces.Converters.IEnumConverter
        ReadOnly Property GlossarySynchronizer() As BLL.Interfaces.GlossarySync.IGlossarySynchronizer
    End Interface
End Namespace
