Imports Enums = RnD.Common.Enums
Imports System.Data.Entity.Validation
Imports System.Text
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports LorriVio.Logger
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.TaskDefinition

Namespace Factory

    ''' <summary>
    ''' A factory that owns one session and hands out business objects bound to it. Most getters
    ''' build a new object on every read. The plate type, well type, worksheet type, workflow
    ''' template, timed event, system configuration and integration getters build their object once
    ''' and then reuse it.
    ''' </summary>
    Public Class BusinessObjectFactory
        Inherits ObjectFactory
        Implements Interfaces.Factory.IBusinessObjectFactory

        ''' <summary>
        ''' This logger is Shared, so every factory instance writes through the same one.
        ''' </summary>
        Protected Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(BusinessObjectFactory))

#Region "Fields"

        ''' <summary>
        ''' This is ReadOnly and set only by the constructors. Every object this factory hands out
        ''' receives this same session, and SaveChanges and Dispose both act on it.
        ''' </summary>
        Protected Friend ReadOnly mFactorySession As Interfaces.ISession(Of Model.EF.RnDConnection) = Nothing
        ''' <summary>
        ''' The fields from here down stay Nothing until their property is first read. After that
        ''' they hold one instance for the life of the factory.
        ''' </summary>
        Private mWelltype As Interfaces.PlateType.IWellType
        Private mWelltypes As Interfaces.PlateType.IWellTypes
        Private mPlateTypes As Interfaces.PlateType.IPlateTypes
        Private mPlateType As Interfaces.PlateType.IPlateType
        Private mPlateTypeAttributes As Interfaces.IPlateTypeAttributes
        Private mPlateTypeInfoProfileAttributes As Interfaces.IPlateTypeInfoProfileAttributes
        Private mPlateTypeAccessRights As Interfaces.IPlateTypeAccessRights
        Private mWorksheetType As Interfaces.WorksheetType.IWorksheetType
        Private mWorksheetTypeAttributes As Interfaces.IWorksheetTypeAttributes
        Private mWorksheetTypeInfoProfileAttributes As Interfaces.IWorksheetTypeInfoProfileAttributes
        Private mWorksheetTypeAccessRights As Interfaces.IWorksheetTypeAccessRights
        Private mWorksheetTypes As Interfaces.WorksheetType.IWorksheetTypes
        Private mWorkflowTemplate As Interfaces.WorkflowTemplate.IWorkflowTemplate
        Private mWorkflowTemplateAttributes As Interfaces.IWorkflowTemplateAttributes
        Private mWorkflowTemplateInfoProfileAttributes As Interfaces.IWorkflowTemplateInfoProfileAttributes
        Private mWorkflowTemplateAccessRights As Interfaces.IWorkflowTemplateAccessRights
        Private mWorkflowTemplates As Interfaces.WorkflowTemplate.IWorkflowTemplates
        Private mTimedEvent As Interfaces.TimedEvents.ITimedEvent = Nothing

#End Region


#Region "Constructors"

        ''' <summary>
        ''' The Create arguments are positional: the empty slots between commas keep Create's own
        ''' defaults. All four session-creating constructors leave the fourth slot empty and pass
        ''' aIsGsmSession in the eleventh, so changing Create's parameter order silently shifts
        ''' these values.
        ''' </summary>
        Public Sub New(aConnectionName As String, aDataBaseAccessMode As Enums.DatabaseAccessMode, aTimeZoneId As RnD.Common.TimeZone.TimeZoneId, Optional aIsGsmSession As Boolean = False)
            ' Create the session.
            mFactorySession = EF.SessionFactoryLocator.Factory.Create(aConnectionName, aDataBaseAccessMode, aTimeZoneId,,,,,,,, aIsGsmSession)
        End Sub

        ''' <summary>
        ''' Only the connection string and aIsGsmSession are given. Access mode, time zone and task
        ''' details all come from Create's defaults.
        ''' </summary>
        Public Sub New(aConnectionString As String, Optional aIsGsmSession As Boolean = False)
            ' Create the session.
            mFactorySession = EF.SessionFactoryLocator.Factory.Create(aConnectionString,,,,,,,,,, aIsGsmSession)
        End Sub

        ''' <summary>
        ''' This is the same as the connection-name constructor, plus task details in slot five.
        ''' </summary>
        Public Sub New(aConnectionName As String, aDatabaseAccessMode As Enums.DatabaseAccessMode, aTimeZoneId As RnD.Common.TimeZone.TimeZoneId, aTask As String, aTaskType As String, Optional aIsGsmSession As Boolean = False)
            ' Create the session.
            mFactorySession = EF.SessionFactoryLocator.Factory.Create(aConnectionName, aDatabaseAccessMode, aTimeZoneId, , New TaskDetails With {
                                                               .Task = aTask,
                                                               .TaskType = aTaskType
                                                               },,,,,, aIsGsmSession)
        End Sub

        ''' <summary>
        ''' Every slot from five to eleven is filled here. Only slot four is left to Create's
        ''' default, matching the other constructors.
        ''' </summary>
        Public Sub New(aConnectionName As String, aDatabaseAccessMode As Enums.DatabaseAccessMode, aTimeZoneId As RnD.Common.TimeZone.TimeZoneId, aTask As String, aTaskType As String, aBrowserGuid As Guid, aUseDataLanguagePref As Enums.NullableBool, aDataLanguage As String, aUserAppLanguagePref As String, aSourceConnectionName As String, Optional aIsGsmSession As Boolean = False)
            ' Create the session.
            mFactorySession = EF.SessionFactoryLocator.Factory.Create(aConnectionName, aDatabaseAccessMode, aTimeZoneId, , New TaskDetails With {
                                                               .Task = aTask,
                                                               .TaskType = aTaskType
                                                               }, aBrowserGuid, aUseDataLanguagePref,
                                                               aDataLanguage, aUserAppLanguagePref, aSourceConnectionName, aIsGsmSession)
        End Sub

        ''' <summary>
        ''' This wraps a session that already exists. No new session is created, but Dispose on this
        ''' factory still disposes it, so a session shared with other owners ends when this factory
        ''' is disposed.
        ''' </summary>
        Public Sub New(aConnection As Interfaces.ISession(Of Model.EF.RnDConnection))
            Me.mFactorySession = aConnection
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' This exposes the same session as the generic field, typed as the non-generic interface.
        ''' </summary>
        Public ReadOnly Property FactorySession As Interfaces.ISession Implements Interfaces.Factory.IBusinessObjectFactory.FactorySession
            Get
                Return mFactorySession
            End Get
        End Property

        Public ReadOnly Property GenericFactorySession As Interfaces.ISession(Of Model.EF.RnDConnection)
            Get
                Return CType(mFactorySession, Interfaces.ISession(Of Model.EF.RnDConnection))
            End Get
        End Property

        Public ReadOnly Property GetCustomizationObjectFactory As Object Implements Interfaces.Factory.IBusinessObjectFactory.GetCustomizationObjectFactory
            Get
                ' This is typed as Object, so callers must cast the result to the type they
                ' expect.
                Return GenericFactorySession.CustomizationObjectFactory
            End Get
        End Property

        Public ReadOnly Property UserPreferences() As Interfaces.UserManagement.IUserPreferences _
            Implements Interfaces.Factory.IBusinessObjectFactory.UserPreferences
            Get
                Return mFactorySession.User.Preferences
            End Get
        End Property

        Public ReadOnly Property User As Interfaces.UserManagement.IUser Implements Interfaces.Factory.IBusinessObjectFactory.User
            Get
                Return CType(mFactorySession, Interfaces.ISession).User
            End Get
        End Property

        ''' <summary>
        ''' Two Catch branches plus a Finally give three outcomes. A validation failure becomes a
        ''' BusinessException, any other exception is rethrown unchanged, and on any failure the
        ''' integration responses are cleared. The specification cache is cleared whether the call
        ''' succeeds or fails.
        ''' </summary>
        <Log>
        Public Overridable Sub SaveChanges(Optional ByVal aReason As String = Nothing, Optional ByVal aProcessEvents As Boolean = True) Implements Interfaces.Factory.IBusinessObjectFactory.SaveChanges
            ' Both Catch branches set this flag so the Finally block can tell a failed save from a
            ' successful one without catching anything itself.
            Dim _exception As Boolean = False

            Try

                'Enable Versioning Always
                mFactorySession.Context.IsHistoryEnabled = True

                ' History is switched on before every save through this factory and is never
                ' switched back here, so the context still has it on afterwards.
                mFactorySession.SaveChanges(aReason, False, False)
                ' Notifications run only if the save above returned without throwing. A failed
                ' save never reaches them.
                If aProcessEvents Then
                    'Calling method ExecuteAfterSaveChagedEvents() immediately after SaveChanges() 
                    'Scenario: ExecuteAfterSaveChanges() is used to update DB record, if performed during actual SaveChanges(),
                    'then due to DB trigger this record will be updated twice, and so generating duplicate histories
                    mFactorySession.ExecuteAfterSaveChangeNotifications()
                End If
            Catch lDBEntityValidationException As DbEntityValidationException
                ' The text of every validation error from every failing entity is collected into
                ' one message.
                Dim lSb As New StringBuilder()
                ' This flattens the nested results into one sequence. Each entity result
                ' contributes all of its property errors, and entities with no errors contribute
                ' nothing.
                Dim lDBValidationErrors As IEnumerable(Of DbValidationError) = (From lDBEntityValidationResult In lDBEntityValidationException.EntityValidationErrors
                                                                                From lDBValidationError1 In lDBEntityValidationResult.ValidationErrors
                                                                                Select lDBValidationError1)
                ' One line per error. For example, one entity failing on Name and Code and another
                ' failing on Unit give three lines, "Property: Name Error: ...", "Property: Code
                ' Error: ..." and "Property: Unit Error: ...". Formatting uses
                ' CustomConstants.Culture, not the current thread culture.
                For Each lValidationError As String In (From lDBValidationError In lDBValidationErrors
                                                         Select String.Format(CustomConstants.Culture, "Property: {0} Error: {1}", lDBValidationError.PropertyName, lDBValidationError.ErrorMessage))
                    lSb.AppendLine(lValidationError)
                    ' Each line also goes to System.Diagnostics.Trace, so trace listeners record
                    ' it even if the caller swallows the BusinessException.
                    System.Diagnostics.Trace.WriteLine(lValidationError)
                Next
                ' This is set before the throw because the Finally block reads it after the new
                ' exception leaves this branch.
                _exception = True
                ' The BusinessException carries only the combined text. It is built from the
                ' message alone, with no inner exception.
                Throw New BusinessException(lSb.ToString())
            Catch
                _exception = True
                ' Throw with no operand rethrows the original exception and keeps its stack trace.
                ' Callers see the real failure type, not a wrapper.
                Throw
            Finally
                ' This branch also runs when the save succeeded but a notification threw
                ' afterwards. The data is then already saved, yet the integration responses are
                ' still cleared.
                If _exception Then
                    Logger.Error("An exception has been thrown while saving changes. The IntegrationResponse list will be cleared.")
                    ' Responses are cleared only on failure. After a successful save they stay on
                    ' the session for the caller to read.
                    mFactorySession.IntegrationResponses.Clear()
                End If
                ' After the changes is saved, clear the cache of session.
                mFactorySession.SpecificationCache.ClearCache()
            End Try
        End Sub

#Region "Properties"


        Public ReadOnly Property MultiLanguage() As Interfaces.MultiLanguage.IMultiLanguage Implements Interfaces.Factory.IBusinessObjectFactory.MultiLanguage
            Get
                ' Like most getters in this region, this returns a new object on every read. Two
                ' reads give two separate instances, so state set on one is not visible through
                ' the next read.
                Return New MultiLanguage.MultiLanguage(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Document As Interfaces.Documents.IDocument Implements Interfaces.Factory.IBusinessObjectFactory.Document
            Get
                Return New Documents.Document(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property DocumentAttributes() As Interfaces.Documents.IDocumentAttributes _
            Implements Interfaces.Factory.IBusinessObjectFactory.DocumentAttributes
            Get
                Return New Documents.DocumentAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property DocumentAccessRights As Interfaces.Documents.IDocumentAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.DocumentAccessRights
            Get
                Return New Documents.DocumentAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SequenceGenerator As Interfaces.Common.ISequenceGenerator Implements Interfaces.Factory.IBusinessObjectFactory.SequenceGenerator
            Get
                Return New IdSequenceGenerator(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property BarcodeScanner As Interfaces.BarcodeScanner.IBarcodeScanner Implements Interfaces.Factory.IBusinessObjectFactory.BarcodeScanner
            Get
                Return New BarcodeScanner.BarcodeScanner(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Utilities() As Interfaces.Utilities.IUtilities Implements Interfaces.Factory.IBusinessObjectFactory.Utilities
            Get
                Return New Utilities.Utilities(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property CustomFunctionResolver As Interfaces.CustomFunctions.ICustomFunctionResolver Implements Interfaces.Factory.IBusinessObjectFactory.CustomFunctionResolver
            Get
                Return New CustomFunctions.CustomFunctionResolver(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EsqlQueryProvider As Interfaces.Common.IDbQueryProvider Implements Interfaces.Factory.IBusinessObjectFactory.EsqlQueryProvider
            Get
                Return New EsqlProvider(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property SqlQueryProvider As Interfaces.Common.IDbQueryProvider Implements Interfaces.Factory.IBusinessObjectFactory.SqlQueryProvider
            Get
                Return New SqlProvider(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property History As Interfaces.History.IHistory Implements Interfaces.Factory.IBusinessObjectFactory.History
            Get
                Return New History.History(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property VersionHelper As Interfaces.Versioning.IVersionHelper Implements Interfaces.Factory.IBusinessObjectFactory.VersionHelper
            Get
                Return New Versioning.VersionHelper(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoFieldDefinition As Interfaces.InfoFieldDefinition.IInfoFieldDefinition Implements Interfaces.Factory.IBusinessObjectFactory.InfoFieldDefinition
            Get
                Return New InfoFieldDefinition.InfoFieldDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoFields As Interfaces.IInfoProfileInfoFields Implements Interfaces.Factory.IBusinessObjectFactory.InfoFields
            Get
                Return New InfoProfile.InfoProfileInfoFields(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoProfile As Interfaces.IInfoProfile Implements Interfaces.Factory.IBusinessObjectFactory.InfoProfile
            Get
                Return New InfoProfile.InfoProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoProfileInfoFieldAttributes() _
            As Interfaces.IInfoProfileInfoFieldAttributes Implements Interfaces.Factory.IBusinessObjectFactory.InfoProfileInfoFieldAttributes
            Get
                Return New InfoProfile.InfoProfileInfoFieldAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MethodDefinitions As Interfaces.IMethodDefinitions Implements Interfaces.Factory.IBusinessObjectFactory.MethodDefinitions
            Get
                Return New MethodDefinition.MethodDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property CustomFunction As Interfaces.CustomFunctions.ICustomFunction Implements Interfaces.Factory.IBusinessObjectFactory.CustomFunction
            Get
                Return New CustomFunctions.CustomFunction(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MethodCell As Interfaces.IMethodCell Implements Interfaces.Factory.IBusinessObjectFactory.MethodCell
            Get
                Return New MethodDefinition.MethodCell(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MultiColumn As Interfaces.MultiColumn.IMultiColumnValueList Implements Interfaces.Factory.IBusinessObjectFactory.MultiColumn
            Get
                Return New MultiColumn.MultiColumnValueList(mFactorySession)

            End Get
        End Property

        Public ReadOnly Property StatusModifier As Interfaces.Common.IStatusModifier Implements Interfaces.Factory.IBusinessObjectFactory.StatusModifier
            Get
                Return New StatusModifier(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SqlQueryMethods As Interfaces.QueryObject.ISqlQueryMethods Implements Interfaces.Factory.IBusinessObjectFactory.SqlQueryMethods
            Get
                Return New QueryObject.SqlQueryMethods(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterDefinition As Interfaces.IParameterDefinition Implements Interfaces.Factory.IBusinessObjectFactory.ParameterDefinition
            Get
                Return New ParameterDefinition.ParameterDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfile As Interfaces.Parameter.IParameterProfile Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfile
            Get
                Return New ParameterProfile.ParameterProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileAttributes As Interfaces.IParameterProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfileAttributes
            Get
                Return New ParameterProfile.ParameterProfileAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileParameterDefinitionAttributes As Interfaces.IParameterProfileParameterDefinitionAttributes Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfileParameterDefinitionAttributes
            Get
                Return New ParameterProfile.ParameterProfileParameterDefinitionAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeAttributes As Interfaces.ISampleTypeAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeAttributes
            Get
                Return New SampleType.SampleTypeAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterProfileAttributes As Interfaces.ISampleTypeParameterProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterProfileAttributes
            Get
                Return New SampleType.SampleTypeParameterProfileAttributes(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleTypeInfoProfileAttributes As Interfaces.ISampleTypeInfoProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeInfoProfileAttributes
            Get
                Return New SampleType.SampleTypeInfoProfileAttributes(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleTypeAccessRights As Interfaces.ISampleTypeAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeAccessRights
            Get
                Return New SampleType.SampleTypeAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerTemplateAccessRights As Interfaces.ISchedulerTemplateAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplateAccessRights
            Get
                Return New SchedulerTemplate.SchedulerTemplateAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerTemplateEventTemplates As Interfaces.ISchedulerTemplateEventTemplate Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplateEventTemplates
            Get
                Return New SchedulerTemplate.SchedulerTemplateEventTemplates(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SchedulerTemplateAttributes As Interfaces.ISchedulerTemplateAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplateAttributes
            Get
                Return New SchedulerTemplate.SchedulerTemplateAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileAccessRights As Interfaces.Parameter.IParameterProfileAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfileAccessRights
            Get
                Return New ParameterProfile.ParameterProfileAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Context As Interfaces.Context.IContext Implements Interfaces.Factory.IBusinessObjectFactory.Context
            Get
                Return New Context.Context(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfiles As Interfaces.Parameter.IParameterProfiles Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfiles
            Get
                Return New ParameterProfile.ParameterProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileParameterDefinition As Interfaces.IParameterProfileParameterDefinition Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfileParameterDefinition
            Get
                Return New ParameterProfile.ParameterProfileParameterDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterDefinitions As Interfaces.IParameterDefinitions Implements Interfaces.Factory.IBusinessObjectFactory.ParameterDefinitions
            Get
                Return New ParameterDefinition.ParameterDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ActionBar As Interfaces.ActionBar.IActionBar Implements Interfaces.Factory.IBusinessObjectFactory.ActionBar
            Get
                Return New ActionBar.ActionBar(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EmailSender As Interfaces.SendEmail.IEmailSender Implements Interfaces.Factory.IBusinessObjectFactory.EmailSender
            Get
                Return New SendEmail.EmailSender(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskDefinition As Interfaces.TaskDefinition.ITaskDefinition Implements Interfaces.Factory.IBusinessObjectFactory.TaskDefinition
            Get
                Return New Task.TaskDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskDefinitions As Interfaces.TaskDefinition.ITaskDefinitions Implements Interfaces.Factory.IBusinessObjectFactory.TaskDefinitions
            Get
                Return New Task.TaskDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskKey As Interfaces.TaskDefinition.ITaskKey Implements Interfaces.Factory.IBusinessObjectFactory.TaskKey
            Get
                Return New Task.TaskKey(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskKeys As Interfaces.TaskDefinition.ITaskKeys Implements Interfaces.Factory.IBusinessObjectFactory.TaskKeys
            Get
                Return New Task.TaskKeys(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskTypes As Interfaces.TaskDefinition.ITaskTypes Implements Interfaces.Factory.IBusinessObjectFactory.TaskTypes
            Get
                Return New Task.TaskTypes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskSelectDialog As Interfaces.Task.ITaskSelectDialog Implements Interfaces.Factory.IBusinessObjectFactory.TaskSelectDialog
            Get
                Return New Task.TaskSelectDialog(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Status As Interfaces.LifeCycle.IStatus Implements Interfaces.Factory.IBusinessObjectFactory.Status
            Get
                Return New LifeCycle.Status(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property StatusTransitions As Interfaces.LifeCycle.IStatusTransitions Implements Interfaces.Factory.IBusinessObjectFactory.StatusTransitions
            Get
                Return New LifeCycle.StatusTransitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property StatusTransition As Interfaces.LifeCycle.IStatusTransition Implements Interfaces.Factory.IBusinessObjectFactory.StatusTransition
            Get
                Return New LifeCycle.StatusTransition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Interfaces.LifeCycle.ILifeCycle Implements Interfaces.Factory.IBusinessObjectFactory.LifeCycle
            Get
                Return New LifeCycle.LifeCycle(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property LifeCycles As Interfaces.LifeCycle.ILifeCycles Implements Interfaces.Factory.IBusinessObjectFactory.LifeCycles
            Get
                Return New LifeCycle.LifeCycles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MethodDefinition As Interfaces.IMethodDefinition Implements Interfaces.Factory.IBusinessObjectFactory.MethodDefinition
            Get
                Return New MethodDefinition.MethodDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Statuses As Interfaces.LifeCycle.IStatuses Implements Interfaces.Factory.IBusinessObjectFactory.Statuses
            Get
                Return New LifeCycle.Statuses(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Request As Interfaces.Request.IRequest Implements Interfaces.Factory.IBusinessObjectFactory.Request
            Get
                Return New Request.Request(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestAccessRights As Interfaces.Request.IRequestAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.RequestAccessRights
            Get
                Return New Request.RequestAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestAttributes As Interfaces.Request.IRequestAttributes Implements Interfaces.Factory.IBusinessObjectFactory.RequestAttributes
            Get
                Return New Request.RequestAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetAttributes As Interfaces.Worksheet.IWorksheetAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetAttributes
            Get
                Return New Worksheet.WorksheetAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property WorksheetInfoFields As Interfaces.Worksheet.IWorksheetInfoField Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoFields
            Get
                Return New Worksheet.WorksheetInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetSpreadSheetInfoField As Interfaces.Worksheet.IWorksheetSpreadSheetInfoField Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetSpreadSheetInfoField
            Get
                Return New Worksheet.WorksheetSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Workflow As Interfaces.Workflow.IWorkflow Implements Interfaces.Factory.IBusinessObjectFactory.Workflow
            Get
                Return New Workflow.Workflow(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkflowInfoCards As Interfaces.Workflow.IWorkflowInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowInfoCards
            Get
                Return New Workflow.WorkflowInfoCard(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkflowAccessRights As Interfaces.Workflow.IWorkflowAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowAccessRights
            Get
                Return New Workflow.WorkflowAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkflowInfoCardAccessRights As Interfaces.Workflow.IWorkflowInfoCardAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowInfoCardAccessRights
            Get
                Return New Workflow.WorkflowInfoCardAccessRights(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property WorkflowInfoField As Interfaces.Workflow.IWorkflowInfoField Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowInfoField
            Get
                Return New Workflow.WorkflowInfoField(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property WorkflowAttributes As Interfaces.Workflow.IWorkflowAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowAttributes
            Get
                Return New Workflow.WorkflowAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoCardAccessRights As Interfaces.Request.IRequestInfoCardAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.RequestInfoCardAccessRights
            Get
                Return New Request.RequestInfoCardAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoCards As Interfaces.Request.IRequestInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.RequestInfoCards
            Get
                Return New Request.RequestInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoField As Interfaces.Request.IRequestInfoField Implements Interfaces.Factory.IBusinessObjectFactory.RequestInfoField
            Get
                Return New Request.RequestInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestSpreadSheetInfoField As Interfaces.Request.IRequestSpreadSheetInfoField Implements Interfaces.Factory.IBusinessObjectFactory.RequestSpreadSheetInfoField
            Get
                Return New Request.RequestSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestParameterProfiles As Interfaces.Request.IRequestParameterProfiles Implements Interfaces.Factory.IBusinessObjectFactory.RequestParameterProfiles

            Get
                Return New Request.RequestParameterProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Requests As Interfaces.Request.IRequests Implements Interfaces.Factory.IBusinessObjectFactory.Requests
            Get
                Return New Request.Requests(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplate As Interfaces.RequestTemplate.IRequestTemplate Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplate
            Get
                Return New RequestTemplate.RequestTemplate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplateAttributes As Interfaces.IRequestTemplateAttributes Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateAttributes
            Get
                Return New RequestTemplate.RequestTemplateAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplateInfoProfileAttributes As Interfaces.IRequestTemplateInfoProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateInfoProfileAttributes
            Get
                Return New RequestTemplate.RequestTemplateInfoProfileAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property RequestTemplateAccessRights As Interfaces.IRequestTemplateAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateAccessRights
            Get
                Return New RequestTemplate.RequestTemplateAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplates As Interfaces.RequestTemplate.IRequestTemplates Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplates
            Get
                Return New RequestTemplate.RequestTemplates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerTemplate() As Interfaces.SchedulerTemplate.ISchedulerTemplate Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplate
            Get
                Return New SchedulerTemplate.SchedulerTemplate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerTemplates() As Interfaces.SchedulerTemplate.ISchedulerTemplates Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplates
            Get
                Return New SchedulerTemplate.SchedulerTemplates(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property RequestTemplateSampleType() As Interfaces.IRequestTemplateSampleType Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateSampleType
            Get
                Return New RequestTemplate.RequestTemplateSampleType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplateSampleTypes As Interfaces.IRequestTemplateSampleTypes Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateSampleTypes
            Get
                Return New RequestTemplate.RequestTemplateSampleTypes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property RequestTemplateInfoProfile As Interfaces.IRequestTemplateInfoProfile Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateInfoProfile
            Get
                Return New RequestTemplate.RequestTemplateInfoProfile(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property RequestTemplateInfoProfiles As Interfaces.IRequestTemplateInfoProfiles Implements Interfaces.Factory.IBusinessObjectFactory.RequestTemplateInfoProfiles
            Get
                Return New RequestTemplate.RequestTemplateInfoProfiles(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Schedulers() As Interfaces.Scheduler.ISchedulers Implements Interfaces.Factory.IBusinessObjectFactory.Schedulers
            Get
                Return New Scheduler.Schedulers(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ConditionSet As Interfaces.ConditionSet.IConditionSet Implements Interfaces.Factory.IBusinessObjectFactory.ConditionSet
            Get
                Return New ConditionSet.ConditionSet(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Price() As Interfaces.Pricebook.IPrice Implements Interfaces.Factory.IBusinessObjectFactory.Price
            Get
                Return New Pricebook.Price(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property PriceAttributes() As Interfaces.Pricebook.IPriceAttributes Implements Interfaces.Factory.IBusinessObjectFactory.PriceAttributes
            Get
                Return New Pricebook.PriceAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Scheduler As Interfaces.Scheduler.IScheduler Implements Interfaces.Factory.IBusinessObjectFactory.Scheduler
            Get
                Return New Scheduler.Scheduler(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerEvent As Interfaces.Scheduler.ISchedulerEvent Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerEvent
            Get
                Return New Scheduler.SchedulerEvent(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerAccessRights As Interfaces.Scheduler.ISchedulerAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerAccessRights
            Get
                Return New Scheduler.SchedulerAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerEventInfoCard As Interfaces.Scheduler.ISchedulerEventInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerEventInfoCard
            Get
                Return New Scheduler.SchedulerEventInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerEventInfoField As Interfaces.Scheduler.ISchedulerEventInfoField Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerEventInfoField
            Get
                Return New Scheduler.SchedulerEventInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerEventPlanner As Interfaces.Scheduler.ISchedulerEventAdvancedPlanner Implements Interfaces.Factory.IBusinessObjectFactory.SchedulerEventPlanner
            Get
                Return New Scheduler.SchedulerEventAdvancedPlanner(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Prices() As Interfaces.Pricebook.IPrices Implements Interfaces.Factory.IBusinessObjectFactory.Prices
            Get
                Return New Pricebook.Prices(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Sample() As Interfaces.Sample.ISample Implements Interfaces.Factory.IBusinessObjectFactory.Sample
            Get
                Return New Sample.Sample(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleAccessRights As Interfaces.Sample.ISampleAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SampleAccessRights
            Get
                Return New Sample.SampleAccessRights(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleAttributes() As Interfaces.Sample.ISampleAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleAttributes
            Get
                Return New Sample.SampleAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoCards As Interfaces.Sample.ISampleInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.SampleInfoCards
            Get
                Return New Sample.SampleInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoField As Interfaces.Sample.ISampleInfoField Implements Interfaces.Factory.IBusinessObjectFactory.SampleInfoField
            Get
                Return New Sample.SampleInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleSpreadSheetInfoField As Interfaces.Sample.ISampleSpreadSheetInfoField Implements Interfaces.Factory.IBusinessObjectFactory.SampleSpreadSheetInfoField
            Get
                Return New Sample.SampleSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleResultValidation As Interfaces.Sample.ISampleResultValidation Implements Interfaces.Factory.IBusinessObjectFactory.SampleResultValidation
            Get
                Return New Sample.SampleResultValidation(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypesInfoProfiles As Interfaces.SampleType.ISampleTypeInfoProfiles Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypesInfoProfiles
            Get
                Return New SampleType.SampleTypeInfoProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoCards As Interfaces.InfoCard.IInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.InfoCards
            Get
                Return New InfoCard.InfoCard(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleMethodCells As Interfaces.Sample.ISampleMethodCells Implements Interfaces.Factory.IBusinessObjectFactory.SampleMethodCells
            Get
                Return New Sample.SampleMethodCells(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleSpreadSheetMethodCell As Interfaces.Sample.ISampleSpreadSheetMethodCell Implements Interfaces.Factory.IBusinessObjectFactory.SampleSpreadSheetMethodCell
            Get
                Return New Sample.SampleSpreadSheetMethodCell(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterGroups As Interfaces.Sample.ISampleParameterGroups Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterGroups
            Get
                Return New Sample.SampleParameterGroups(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterGroupAttributes As Interfaces.Sample.ISampleParameterGroupAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterGroupAttributes
            Get
                Return New Sample.SampleParameterGroupAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property SampleParameterGroupAccessRights As Interfaces.Sample.ISampleParameterGroupAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterGroupAccessRights
            Get
                Return New Sample.SampleParameterGroupAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoCardAccessRights As Interfaces.Sample.ISampleInfoCardAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SampleInfoCardAccessRights
            Get
                Return New Sample.SampleInfoCardAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetInfoCardAccessRights As Interfaces.Worksheet.IWorksheetInfoCardAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoCardAccessRights
            Get
                Return New Worksheet.WorksheetInfoCardAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoCardAccessRights As Interfaces.Plate.IPlateInfoCardAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.PlateInfoCardAccessRights
            Get
                Return New Plate.PlateInfoCardAccessRights(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleParameterMethods As Interfaces.Sample.ISampleParameterMethods Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterMethods
            Get
                Return New Sample.SampleParameterMethods(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameters As Interfaces.Sample.ISampleParameters Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameters
            Get
                Return New Sample.SampleParameters(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterMethodAccessRights As Interfaces.Sample.ISampleParameterMethodAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterMethodAccessRights
            Get
                Return New Sample.SampleParameterMethodAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParametersSpecs As Interfaces.Sample.ISampleParametersSpecs Implements Interfaces.Factory.IBusinessObjectFactory.SampleParametersSpecs
            Get
                Return New Sample.SampleParametersSpecs(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterAttributes As Interfaces.Sample.ISampleParameterAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterAttributes
            Get
                Return New Sample.SampleParameterAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoCardAttributes As Interfaces.Sample.ISampleInfoCardAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleInfoCardAttributes
            Get
                Return New Sample.SampleInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoCardAttributes As Interfaces.Request.IRequestInfoCardAttributes Implements Interfaces.Factory.IBusinessObjectFactory.RequestInfoCardAttributes
            Get
                Return New Request.RequestInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetInfoCardAttributes As Interfaces.Worksheet.IWorkSheetInfoCardAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoCardAttributes
            Get
                Return New Worksheet.WorksheetInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoCardAttributes As Interfaces.Plate.IPlateInfoCardAttributes Implements Interfaces.Factory.IBusinessObjectFactory.PlateInfoCardAttributes
            Get
                Return New Plate.PlateInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterMethodAttributes As Interfaces.Sample.ISampleParameterMethodAttributes Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterMethodAttributes
            Get
                Return New Sample.SampleParameterMethodAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterAccessRights As Interfaces.Sample.ISampleParameterAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.SampleParameterAccessRights
            Get
                Return New Sample.SampleParameterAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Samples As Interfaces.Sample.ISamples Implements Interfaces.Factory.IBusinessObjectFactory.Samples
            Get
                Return New Sample.Samples(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleType As Interfaces.SampleType.ISampleType Implements Interfaces.Factory.IBusinessObjectFactory.SampleType
            Get
                Return New SampleType.SampleType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoField As Interfaces.InfoField.IInfoField Implements Interfaces.Factory.IBusinessObjectFactory.InfoField
            Get
                Return New InfoField.InfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Location As Interfaces.Location.ILocation Implements Interfaces.Factory.IBusinessObjectFactory.Location
            Get
                Return New Location.Location(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property LocationType As Interfaces.Location.ILocationType Implements Interfaces.Factory.IBusinessObjectFactory.LocationType
            Get
                Return New Location.LocationType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Locations As Interfaces.Location.ILocations Implements Interfaces.Factory.IBusinessObjectFactory.Locations
            Get
                Return New Location.Locations(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterDefinition As Interfaces.SampleType.ISampleTypeParameterDefinition Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterDefinition
            Get
                Return New SampleType.SampleTypeParameterDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterDefinitions As Interfaces.SampleType.ISampleTypeParameterDefinitions Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterDefinitions
            Get
                Return New SampleType.SampleTypeParameterDefinitions(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property ParameterProfileParameterDefinitionSpecs As Interfaces.IParameterProfileParameterDefinitionSpecs Implements Interfaces.Factory.IBusinessObjectFactory.ParameterProfileParameterDefinitionSpecs

            Get
                Return New ParameterProfile.ParameterProfileParameterDefinitionSpecs(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterProfile As Interfaces.SampleType.ISampleTypeParameterProfile Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterProfile
            Get
                Return New SampleType.SampleTypeParameterProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterProfiles As Interfaces.SampleType.ISampleTypeParameterProfiles Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterProfiles
            Get
                Return New SampleType.SampleTypeParameterProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeMethodDefinitions As Interfaces.SampleType.ISampleTypeMethodDefinitions Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeMethodDefinitions
            Get
                Return New SampleType.SampleTypeMethodDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeMethodDefinition As Interfaces.SampleType.ISampleTypeMethodDefinition Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypeMethodDefinition
            Get
                Return New SampleType.SampleTypeMethodDefinition(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleTypes() As Interfaces.SampleType.ISampleTypes Implements Interfaces.Factory.IBusinessObjectFactory.SampleTypes
            Get
                Return New SampleType.SampleTypes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Attribute As Interfaces.IAttribute Implements Interfaces.Factory.IBusinessObjectFactory.Attribute
            Get
                Return New Attribute.AttributeObject(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property Attributes() As Interfaces.IAttributes Implements Interfaces.Factory.IBusinessObjectFactory.Attributes
            Get
                Return New Attributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Comment() As Interfaces.Comment.IComment Implements Interfaces.Factory.IBusinessObjectFactory.Comment
            Get
                Return New Comment.Comment(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Layout() As Interfaces.Layout.ILayout Implements Interfaces.Factory.IBusinessObjectFactory.Layout
            Get
                Return New Layout.Layout(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Layouts() As Interfaces.Layout.ILayouts Implements Interfaces.Factory.IBusinessObjectFactory.Layouts
            Get
                Return New Layout.Layouts(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PivotTable As Interfaces.PivotTable.IPivotTable Implements Interfaces.Factory.IBusinessObjectFactory.PivotTable
            Get
                Return New PivotTable.PivotTable(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Authorization() As Interfaces.Authorize.IAuthorization Implements Interfaces.Factory.IBusinessObjectFactory.Authorization
            Get
                Return New Authorization.Authorized(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ValueFormatter() As Interfaces.Common.IValueFormatter Implements Interfaces.Factory.IBusinessObjectFactory.ValueFormatter
            Get
                Return New ValueFormatter(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Launchpad As Interfaces.Launchpad.ILaunchpad Implements Interfaces.Factory.IBusinessObjectFactory.Launchpad
            Get
                Return New Launchpad.Launchpad(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property License As Interfaces.License.ILicense Implements Interfaces.Factory.IBusinessObjectFactory.License
            Get
                Return New Licensing.License(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Report() As Interfaces.Report.IReport Implements Interfaces.Factory.IBusinessObjectFactory.Report
            Get
                Return New Report.Report(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Reports() As Interfaces.Report.IReports Implements Interfaces.Factory.IBusinessObjectFactory.Reports
            Get
                Return New Report.Reports(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EntityLoader As Interfaces.Unilink.IEntityLoader Implements Interfaces.Factory.IBusinessObjectFactory.EntityLoader
            Get
                Return New Unilink.EntityLoader(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Unlike most getters, this caches its object. The first read creates it and later reads
        ''' return the same one, so any state it holds survives SaveChanges, which clears only the
        ''' specification cache.
        ''' </summary>
        Public ReadOnly Property WellType As Interfaces.PlateType.IWellType Implements Interfaces.Factory.IBusinessObjectFactory.WellType
            Get
                If mWelltype Is Nothing Then
                    mWelltype = New PlateType.WellType(mFactorySession)
                End If
                Return mWelltype
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property WellTypes As Interfaces.PlateType.IWellTypes Implements Interfaces.Factory.IBusinessObjectFactory.WellTypes
            Get
                If mWelltypes Is Nothing Then
                    mWelltypes = New PlateType.WellTypes(mFactorySession)
                End If
                Return mWelltypes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypes As Interfaces.PlateType.IPlateTypes Implements Interfaces.Factory.IBusinessObjectFactory.PlateTypes
            Get
                If mPlateTypes Is Nothing Then
                    mPlateTypes = New PlateType.PlateTypes(mFactorySession)
                End If
                Return mPlateTypes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateType As Interfaces.PlateType.IPlateType Implements Interfaces.Factory.IBusinessObjectFactory.PlateType
            Get
                If mPlateType Is Nothing Then
                    mPlateType = New PlateType.PlateType(mFactorySession)
                End If
                Return mPlateType
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypeAttributes As Interfaces.IPlateTypeAttributes Implements Interfaces.Factory.IBusinessObjectFactory.PlateTypeAttributes
            Get
                If mPlateTypeAttributes Is Nothing Then
                    mPlateTypeAttributes = New PlateType.PlateTypeAttributes(mFactorySession)
                End If
                Return mPlateTypeAttributes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypeInfoProfileAttributes As Interfaces.IPlateTypeInfoProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.PlateTypeInfoProfileAttributes
            Get
                If mPlateTypeInfoProfileAttributes Is Nothing Then
                    mPlateTypeInfoProfileAttributes = New PlateType.PlateTypeInfoProfileAttributes(mFactorySession)
                End If
                Return mPlateTypeInfoProfileAttributes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypeAccessRights As Interfaces.IPlateTypeAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.PlateTypeAccessRights
            Get
                If mPlateTypeAccessRights Is Nothing Then
                    mPlateTypeAccessRights = New PlateType.PlateTypeAccessRights(mFactorySession)
                End If
                Return mPlateTypeAccessRights
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read. The worksheet type getters down to WorksheetTypes all share this
        ''' pattern.
        ''' </summary>
        Public ReadOnly Property WorksheetType As Interfaces.WorksheetType.IWorksheetType Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetType
            Get
                If mWorksheetType Is Nothing Then
                    mWorksheetType = New WorksheetType.WorksheetType(mFactorySession)
                End If
                Return mWorksheetType
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeAttributes As Interfaces.IWorksheetTypeAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetTypeAttributes
            Get
                If mWorksheetTypeAttributes Is Nothing Then
                    mWorksheetTypeAttributes = New WorksheetType.WorksheetTypeAttributes(mFactorySession)
                End If
                Return mWorksheetTypeAttributes
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeInfoProfileAttributes As Interfaces.IWorksheetTypeInfoProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetTypeInfoProfileAttributes
            Get
                If mWorksheetTypeInfoProfileAttributes Is Nothing Then
                    mWorksheetTypeInfoProfileAttributes = New WorksheetType.WorksheetTypeInfoProfileAttributes(mFactorySession)
                End If
                Return mWorksheetTypeInfoProfileAttributes
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeAccessRights As Interfaces.IWorksheetTypeAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetTypeAccessRights
            Get
                If mWorksheetTypeAccessRights Is Nothing Then
                    mWorksheetTypeAccessRights = New WorksheetType.WorksheetTypeAccessRights(mFactorySession)
                End If
                Return mWorksheetTypeAccessRights
            End Get
        End Property

        Public ReadOnly Property WorksheetTypes As Interfaces.WorksheetType.IWorksheetTypes Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetTypes
            Get
                If mWorksheetTypes Is Nothing Then
                    mWorksheetTypes = New WorksheetType.WorksheetTypes(mFactorySession)
                End If
                Return mWorksheetTypes
            End Get
        End Property

        ''' <summary>
        ''' Unlike the cached worksheet type getters around it, this builds a new object on every
        ''' read.
        ''' </summary>
        Public ReadOnly Property WorksheetAccessRights As Interfaces.Worksheet.IWorksheetAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetAccessRights
            Get
                Return New Worksheet.WorksheetAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read. The workflow template getters down to WorkflowTemplates all share
        ''' this pattern.
        ''' </summary>
        Public ReadOnly Property WorkflowTemplate As Interfaces.WorkflowTemplate.IWorkflowTemplate Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplate
            Get
                If mWorkflowTemplate Is Nothing Then
                    mWorkflowTemplate = New WorkflowTemplate.WorkflowTemplate(mFactorySession)
                End If
                Return mWorkflowTemplate
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplateAttributes As Interfaces.IWorkflowTemplateAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplateAttributes
            Get
                If mWorkflowTemplateAttributes Is Nothing Then
                    mWorkflowTemplateAttributes = New WorkflowTemplate.WorkflowTemplateAttributes(mFactorySession)
                End If
                Return mWorkflowTemplateAttributes
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplateInfoProfileAttributes As Interfaces.IWorkflowTemplateInfoProfileAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplateInfoProfileAttributes
            Get
                If mWorkflowTemplateInfoProfileAttributes Is Nothing Then
                    mWorkflowTemplateInfoProfileAttributes = New WorkflowTemplate.WorkflowTemplateInfoProfileAttributes(mFactorySession)
                End If
                Return mWorkflowTemplateInfoProfileAttributes
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplateAccessRights As Interfaces.IWorkflowTemplateAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplateAccessRights
            Get
                If mWorkflowTemplateAccessRights Is Nothing Then
                    mWorkflowTemplateAccessRights = New WorkflowTemplate.WorkflowTemplateAccessRights(mFactorySession)
                End If
                Return mWorkflowTemplateAccessRights
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplates As Interfaces.WorkflowTemplate.IWorkflowTemplates Implements Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplates
            Get
                If mWorkflowTemplates Is Nothing Then
                    mWorkflowTemplates = New WorkflowTemplate.WorkflowTemplates(mFactorySession)
                End If
                Return mWorkflowTemplates
            End Get
        End Property

        Public ReadOnly Property Protocol As Interfaces.Protocol.IProtocol Implements Interfaces.Factory.IBusinessObjectFactory.Protocol
            Get
                Return New Protocol.Protocol(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Protocols As Interfaces.Protocol.IProtocols Implements Interfaces.Factory.IBusinessObjectFactory.Protocols
            Get
                Return New Protocol.Protocols(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Condition As Interfaces.Condition.ICondition Implements Interfaces.Factory.IBusinessObjectFactory.Condition
            Get
                Return New Condition.Condition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Study As Interfaces.Study.IStudy Implements Interfaces.Factory.IBusinessObjectFactory.Study
            Get
                Return New Study.Study(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Studies As Interfaces.Study.IStudies Implements Interfaces.Factory.IBusinessObjectFactory.Studies
            Get
                Return New Study.Studies(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property UserProfile As Interfaces.UserManagement.IUserProfile Implements Interfaces.Factory.IBusinessObjectFactory.UserProfile
            Get
                Return New UserManagement.UserProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property UserAttributes As Interfaces.UserManagement.IUserAttributes Implements Interfaces.Factory.IBusinessObjectFactory.UserAttributes
            Get
                Return New UserManagement.UserAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SubstitutionSyntax() As Interfaces.SubstitutionSyntax.ISubstitutionSyntax _
            Implements Interfaces.Factory.IBusinessObjectFactory.SubstitutionSyntax
            Get
                Return New SubstitutionSyntax.SubstitutionSyntax(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property UniqueCodeGenerator() As Interfaces.Common.IUniqueCodeGenerator Implements Interfaces.Factory.IBusinessObjectFactory.UniqueCodeGenerator
            Get
                Return New UniqueCodeGenerator(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleChildElementCodeGenerator() As Interfaces.Common.IUniqueCodeGenerator Implements Interfaces.Factory.IBusinessObjectFactory.SampleChildElementCodeGenerator
            Get
                Return New Request.SampleChildElementCodeGenerator(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property UnilabCalendar As Interfaces.Common.IUnilabCalendar Implements Interfaces.Factory.IBusinessObjectFactory.UnilabCalendar
            Get
                Return New Common.UnilabCalendar(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Worksheet As Interfaces.Worksheet.IWorksheet Implements Interfaces.Factory.IBusinessObjectFactory.Worksheet
            Get
                Return New Worksheet.Worksheet(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetInfoCards As Interfaces.Worksheet.IWorksheetInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoCards
            Get
                Return New Worksheet.WorksheetInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Interfaces.Worksheet.IWorksheets Implements Interfaces.Factory.IBusinessObjectFactory.Worksheets
            Get
                Return New Worksheet.Worksheets(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Plates As Interfaces.Plate.IPlates Implements Interfaces.Factory.IBusinessObjectFactory.Plates
            Get
                Return New Plate.Plates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Chart As Interfaces.Chart.IChart Implements Interfaces.Factory.IBusinessObjectFactory.Chart
            Get
                Return New Chart.Chart(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Charts As Interfaces.Chart.ICharts Implements Interfaces.Factory.IBusinessObjectFactory.Charts
            Get
                Return New Chart.Charts(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ChartDataPoint As Interfaces.Chart.IChartDataPoint Implements Interfaces.Factory.IBusinessObjectFactory.ChartDataPoint
            Get
                Return New Chart.ChartDataPoint(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ChartDataPoints As Interfaces.Chart.IChartDataPoints Implements Interfaces.Factory.IBusinessObjectFactory.ChartDataPoints
            Get
                Return New Chart.ChartDataPoints(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property ChartType As Interfaces.ChartType.IChartType Implements Interfaces.Factory.IBusinessObjectFactory.ChartType
            Get
                Return New ChartType.ChartType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ChartTypes As Interfaces.ChartType.IChartTypes Implements Interfaces.Factory.IBusinessObjectFactory.ChartTypes
            Get
                Return New ChartType.ChartTypes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EventTemplate As Interfaces.EventTemplate.IEventTemplate Implements Interfaces.Factory.IBusinessObjectFactory.EventTemplate
            Get
                Return New EventTemplate.EventTemplate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EventTemplates As Interfaces.EventTemplate.IEventTemplates Implements Interfaces.Factory.IBusinessObjectFactory.EventTemplates
            Get
                Return New EventTemplates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MeasurementRanges() As Interfaces.MeasurementRanges.IMeasurementRanges Implements Interfaces.Factory.IBusinessObjectFactory.MeasurementRanges
            Get
                Return New MeasurementRanges.MeasurementRanges(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SpreadSheetMeasurementRanges() As Interfaces.MeasurementRanges.ISpreadSheetMeasurementRanges Implements Interfaces.Factory.IBusinessObjectFactory.SpreadSheetMeasurementRanges
            Get
                Return New SpreadSheet.SpreadSheetMeasurementRanges(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property EquipmentType As Interfaces.EquipmentType.IEquipmentType Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentType
            Get
                Return New EquipmentType.EquipmentType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentTypeEquipments As Interfaces.EquipmentType.IEquipmentTypeEquipments Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentTypeEquipments
            Get
                Return New EquipmentType.EquipmentTypeEquipments(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentTypes As Interfaces.EquipmentType.IEquipmentTypes Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentTypes
            Get
                Return New EquipmentType.EquipmentTypes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Equipment As Interfaces.Equipment.IEquipment Implements Interfaces.Factory.IBusinessObjectFactory.Equipment
            Get
                Return New Equipment.Equipment(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentConstants As Interfaces.Equipment.IEquipmentConstants Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentConstants
            Get
                Return New Equipment.EquipmentConstants(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentAccessRights As Interfaces.Equipment.IEquipmentAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentAccessRights
            Get
                Return New Equipment.EquipmentAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentAttributes As Interfaces.Equipment.IEquipmentAttributes Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentAttributes
            Get
                Return New Equipment.EquipmentAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentInterventions As Interfaces.Equipment.IEquipmentInterventions Implements Interfaces.Factory.IBusinessObjectFactory.EquipmentInterventions
            Get
                Return New Equipment.EquipmentInterventions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Equipments As Interfaces.Equipment.IEquipments Implements Interfaces.Factory.IBusinessObjectFactory.Equipments
            Get
                Return New Equipment.Equipments(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Workspaces As Interfaces.Workspace.IWorkspaces Implements Interfaces.Factory.IBusinessObjectFactory.Workspaces
            Get
                Return New Workspace.Workspaces(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkspaceAttributes As Interfaces.Workspace.IWorkspaceAttributes Implements Interfaces.Factory.IBusinessObjectFactory.WorkspaceAttributes
            Get
                Return New Workspace.WorkspaceAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkspaceAccessRights As Interfaces.IWorkspaceAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.WorkspaceAccessRights
            Get
                Return New Workspace.WorkspaceAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Style As Interfaces.Style.IStyle Implements Interfaces.Factory.IBusinessObjectFactory.Style
            Get
                Return New Style.Style(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Styles As Interfaces.Style.IStyles Implements Interfaces.Factory.IBusinessObjectFactory.Styles
            Get
                Return New Style.Styles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property UnitConverter As Interfaces.Converters.IUnitConverter Implements Interfaces.Factory.IBusinessObjectFactory.UnitConverter
            Get
                Return New Common.UnitConverter(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property GlossarySynchronizerForWorkspace() _
            As Interfaces.GlossarySync.IGlossarySynchronizerForWorkspace _
            Implements Interfaces.Factory.IBusinessObjectFactory.GlossarySynchronizerForWorkspace
            Get
                Return New GlossarySync.GlossarySynchronizerForWorkspace(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property GlossarySynchronizerSettings() _
            As Interfaces.GlossarySync.IGlossarySynchronizerSettings _
            Implements Interfaces.Factory.IBusinessObjectFactory.GlossarySynchronizerSettings
            Get
                ' This is the only getter that does not receive the session. It returns a fresh
                ' settings object with no link to this factory's connection.
                Return New GlossarySync.GlossarySynchronizerSettings()
            End Get
        End Property

        Public ReadOnly Property DataLanguages As Interfaces.DataLanguages.IDataLanguages _
            Implements Interfaces.Factory.IBusinessObjectFactory.DataLanguages
            Get
                Return New DataLanguages.DataLanguages(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ApplicationCultures As Interfaces.ApplicationCultures.IApplicationCultures _
            Implements Interfaces.Factory.IBusinessObjectFactory.ApplicationCultures
            Get
                Return New ApplicationCultures.ApplicationCultures(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ApplicationLanguage() As Interfaces.IApplicationLanguage _
            Implements Interfaces.Factory.IBusinessObjectFactory.ApplicationLanguage
            Get
                Return New ApplicationLanguage(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TimeZone As Interfaces.TimeZone.ITimeZone Implements Interfaces.Factory.IBusinessObjectFactory.TimeZone
            Get
                Return New Timezone.TimeZone(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Belmebex As Interfaces.Belmebex.IBelmebexBusinessObjectFactory Implements Interfaces.Factory.IBusinessObjectFactory.Belmebex
            Get
                ' A new container is built on every read and only its Instance is returned.
                ' Repeated reads therefore build repeated containers.
                Return New Belmebex.BelmebexIoCContainer(mFactorySession).Instance
            End Get
        End Property

        Public ReadOnly Property SCC As Interfaces.SCC.ISCCBusinessObjectFactory Implements Interfaces.Factory.IBusinessObjectFactory.SCC
            Get
                ' As with Belmebex, a new container is built per read and only its Instance is
                ' kept.
                Return New SCC.SCCIoCContainer(mFactorySession).Instance
            End Get
        End Property

        Public ReadOnly Property Contact As Interfaces.UserManagement.IContact Implements Interfaces.Factory.IBusinessObjectFactory.Contact
            Get
                Return New UserManagement.Contact(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ContactImage As Interfaces.UserManagement.IContactImage Implements Interfaces.Factory.IBusinessObjectFactory.ContactImage
            Get
                Return New ContactImage(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ContactAttributes As Interfaces.UserManagement.IContactAttributes Implements Interfaces.Factory.IBusinessObjectFactory.ContactAttributes
            Get
                Return New UserManagement.ContactAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FWB As Interfaces.FWB.Factory.IFWBBusinessObjectFactory _
            Implements Interfaces.Factory.IBusinessObjectFactory.FWB
            Get
                ' As with Belmebex, a new container is built per read and only its Instance is
                ' kept.
                Return New FWB.Factory.FWBIoCContainer(mFactorySession).Instance
            End Get
        End Property

        Public ReadOnly Property TestPlan As Interfaces.TestPlan.ITestPlan Implements Interfaces.Factory.IBusinessObjectFactory.TestPlan
            Get
                Return New TestPlan.TestPlan(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property LocationLink As Interfaces.Location.ILocationLinks Implements Interfaces.Factory.IBusinessObjectFactory.LocationLink
            Get
                Return New Location.LocationLinks(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Competence As Interfaces.CompetenceManagement.ICompetence _
            Implements Interfaces.Factory.IBusinessObjectFactory.Competence
            Get
                Return New CompetenceManagement.Competence(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property ContextKey As Interfaces.Context.IContextKey Implements Interfaces.Factory.IBusinessObjectFactory.ContextKey
            Get
                Return New EF.ContextKeys.ContextKey(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Training As Interfaces.CompetenceManagement.ITraining _
            Implements Interfaces.Factory.IBusinessObjectFactory.Training
            Get
                Return New CompetenceManagement.Training(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ObjectExporter As Interfaces.ExportObject.IObjectExporter Implements Interfaces.Factory.IBusinessObjectFactory.ObjectExporter
            Get
                Return New ExportObject.ObjectExporter(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property CompetenceTrainingTemplates As Interfaces.CompetenceManagement.ICompetenceTrainingTemplates Implements Interfaces.Factory.IBusinessObjectFactory.CompetenceTrainingTemplates
            Get
                Return New CompetenceManagement.CompetenceTrainingTemplates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoFieldParameterSpecSet As Interfaces.IRequestInfoFieldParameterSpecSet Implements Interfaces.Factory.IBusinessObjectFactory.RequestInfoFieldParameterSpecSet
            Get
                ' This and InfoFieldParameterSpecSet below both construct the same
                ' InfoField.InfoFieldParameterSpecSet class, so one class serves both interface
                ' members.
                Return New InfoField.InfoFieldParameterSpecSet(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This is Private, so it is reachable only through a reference typed as
        ''' IBusinessObjectFactory, not through this class directly.
        ''' </summary>
        Private ReadOnly Property InfoFieldParameterSpecSet As Interfaces.IInfoFieldParameterSpecSet Implements Interfaces.Factory.IBusinessObjectFactory.InfoFieldParameterSpecSet
            Get
                Return New InfoField.InfoFieldParameterSpecSet(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, like the plate and worksheet type getters.
        ''' </summary>
        Public ReadOnly Property TimedEvent As Interfaces.TimedEvents.ITimedEvent Implements Interfaces.Factory.IBusinessObjectFactory.TimedEvent
            Get
                If mTimedEvent Is Nothing Then
                    mTimedEvent = New TimedEvents.TimedEvent(mFactorySession)
                End If
                Return mTimedEvent
            End Get
        End Property

        ''' <summary>
        ''' This is the backing field for SystemConfiguration. It stays Nothing until the first
        ''' read.
        ''' </summary>
        Private mSystemConfiguration As Interfaces.SystemConfiguration.ISystemConfiguration = Nothing

        ''' <summary>
        ''' Cached on first read, and the same instance is returned for the life of the factory.
        ''' </summary>
        Public ReadOnly Property SystemConfiguration As Interfaces.SystemConfiguration.ISystemConfiguration Implements Interfaces.Factory.IBusinessObjectFactory.SystemConfiguration
            Get
                If mSystemConfiguration Is Nothing Then
                    mSystemConfiguration = New SystemConfiguration(mFactorySession)
                End If
                Return mSystemConfiguration
            End Get
        End Property

        ''' <summary>
        ''' This is the backing field for Integration. It stays Nothing until the first read.
        ''' </summary>
        Private mIntegration As Interfaces.Integration.IIntegration

        ''' <summary>
        ''' Cached on first read. The type name is fully qualified, as it is for
        ''' AccessRightDefinition and PlateSpreadSheetInfoField.
        ''' </summary>
        Public ReadOnly Property Integration As Interfaces.Integration.IIntegration Implements Interfaces.Factory.IBusinessObjectFactory.Integration
            Get
                If mIntegration Is Nothing Then
                    mIntegration = New BusinessLayer.EF.Integration.Integration(mFactorySession)
                End If
                Return mIntegration
            End Get
        End Property

        Public ReadOnly Property AccessRightDefinition As Interfaces.UserManagement.IAccessRightDefinition Implements Interfaces.Factory.IBusinessObjectFactory.AccessRightDefinition
            Get
                Return New BusinessLayer.EF.UserManagement.AccessRightDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property GenericEntityLoader As Interfaces.RALSATO.IEntityLoader Implements Interfaces.Factory.IBusinessObjectFactory.GenericEntityLoader
            Get
                Return New RALSATO.GenericEntityLoader(mFactorySession)
            End Get
        End Property

        Private mDisposedValue As Boolean

        ''' <summary>
        ''' This becomes True after the first Dispose call. None of the property getters in this
        ''' class check it, so they still hand out objects bound to the disposed session.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements Interfaces.Factory.IBusinessObjectFactory.IsDisposed
            Get
                Return mDisposedValue
            End Get
        End Property

        Public ReadOnly Property Plate As Interfaces.Plate.IPlate Implements Interfaces.Factory.IBusinessObjectFactory.Plate
            Get
                Return New Plate.Plate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateAssignProcedures As Interfaces.Plate.IPlateAssignProcedure Implements Interfaces.Factory.IBusinessObjectFactory.PlateAssignProcedures
            Get
                Return New Plate.PlateAssignProcedures(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoCards As Interfaces.Plate.IPlateInfoCards Implements Interfaces.Factory.IBusinessObjectFactory.PlateInfoCards
            Get
                Return New Plate.PlateInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateAccessRights As Interfaces.Plate.IPlateAccessRights Implements Interfaces.Factory.IBusinessObjectFactory.PlateAccessRights
            Get
                Return New Plate.PlateAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateAttributes As Interfaces.Plate.IPlateAttributes Implements Interfaces.Factory.IBusinessObjectFactory.PlateAttributes
            Get
                Return New Plate.PlateAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoFields As Interfaces.Plate.IPlateInfoField Implements Interfaces.Factory.IBusinessObjectFactory.PlateInfoFields
            Get
                Return New Plate.PlateInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateSpreadSheetInfoField() _
            As Interfaces.Plate.IPlateSpreadSheetInfoField _
            Implements Interfaces.Factory.IBusinessObjectFactory.PlateSpreadSheetInfoField
            Get
                Return New BusinessLayer.EF.Plate.PlateSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

#End Region

#Region "Methods"

        ' IDisposable
        <Log>
        Protected Overridable Sub Dispose(aDisposing As Boolean)

            ' The guard lets Dispose be called more than once while disposing the session only on
            ' the first call.
            If Not Me.mDisposedValue Then
                If aDisposing Then
                    ' The null check covers a factory built from the wrapping constructor with
                    ' Nothing.
                    If mFactorySession IsNot Nothing Then
                        mFactorySession.Dispose()
                    End If

                End If

            End If
            ' This is set outside the If, so Dispose(False) also marks the factory disposed even
            ' though the session is left untouched on that path.
            Me.mDisposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        <Log>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Cleanup has already run through Dispose(True), so the finalizer is skipped.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region


#Region "Properties"


        Public ReadOnly Property IsSolverInstalled As Boolean Implements Interfaces.Factory.IBusinessObjectFactory.IsSolverInstalled
            Get
                ' Every read asks SolverResolver again, and nothing is cached. The result is True
                ' whenever a solver is returned for this session.
                Return (Not SolverService.SolverResolver.GetSolver(Me.mFactorySession) Is Nothing)
            End Get
        End Property
#End Region

    End Class

End Namespace
