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
        Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory

        ''' <summary>
        ''' This logger is Shared, so every factory instance writes through the same one.
        ''' </summary>
        Protected Shared ReadOnly Logger As ILog = LogManager.GetLogger(GetType(BusinessObjectFactory))

#Region "Fields"

        ''' <summary>
        ''' This is ReadOnly and set only by the constructors. Every object this factory hands out
        ''' receives this same session, and SaveChanges and Dispose both act on it.
        ''' </summary>
        Protected Friend ReadOnly mFactorySession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection) = Nothing
        ''' <summary>
        ''' The fields from here down stay Nothing until their property is first read. After that
        ''' they hold one instance for the life of the factory.
        ''' </summary>
        Private mWelltype As Global.RnD.BusinessLayer.Interfaces.PlateType.IWellType
        ''' <summary>
        ''' Backing field for WellTypes. The WellTypes getter fills it when it finds Nothing, and
        ''' hands the stored object back on every read after that.
        ''' </summary>
        Private mWelltypes As Global.RnD.BusinessLayer.Interfaces.PlateType.IWellTypes
        ''' <summary>
        ''' Backing field for PlateTypes. It is filled on the first read of that property and then
        ''' returned as is; Dispose does not reset it.
        ''' </summary>
        Private mPlateTypes As Global.RnD.BusinessLayer.Interfaces.PlateType.IPlateTypes
        ''' <summary>
        ''' Backing field for PlateType. One instance is reused, so any state a caller leaves on it
        ''' is still there the next time code reads PlateType from this factory.
        ''' </summary>
        Private mPlateType As Global.RnD.BusinessLayer.Interfaces.PlateType.IPlateType
        ''' <summary>
        ''' Backing field for PlateTypeAttributes. It is built lazily with this factory's session
        ''' and kept as long as the factory object is alive.
        ''' </summary>
        Private mPlateTypeAttributes As Global.RnD.BusinessLayer.Interfaces.IPlateTypeAttributes
        ''' <summary>
        ''' Backing field for PlateTypeInfoProfileAttributes. It follows the same fill-on-first-read
        ''' rule as the plate type fields above it.
        ''' </summary>
        Private mPlateTypeInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IPlateTypeInfoProfileAttributes
        ''' <summary>
        ''' Backing field for PlateTypeAccessRights. It is created on the first read and reused
        ''' afterwards, unlike PlateAccessRights further down, which has no field and is rebuilt on
        ''' each read.
        ''' </summary>
        Private mPlateTypeAccessRights As Global.RnD.BusinessLayer.Interfaces.IPlateTypeAccessRights
        ''' <summary>
        ''' Backing field for WorksheetType. After the first read, WorksheetType returns this object
        ''' instead of building another one with the session.
        ''' </summary>
        Private mWorksheetType As Global.RnD.BusinessLayer.Interfaces.WorksheetType.IWorksheetType
        ''' <summary>
        ''' Backing field for WorksheetTypeAttributes. It is filled by its getter the first time the
        ''' getter finds it empty.
        ''' </summary>
        Private mWorksheetTypeAttributes As Global.RnD.BusinessLayer.Interfaces.IWorksheetTypeAttributes
        ''' <summary>
        ''' Backing field for WorksheetTypeInfoProfileAttributes. Neither SaveChanges nor Dispose
        ''' touches it, so it keeps its object for the life of the factory.
        ''' </summary>
        Private mWorksheetTypeInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IWorksheetTypeInfoProfileAttributes
        ''' <summary>
        ''' Backing field for WorksheetTypeAccessRights. The similarly named WorksheetAccessRights
        ''' has no backing field and builds a new object on each read.
        ''' </summary>
        Private mWorksheetTypeAccessRights As Global.RnD.BusinessLayer.Interfaces.IWorksheetTypeAccessRights
        ''' <summary>
        ''' Backing field for WorksheetTypes. Its getter stores the first object it builds here and
        ''' returns that object afterwards.
        ''' </summary>
        Private mWorksheetTypes As Global.RnD.BusinessLayer.Interfaces.WorksheetType.IWorksheetTypes
        ''' <summary>
        ''' Backing field for WorkflowTemplate. Only the template getters keep an object here.
        ''' Workflow and its related getters build new objects on every read.
        ''' </summary>
        Private mWorkflowTemplate As Global.RnD.BusinessLayer.Interfaces.WorkflowTemplate.IWorkflowTemplate
        ''' <summary>
        ''' Backing field for WorkflowTemplateAttributes. It is filled on the first read and then
        ''' returned unchanged.
        ''' </summary>
        Private mWorkflowTemplateAttributes As Global.RnD.BusinessLayer.Interfaces.IWorkflowTemplateAttributes
        ''' <summary>
        ''' Backing field for WorkflowTemplateInfoProfileAttributes. It keeps the first object its
        ''' getter builds.
        ''' </summary>
        Private mWorkflowTemplateInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IWorkflowTemplateInfoProfileAttributes
        ''' <summary>
        ''' Backing field for WorkflowTemplateAccessRights. WorkflowAccessRights, by contrast, is
        ''' rebuilt on every read.
        ''' </summary>
        Private mWorkflowTemplateAccessRights As Global.RnD.BusinessLayer.Interfaces.IWorkflowTemplateAccessRights
        ''' <summary>
        ''' Backing field for WorkflowTemplates. It is filled once by its getter and then reused.
        ''' </summary>
        Private mWorkflowTemplates As Global.RnD.BusinessLayer.Interfaces.WorkflowTemplate.IWorkflowTemplates
        ''' <summary>
        ''' The explicit Nothing is the same value a reference field already starts with, so
        ''' TimedEvent's first read finds it empty and builds the object.
        ''' </summary>
        Private mTimedEvent As Global.RnD.BusinessLayer.Interfaces.TimedEvents.ITimedEvent = Nothing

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
            mFactorySession = SessionFactoryLocator.Factory.Create(aConnectionName, aDataBaseAccessMode, aTimeZoneId,,,,,,,, aIsGsmSession)
        End Sub

        ''' <summary>
        ''' Only the connection string and aIsGsmSession are given. Access mode, time zone and task
        ''' details all come from Create's defaults.
        ''' </summary>
        Public Sub New(aConnectionString As String, Optional aIsGsmSession As Boolean = False)
            ' Create the session.
            mFactorySession = SessionFactoryLocator.Factory.Create(aConnectionString, Enums.DatabaseAccessMode.ReadWrite, Nothing,,,,,,,, aIsGsmSession)
        End Sub

        ''' <summary>
        ''' This is the same as the connection-name constructor, plus task details in slot five.
        ''' </summary>
        Public Sub New(aConnectionName As String, aDatabaseAccessMode As Enums.DatabaseAccessMode, aTimeZoneId As RnD.Common.TimeZone.TimeZoneId, aTask As String, aTaskType As String, Optional aIsGsmSession As Boolean = False)
            ' Create the session.
            mFactorySession = SessionFactoryLocator.Factory.Create(aConnectionName, aDatabaseAccessMode, aTimeZoneId, , New TaskDetails With {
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
            mFactorySession = SessionFactoryLocator.Factory.Create(aConnectionName, aDatabaseAccessMode, aTimeZoneId, , New TaskDetails With {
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
        Public Sub New(aConnection As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            ' The given reference is stored as is, with no check on it. Business objects this
            ' factory builds later are all handed this same session object.
            Me.mFactorySession = aConnection
        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' This exposes the same session as the generic field, typed as the non-generic interface.
        ''' </summary>
        Public ReadOnly Property FactorySession As Global.RnD.BusinessLayer.Interfaces.ISession Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.FactorySession
            Get
                ' This returns the session as the non-generic ISession, so code that only knows
                ' IBusinessObjectFactory can reach the session without naming the RnDConnection
                ' type. It is the same object that GenericFactorySession returns.
                Return mFactorySession
            End Get
        End Property

        ''' <summary>
        ''' There is no Implements clause here, so this is not part of IBusinessObjectFactory. Only
        ''' code holding a BusinessObjectFactory reference sees the session typed with
        ''' RnDConnection, which is the type whose Context, SaveChanges and
        ''' CustomizationObjectFactory members this class uses.
        ''' </summary>
        Public ReadOnly Property GenericFactorySession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection)
            Get
                ' This hands back the very field the constructors set. Reading it never creates a
                ' session.
                Return mFactorySession
            End Get
        End Property

        ''' <summary>
        ''' This reads through GenericFactorySession rather than the field directly. Both refer to
        ''' the same session, so the two routes give the same result.
        ''' </summary>
        Public ReadOnly Property GetCustomizationObjectFactory As Object Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.GetCustomizationObjectFactory
            Get
                ' This is typed as Object, so callers must cast the result to the type they
                ' expect.
                Return GenericFactorySession.CustomizationObjectFactory
            End Get
        End Property

        ''' <summary>
        ''' Nothing is cached here. Each read goes through the session's current User to reach the
        ''' preferences.
        ''' </summary>
        Public ReadOnly Property UserPreferences() As Global.RnD.BusinessLayer.Interfaces.UserManagement.IUserPreferences _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.UserPreferences
            Get
                ' Two member reads run in a row. If the session's User is Nothing, reading
                ' Preferences throws a NullReferenceException instead of returning Nothing.
                Return mFactorySession.User.Preferences
            End Get
        End Property

        ''' <summary>
        ''' The session's User is passed straight through, so this returns whatever user object the
        ''' session holds at the moment of the read.
        ''' </summary>
        Public ReadOnly Property User As Global.RnD.BusinessLayer.Interfaces.UserManagement.IUser Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.User
            Get
                Return mFactorySession.User
            End Get
        End Property

        ''' <summary>
        ''' Two Catch branches plus a Finally give three outcomes. A validation failure becomes a
        ''' BusinessException, any other exception is rethrown unchanged, and on any failure the
        ''' integration responses are cleared. The specification cache is cleared whether the call
        ''' succeeds or fails.
        ''' </summary>
        <Log>
        Public Overridable Sub SaveChanges(Optional ByVal aReason As String = Nothing, Optional ByVal aProcessEvents As Boolean = True) Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SaveChanges
            ' Both Catch branches set this flag so the Finally block can tell a failed save from a
            ' successful one without catching anything itself.
            Dim _exception As Boolean = False

            ' The steps inside run in a fixed order: history is enabled, the session saves, then
            ' notifications run. Each Catch branch sets _exception before it throws, and the
            ' Finally reads that flag to decide whether the integration responses are cleared.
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
                    ' AppendLine ends every entry with Environment.NewLine. With the three-error
                    ' example above, the BusinessException message therefore has three text lines
                    ' and ends with a line break.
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
                ' A BusinessException thrown by the validation branch above does not arrive here,
                ' because a Catch never receives an exception raised inside a sibling Catch of the
                ' same Try. This branch handles only other failures from the save or from the
                ' notifications.
                _exception = True
                ' Throw with no operand rethrows the original exception and keeps its stack trace.
                ' Callers see the real failure type, not a wrapper.
                Throw
            Finally
                ' This branch also runs when the save succeeded but a notification threw
                ' afterwards. The data is then already saved, yet the integration responses are
                ' still cleared.
                If _exception Then
                    ' The Error call is given only this fixed text and no exception object, so the
                    ' log entry shows neither the failure type nor its stack trace. That detail
                    ' stays with the exception that leaves SaveChanges.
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


        ''' <summary>
        ''' The object built is the MultiLanguage class from the MultiLanguage namespace, given this
        ''' factory's session. Keep the returned instance in a local variable if several calls must
        ''' act on the same object.
        ''' </summary>
        Public ReadOnly Property MultiLanguage() As Global.RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.MultiLanguage
            Get
                ' Like most getters in this region, this returns a new object on every read. Two
                ' reads give two separate instances, so state set on one is not visible through
                ' the next read.
                Return New MultiLanguage.MultiLanguage(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' Each read gives a new Documents.Document bound to the factory's session.
        ''' DocumentAttributes and DocumentAccessRights below follow the same rule, and the three
        ''' objects share only that session.
        ''' </summary>
        Public ReadOnly Property Document As Global.RnD.BusinessLayer.Interfaces.Documents.IDocument Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Document
            Get
                Return New Documents.Document(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property DocumentAttributes() As Global.RnD.BusinessLayer.Interfaces.Documents.IDocumentAttributes _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.DocumentAttributes
            Get
                ' This is built from the Documents namespace, like Document. Two reads give two
                ' separate attribute objects.
                Return New Documents.DocumentAttributes(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' A new rights object is built on each read, from the same session the Document getter
        ''' uses.
        ''' </summary>
        Public ReadOnly Property DocumentAccessRights As Global.RnD.BusinessLayer.Interfaces.Documents.IDocumentAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.DocumentAccessRights
            Get
                Return New Documents.DocumentAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The declared type is ISequenceGenerator, but the class built is IdSequenceGenerator,
        ''' named without a namespace prefix. A new generator is made on every read, so any state it
        ''' keeps between calls lasts only as long as the caller holds that instance.
        ''' </summary>
        Public ReadOnly Property SequenceGenerator As Global.RnD.BusinessLayer.Interfaces.Common.ISequenceGenerator Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SequenceGenerator
            Get
                Return New IdSequenceGenerator(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This returns a new BarcodeScanner.BarcodeScanner on every read, bound to this factory's
        ''' session.
        ''' </summary>
        Public ReadOnly Property BarcodeScanner As Global.RnD.BusinessLayer.Interfaces.BarcodeScanner.IBarcodeScanner Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.BarcodeScanner
            Get
                Return New BarcodeScanner.BarcodeScanner(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Each read constructs a new Utilities.Utilities with the shared session. Reading the
        ''' property inside a loop builds one object per pass.
        ''' </summary>
        Public ReadOnly Property Utilities() As Global.RnD.BusinessLayer.Interfaces.Utilities.IUtilities Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Utilities
            Get
                Return New Utilities.Utilities(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The resolver and the CustomFunction getter further down both come from the
        ''' CustomFunctions namespace and are built separately on each read.
        ''' </summary>
        Public ReadOnly Property CustomFunctionResolver As Global.RnD.BusinessLayer.Interfaces.CustomFunctions.ICustomFunctionResolver Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.CustomFunctionResolver
            Get
                Return New CustomFunctions.CustomFunctionResolver(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' EsqlQueryProvider and SqlQueryProvider share the IDbQueryProvider return type but build
        ''' different classes: EsqlProvider here and SqlProvider below. Switching which property a
        ''' caller reads changes the provider class while the declared type stays the same.
        ''' </summary>
        Public ReadOnly Property EsqlQueryProvider As Global.RnD.BusinessLayer.Interfaces.Common.IDbQueryProvider Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EsqlQueryProvider
            Get
                Return New EsqlProvider(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' This builds SqlProvider with the same session. Apart from the class constructed, it
        ''' matches EsqlQueryProvider above.
        ''' </summary>
        Public ReadOnly Property SqlQueryProvider As Global.RnD.BusinessLayer.Interfaces.Common.IDbQueryProvider Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SqlQueryProvider
            Get
                Return New SqlProvider(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Each read gives a new History.History over the session. SaveChanges in this class sets
        ''' the context's IsHistoryEnabled flag to True before every save made through this factory.
        ''' </summary>
        Public ReadOnly Property History As Global.RnD.BusinessLayer.Interfaces.History.IHistory Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.History
            Get
                Return New History.History(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' A new Versioning.VersionHelper is built on every read, from the same session.
        ''' </summary>
        Public ReadOnly Property VersionHelper As Global.RnD.BusinessLayer.Interfaces.Versioning.IVersionHelper Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.VersionHelper
            Get
                Return New Versioning.VersionHelper(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' A new InfoFieldDefinition.InfoFieldDefinition is built on each read, bound to this
        ''' factory's session.
        ''' </summary>
        Public ReadOnly Property InfoFieldDefinition As Global.RnD.BusinessLayer.Interfaces.InfoFieldDefinition.IInfoFieldDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoFieldDefinition
            Get
                Return New InfoFieldDefinition.InfoFieldDefinition(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property is named InfoFields, but the class built is
        ''' InfoProfile.InfoProfileInfoFields, returned as IInfoProfileInfoFields.
        ''' </summary>
        Public ReadOnly Property InfoFields As Global.RnD.BusinessLayer.Interfaces.IInfoProfileInfoFields Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoFields
            Get
                Return New InfoProfile.InfoProfileInfoFields(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' InfoProfile, InfoFields and InfoProfileInfoFieldAttributes all construct classes from
        ''' the InfoProfile namespace, each as a separate object per read.
        ''' </summary>
        Public ReadOnly Property InfoProfile As Global.RnD.BusinessLayer.Interfaces.IInfoProfile Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoProfile
            Get
                Return New InfoProfile.InfoProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoProfileInfoFieldAttributes() _
            As Global.RnD.BusinessLayer.Interfaces.IInfoProfileInfoFieldAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoProfileInfoFieldAttributes
            Get
                ' This is the third InfoProfile-namespace class handed out by this factory. It is
                ' built new on each read, like the other two.
                Return New InfoProfile.InfoProfileInfoFieldAttributes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' MethodDefinitions, MethodCell and the MethodDefinition getter further down all come from
        ''' the MethodDefinition namespace, and each read builds a separate object.
        ''' </summary>
        Public ReadOnly Property MethodDefinitions As Global.RnD.BusinessLayer.Interfaces.IMethodDefinitions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.MethodDefinitions
            Get
                Return New MethodDefinition.MethodDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property CustomFunction As Global.RnD.BusinessLayer.Interfaces.CustomFunctions.ICustomFunction Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.CustomFunction
            Get
                ' The CustomFunctions.CustomFunction class is constructed here, separate from the
                ' resolver that CustomFunctionResolver returns.
                Return New CustomFunctions.CustomFunction(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MethodCell As Global.RnD.BusinessLayer.Interfaces.IMethodCell Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.MethodCell
            Get
                ' A new MethodDefinition.MethodCell is built on each read, with the shared
                ' session.
                Return New MethodDefinition.MethodCell(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property is called MultiColumn, but the class built is
        ''' MultiColumn.MultiColumnValueList, returned as IMultiColumnValueList.
        ''' </summary>
        Public ReadOnly Property MultiColumn As Global.RnD.BusinessLayer.Interfaces.MultiColumn.IMultiColumnValueList Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.MultiColumn
            Get
                Return New MultiColumn.MultiColumnValueList(mFactorySession)

            End Get
        End Property

        ''' <summary>
        ''' StatusModifier is named without a namespace prefix, unlike the LifeCycle status classes
        ''' further down, which all carry the LifeCycle qualifier.
        ''' </summary>
        Public ReadOnly Property StatusModifier As Global.RnD.BusinessLayer.Interfaces.Common.IStatusModifier Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.StatusModifier
            Get
                Return New StatusModifier(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SqlQueryMethods As Global.RnD.BusinessLayer.Interfaces.QueryObject.ISqlQueryMethods Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SqlQueryMethods
            Get
                ' This builds QueryObject.SqlQueryMethods, a different class from the SqlProvider
                ' that SqlQueryProvider returns, though both receive the same session.
                Return New QueryObject.SqlQueryMethods(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' ParameterDefinition here and ParameterDefinitions further down are separate classes from
        ''' the ParameterDefinition namespace. Each read of either builds a new object.
        ''' </summary>
        Public ReadOnly Property ParameterDefinition As Global.RnD.BusinessLayer.Interfaces.IParameterDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterDefinition
            Get
                Return New ParameterDefinition.ParameterDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfile As Global.RnD.BusinessLayer.Interfaces.Parameter.IParameterProfile Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfile
            Get
                ' A new ParameterProfile.ParameterProfile is built on every read.
                ' ParameterProfiles and the other ParameterProfile-namespace getters do the same.
                Return New ParameterProfile.ParameterProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IParameterProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfileAttributes
            Get
                ' This builds attribute objects for parameter profiles from the ParameterProfile
                ' namespace, new on each read.
                Return New ParameterProfile.ParameterProfileAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileParameterDefinitionAttributes As Global.RnD.BusinessLayer.Interfaces.IParameterProfileParameterDefinitionAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfileParameterDefinitionAttributes
            Get
                ' This is the longest-named ParameterProfile class handed out here. Like its
                ' neighbours, it is rebuilt with the session on each read.
                Return New ParameterProfile.ParameterProfileParameterDefinitionAttributes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' SampleTypeAttributes, SampleTypeParameterProfileAttributes,
        ''' SampleTypeInfoProfileAttributes and SampleTypeAccessRights each build a new object. None
        ''' has a backing field, unlike the plate type and worksheet type getters.
        ''' </summary>
        Public ReadOnly Property SampleTypeAttributes As Global.RnD.BusinessLayer.Interfaces.ISampleTypeAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeAttributes
            Get
                Return New SampleType.SampleTypeAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterProfileAttributes As Global.RnD.BusinessLayer.Interfaces.ISampleTypeParameterProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterProfileAttributes
            Get
                ' A new SampleType.SampleTypeParameterProfileAttributes is built per read.
                Return New SampleType.SampleTypeParameterProfileAttributes(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleTypeInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.ISampleTypeInfoProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeInfoProfileAttributes
            Get
                ' A new SampleType.SampleTypeInfoProfileAttributes is built per read, with the
                ' factory's session.
                Return New SampleType.SampleTypeInfoProfileAttributes(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleTypeAccessRights As Global.RnD.BusinessLayer.Interfaces.ISampleTypeAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeAccessRights
            Get
                ' Sample type access rights are rebuilt on every read, whereas plate type access
                ' rights are cached in mPlateTypeAccessRights.
                Return New SampleType.SampleTypeAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' SchedulerTemplateAccessRights, SchedulerTemplateEventTemplates and
        ''' SchedulerTemplateAttributes all build SchedulerTemplate-namespace classes anew on each
        ''' read.
        ''' </summary>
        Public ReadOnly Property SchedulerTemplateAccessRights As Global.RnD.BusinessLayer.Interfaces.ISchedulerTemplateAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplateAccessRights
            Get
                Return New SchedulerTemplate.SchedulerTemplateAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property name and the class built are plural, while the declared type
        ''' ISchedulerTemplateEventTemplate is singular. Callers see only the singular interface.
        ''' </summary>
        Public ReadOnly Property SchedulerTemplateEventTemplates As Global.RnD.BusinessLayer.Interfaces.ISchedulerTemplateEventTemplate Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplateEventTemplates
            Get
                Return New SchedulerTemplate.SchedulerTemplateEventTemplates(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SchedulerTemplateAttributes As Global.RnD.BusinessLayer.Interfaces.ISchedulerTemplateAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplateAttributes
            Get
                ' A new SchedulerTemplate.SchedulerTemplateAttributes is built on each read.
                Return New SchedulerTemplate.SchedulerTemplateAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileAccessRights As Global.RnD.BusinessLayer.Interfaces.Parameter.IParameterProfileAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfileAccessRights
            Get
                ' This sits apart from the other ParameterProfile getters but behaves the same: a
                ' new ParameterProfile.ParameterProfileAccessRights is built per read.
                Return New ParameterProfile.ParameterProfileAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This returns a new Context.Context business object. It is not the session's own Context
        ''' property, which SaveChanges uses to switch history on.
        ''' </summary>
        Public ReadOnly Property Context As Global.RnD.BusinessLayer.Interfaces.Context.IContext Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Context
            Get
                Return New Context.Context(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfiles As Global.RnD.BusinessLayer.Interfaces.Parameter.IParameterProfiles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfiles
            Get
                ' A new ParameterProfile.ParameterProfiles is built on every read, distinct from
                ' the single ParameterProfile object above.
                Return New ParameterProfile.ParameterProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterProfileParameterDefinition As Global.RnD.BusinessLayer.Interfaces.IParameterProfileParameterDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfileParameterDefinition
            Get
                ' A new ParameterProfile.ParameterProfileParameterDefinition is built per read.
                ' ParameterProfileParameterDefinitionSpecs further down is a separate class.
                Return New ParameterProfile.ParameterProfileParameterDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ParameterDefinitions As Global.RnD.BusinessLayer.Interfaces.IParameterDefinitions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterDefinitions
            Get
                ' This builds the plural ParameterDefinitions class, new on each read.
                Return New ParameterDefinition.ParameterDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ActionBar As Global.RnD.BusinessLayer.Interfaces.ActionBar.IActionBar Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ActionBar
            Get
                ' A new ActionBar.ActionBar is built per read with the factory's session.
                Return New ActionBar.ActionBar(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EmailSender As Global.RnD.BusinessLayer.Interfaces.SendEmail.IEmailSender Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EmailSender
            Get
                ' A new SendEmail.EmailSender is built on every read. Nothing in this class caches
                ' it, so settings applied to one instance do not carry over to the next read.
                Return New SendEmail.EmailSender(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' TaskDefinition, TaskDefinitions, TaskKey, TaskKeys, TaskTypes and TaskSelectDialog all
        ''' construct classes from the Task namespace, and each read builds a new one.
        ''' </summary>
        Public ReadOnly Property TaskDefinition As Global.RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TaskDefinition
            Get
                Return New Task.TaskDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskDefinitions As Global.RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskDefinitions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TaskDefinitions
            Get
                ' The plural TaskDefinitions class is built per read, separate from any
                ' TaskDefinition object obtained above.
                Return New Task.TaskDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskKey As Global.RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskKey Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TaskKey
            Get
                ' A new Task.TaskKey is built per read.
                Return New Task.TaskKey(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskKeys As Global.RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskKeys Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TaskKeys
            Get
                ' A new Task.TaskKeys is built per read.
                Return New Task.TaskKeys(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property TaskTypes As Global.RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TaskTypes
            Get
                ' A new Task.TaskTypes is built per read, from the shared session.
                Return New Task.TaskTypes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Its declared type comes from the Interfaces.Task namespace, while the other task getters
        ''' return types from Interfaces.TaskDefinition. The class built is still from the Task
        ''' namespace.
        ''' </summary>
        Public ReadOnly Property TaskSelectDialog As Global.RnD.BusinessLayer.Interfaces.Task.ITaskSelectDialog Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TaskSelectDialog
            Get
                Return New Task.TaskSelectDialog(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' Status, StatusTransitions, StatusTransition, LifeCycle, LifeCycles and Statuses all
        ''' build LifeCycle-namespace classes, each new on every read.
        ''' </summary>
        Public ReadOnly Property Status As Global.RnD.BusinessLayer.Interfaces.LifeCycle.IStatus Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Status
            Get
                Return New LifeCycle.Status(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property StatusTransitions As Global.RnD.BusinessLayer.Interfaces.LifeCycle.IStatusTransitions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.StatusTransitions
            Get
                ' Plural transitions object, built new per read.
                Return New LifeCycle.StatusTransitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property StatusTransition As Global.RnD.BusinessLayer.Interfaces.LifeCycle.IStatusTransition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.StatusTransition
            Get
                ' Singular transition object, built new per read and separate from
                ' StatusTransitions.
                Return New LifeCycle.StatusTransition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property LifeCycle As Global.RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.LifeCycle
            Get
                ' The LifeCycle property constructs LifeCycle.LifeCycle with the session, so each
                ' read gives a separate object.
                Return New LifeCycle.LifeCycle(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property LifeCycles As Global.RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.LifeCycles
            Get
                ' The plural LifeCycles class is built per read.
                Return New LifeCycle.LifeCycles(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This returns a single method definition from the MethodDefinition namespace, sitting
        ''' between the LifeCycle getters. It is separate from MethodDefinitions above.
        ''' </summary>
        Public ReadOnly Property MethodDefinition As Global.RnD.BusinessLayer.Interfaces.IMethodDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.MethodDefinition
            Get
                Return New MethodDefinition.MethodDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Statuses As Global.RnD.BusinessLayer.Interfaces.LifeCycle.IStatuses Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Statuses
            Get
                ' The plural LifeCycle.Statuses class is built on each read.
                Return New LifeCycle.Statuses(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Request and its related getters build Request-namespace classes anew on each read. None
        ''' of them is cached.
        ''' </summary>
        Public ReadOnly Property Request As Global.RnD.BusinessLayer.Interfaces.Request.IRequest Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Request
            Get
                Return New Request.Request(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestAccessRights As Global.RnD.BusinessLayer.Interfaces.Request.IRequestAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestAccessRights
            Get
                ' A new Request.RequestAccessRights is built per read.
                Return New Request.RequestAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestAttributes As Global.RnD.BusinessLayer.Interfaces.Request.IRequestAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestAttributes
            Get
                ' A new Request.RequestAttributes is built per read, with the factory's session.
                Return New Request.RequestAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetAttributes As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheetAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetAttributes
            Get
                ' Worksheet attributes come from the Worksheet namespace, not the WorksheetType
                ' namespace whose getters are cached further down.
                Return New Worksheet.WorksheetAttributes(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' The property is plural, but both the class built and the declared type are singular:
        ''' Worksheet.WorksheetInfoField and IWorksheetInfoField.
        ''' </summary>
        Public ReadOnly Property WorksheetInfoFields As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheetInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoFields
            Get
                Return New Worksheet.WorksheetInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetSpreadSheetInfoField As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheetSpreadSheetInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetSpreadSheetInfoField
            Get
                ' A new Worksheet.WorksheetSpreadSheetInfoField is built per read.
                Return New Worksheet.WorksheetSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Workflow objects are rebuilt on each read, while WorkflowTemplate and its siblings keep
        ''' one instance in backing fields.
        ''' </summary>
        Public ReadOnly Property Workflow As Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflow Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Workflow
            Get
                Return New Workflow.Workflow(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property and its interface are plural, IWorkflowInfoCards, but the class constructed
        ''' is the singular Workflow.WorkflowInfoCard.
        ''' </summary>
        Public ReadOnly Property WorkflowInfoCards As Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowInfoCards
            Get
                Return New Workflow.WorkflowInfoCard(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkflowAccessRights As Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowAccessRights
            Get
                ' A new Workflow.WorkflowAccessRights is built per read, unlike
                ' WorkflowTemplateAccessRights, which is cached.
                Return New Workflow.WorkflowAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkflowInfoCardAccessRights As Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowInfoCardAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowInfoCardAccessRights
            Get
                ' A new Workflow.WorkflowInfoCardAccessRights is built per read.
                Return New Workflow.WorkflowInfoCardAccessRights(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property WorkflowInfoField As Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowInfoField
            Get
                ' A new Workflow.WorkflowInfoField is built per read, with the shared session.
                Return New Workflow.WorkflowInfoField(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property WorkflowAttributes As Global.RnD.BusinessLayer.Interfaces.Workflow.IWorkflowAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowAttributes
            Get
                ' A new Workflow.WorkflowAttributes is built per read. The template attributes
                ' getter returns a cached object instead.
                Return New Workflow.WorkflowAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoCardAccessRights As Global.RnD.BusinessLayer.Interfaces.Request.IRequestInfoCardAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestInfoCardAccessRights
            Get
                ' A new Request.RequestInfoCardAccessRights is built per read.
                Return New Request.RequestInfoCardAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoCards As Global.RnD.BusinessLayer.Interfaces.Request.IRequestInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestInfoCards
            Get
                ' A new Request.RequestInfoCards is built per read.
                Return New Request.RequestInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoField As Global.RnD.BusinessLayer.Interfaces.Request.IRequestInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestInfoField
            Get
                ' A new Request.RequestInfoField is built per read.
                ' RequestInfoFieldParameterSpecSet further down builds an InfoField-namespace
                ' class instead.
                Return New Request.RequestInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestSpreadSheetInfoField As Global.RnD.BusinessLayer.Interfaces.Request.IRequestSpreadSheetInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestSpreadSheetInfoField
            Get
                ' A new Request.RequestSpreadSheetInfoField is built per read.
                Return New Request.RequestSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' A new Request.RequestParameterProfiles is built on each read, separate from the
        ''' ParameterProfiles getter.
        ''' </summary>
        Public ReadOnly Property RequestParameterProfiles As Global.RnD.BusinessLayer.Interfaces.Request.IRequestParameterProfiles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestParameterProfiles

            Get
                Return New Request.RequestParameterProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Requests As Global.RnD.BusinessLayer.Interfaces.Request.IRequests Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Requests
            Get
                ' The plural Request.Requests class is built per read.
                Return New Request.Requests(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Request templates are rebuilt on every read, while workflow templates are cached. Code
        ''' that switches a caller between the two therefore changes whether the same object comes
        ''' back.
        ''' </summary>
        Public ReadOnly Property RequestTemplate As Global.RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplate Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplate
            Get
                Return New RequestTemplate.RequestTemplate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplateAttributes As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateAttributes
            Get
                ' A new RequestTemplate.RequestTemplateAttributes is built per read.
                Return New RequestTemplate.RequestTemplateAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplateInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateInfoProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateInfoProfileAttributes
            Get
                ' A new RequestTemplate.RequestTemplateInfoProfileAttributes is built per read.
                Return New RequestTemplate.RequestTemplateInfoProfileAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property RequestTemplateAccessRights As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateAccessRights
            Get
                ' A new RequestTemplate.RequestTemplateAccessRights is built per read.
                Return New RequestTemplate.RequestTemplateAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplates As Global.RnD.BusinessLayer.Interfaces.RequestTemplate.IRequestTemplates Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplates
            Get
                ' The plural RequestTemplate.RequestTemplates class is built on each read.
                Return New RequestTemplate.RequestTemplates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerTemplate() As Global.RnD.BusinessLayer.Interfaces.SchedulerTemplate.ISchedulerTemplate Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplate
            Get
                ' A new SchedulerTemplate.SchedulerTemplate is built per read. Its related access
                ' rights, event templates and attributes getters above do the same.
                Return New SchedulerTemplate.SchedulerTemplate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerTemplates() As Global.RnD.BusinessLayer.Interfaces.SchedulerTemplate.ISchedulerTemplates Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerTemplates
            Get
                ' The plural SchedulerTemplates class is built per read.
                Return New SchedulerTemplate.SchedulerTemplates(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property RequestTemplateSampleType() As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateSampleType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateSampleType
            Get
                ' A new RequestTemplate.RequestTemplateSampleType is built per read.
                Return New RequestTemplate.RequestTemplateSampleType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestTemplateSampleTypes As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateSampleTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateSampleTypes
            Get
                ' The plural RequestTemplate.RequestTemplateSampleTypes class is built per read.
                Return New RequestTemplate.RequestTemplateSampleTypes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property RequestTemplateInfoProfile As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateInfoProfile Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateInfoProfile
            Get
                ' A new RequestTemplate.RequestTemplateInfoProfile is built per read.
                Return New RequestTemplate.RequestTemplateInfoProfile(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property RequestTemplateInfoProfiles As Global.RnD.BusinessLayer.Interfaces.IRequestTemplateInfoProfiles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestTemplateInfoProfiles
            Get
                ' The plural RequestTemplate.RequestTemplateInfoProfiles class is built per read.
                Return New RequestTemplate.RequestTemplateInfoProfiles(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Schedulers() As Global.RnD.BusinessLayer.Interfaces.Scheduler.ISchedulers Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Schedulers
            Get
                ' A new Scheduler.Schedulers is built per read. Scheduler and the scheduler event
                ' getters further down also come from the Scheduler namespace.
                Return New Scheduler.Schedulers(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ConditionSet As Global.RnD.BusinessLayer.Interfaces.ConditionSet.IConditionSet Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ConditionSet
            Get
                ' A new ConditionSet.ConditionSet is built per read, distinct from the Condition
                ' getter further down.
                Return New ConditionSet.ConditionSet(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Price() As Global.RnD.BusinessLayer.Interfaces.Pricebook.IPrice Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Price
            Get
                ' Price, PriceAttributes and Prices all build Pricebook-namespace classes, each
                ' new on every read.
                Return New Pricebook.Price(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property PriceAttributes() As Global.RnD.BusinessLayer.Interfaces.Pricebook.IPriceAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PriceAttributes
            Get
                ' A new Pricebook.PriceAttributes is built per read.
                Return New Pricebook.PriceAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Scheduler As Global.RnD.BusinessLayer.Interfaces.Scheduler.IScheduler Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Scheduler
            Get
                ' A new Scheduler.Scheduler is built per read with the factory's session.
                Return New Scheduler.Scheduler(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerEvent As Global.RnD.BusinessLayer.Interfaces.Scheduler.ISchedulerEvent Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerEvent
            Get
                ' A new Scheduler.SchedulerEvent is built per read.
                Return New Scheduler.SchedulerEvent(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerAccessRights As Global.RnD.BusinessLayer.Interfaces.Scheduler.ISchedulerAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerAccessRights
            Get
                ' A new Scheduler.SchedulerAccessRights is built per read.
                Return New Scheduler.SchedulerAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property name is singular, but the declared type ISchedulerEventInfoCards and the
        ''' class built are plural.
        ''' </summary>
        Public ReadOnly Property SchedulerEventInfoCard As Global.RnD.BusinessLayer.Interfaces.Scheduler.ISchedulerEventInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerEventInfoCard
            Get
                Return New Scheduler.SchedulerEventInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SchedulerEventInfoField As Global.RnD.BusinessLayer.Interfaces.Scheduler.ISchedulerEventInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerEventInfoField
            Get
                ' A new Scheduler.SchedulerEventInfoField is built per read.
                Return New Scheduler.SchedulerEventInfoField(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property is SchedulerEventPlanner, but the class built is
        ''' Scheduler.SchedulerEventAdvancedPlanner, returned as ISchedulerEventAdvancedPlanner.
        ''' </summary>
        Public ReadOnly Property SchedulerEventPlanner As Global.RnD.BusinessLayer.Interfaces.Scheduler.ISchedulerEventAdvancedPlanner Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SchedulerEventPlanner
            Get
                Return New Scheduler.SchedulerEventAdvancedPlanner(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Prices() As Global.RnD.BusinessLayer.Interfaces.Pricebook.IPrices Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Prices
            Get
                ' The plural Pricebook.Prices class is built per read.
                Return New Pricebook.Prices(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Sample and the Sample-namespace getters that follow each build a new object per read,
        ''' all bound to the same session.
        ''' </summary>
        Public ReadOnly Property Sample() As Global.RnD.BusinessLayer.Interfaces.Sample.ISample Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Sample
            Get
                Return New Sample.Sample(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleAccessRights As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleAccessRights
            Get
                ' A new Sample.SampleAccessRights is built per read.
                Return New Sample.SampleAccessRights(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleAttributes() As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleAttributes
            Get
                ' A new Sample.SampleAttributes is built per read.
                Return New Sample.SampleAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoCards As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleInfoCards
            Get
                ' A new Sample.SampleInfoCards is built per read.
                Return New Sample.SampleInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoField As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleInfoField
            Get
                ' A new Sample.SampleInfoField is built per read.
                Return New Sample.SampleInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleSpreadSheetInfoField As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleSpreadSheetInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleSpreadSheetInfoField
            Get
                ' A new Sample.SampleSpreadSheetInfoField is built per read.
                Return New Sample.SampleSpreadSheetInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleResultValidation As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleResultValidation Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleResultValidation
            Get
                ' A new Sample.SampleResultValidation is built per read. Two reads give
                ' independent validators sharing one session.
                Return New Sample.SampleResultValidation(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property starts with SampleTypes, plural, but the class and interface are
        ''' SampleType.SampleTypeInfoProfiles and ISampleTypeInfoProfiles.
        ''' </summary>
        Public ReadOnly Property SampleTypesInfoProfiles As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeInfoProfiles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypesInfoProfiles
            Get
                Return New SampleType.SampleTypeInfoProfiles(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property and its interface IInfoCards are plural, but the class built is
        ''' InfoCard.InfoCard.
        ''' </summary>
        Public ReadOnly Property InfoCards As Global.RnD.BusinessLayer.Interfaces.InfoCard.IInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoCards
            Get
                Return New InfoCard.InfoCard(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleMethodCells As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleMethodCells Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleMethodCells
            Get
                ' A new Sample.SampleMethodCells is built per read, separate from the MethodCell
                ' getter above.
                Return New Sample.SampleMethodCells(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleSpreadSheetMethodCell As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleSpreadSheetMethodCell Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleSpreadSheetMethodCell
            Get
                ' A new Sample.SampleSpreadSheetMethodCell is built per read.
                Return New Sample.SampleSpreadSheetMethodCell(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterGroups As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterGroups Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterGroups
            Get
                ' A new Sample.SampleParameterGroups is built per read.
                Return New Sample.SampleParameterGroups(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterGroupAttributes As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterGroupAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterGroupAttributes
            Get
                ' A new Sample.SampleParameterGroupAttributes is built per read.
                Return New Sample.SampleParameterGroupAttributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property SampleParameterGroupAccessRights As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterGroupAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterGroupAccessRights
            Get
                ' A new Sample.SampleParameterGroupAccessRights is built per read.
                Return New Sample.SampleParameterGroupAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoCardAccessRights As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleInfoCardAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleInfoCardAccessRights
            Get
                ' A new Sample.SampleInfoCardAccessRights is built per read.
                Return New Sample.SampleInfoCardAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This worksheet getter sits among the sample ones but builds from the Worksheet
        ''' namespace, new on each read.
        ''' </summary>
        Public ReadOnly Property WorksheetInfoCardAccessRights As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheetInfoCardAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoCardAccessRights
            Get
                Return New Worksheet.WorksheetInfoCardAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This builds Plate.PlateInfoCardAccessRights, new per read. The other plate getters are
        ''' gathered near the end of the class.
        ''' </summary>
        Public ReadOnly Property PlateInfoCardAccessRights As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCardAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateInfoCardAccessRights
            Get
                Return New Plate.PlateInfoCardAccessRights(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleParameterMethods As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethods Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterMethods
            Get
                ' A new Sample.SampleParameterMethods is built per read.
                Return New Sample.SampleParameterMethods(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameters As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameters Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameters
            Get
                ' A new Sample.SampleParameters is built per read.
                Return New Sample.SampleParameters(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterMethodAccessRights As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterMethodAccessRights
            Get
                ' A new Sample.SampleParameterMethodAccessRights is built per read.
                Return New Sample.SampleParameterMethodAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParametersSpecs As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParametersSpecs Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParametersSpecs
            Get
                ' A new Sample.SampleParametersSpecs is built per read.
                Return New Sample.SampleParametersSpecs(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterAttributes As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterAttributes
            Get
                ' A new Sample.SampleParameterAttributes is built per read.
                Return New Sample.SampleParameterAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleInfoCardAttributes As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleInfoCardAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleInfoCardAttributes
            Get
                ' A new Sample.SampleInfoCardAttributes is built per read.
                Return New Sample.SampleInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoCardAttributes As Global.RnD.BusinessLayer.Interfaces.Request.IRequestInfoCardAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestInfoCardAttributes
            Get
                ' This request getter sits among the sample ones. It builds
                ' Request.RequestInfoCardAttributes, new per read.
                Return New Request.RequestInfoCardAttributes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The declared type is written IWorkSheetInfoCardAttributes, with a capital S. Visual
        ''' Basic names are not case-sensitive, so this is the same interface name as the Worksheet
        ''' spelling used elsewhere.
        ''' </summary>
        Public ReadOnly Property WorksheetInfoCardAttributes As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorkSheetInfoCardAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoCardAttributes
            Get
                Return New Worksheet.WorksheetInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoCardAttributes As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCardAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateInfoCardAttributes
            Get
                ' A new Plate.PlateInfoCardAttributes is built per read.
                Return New Plate.PlateInfoCardAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterMethodAttributes As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterMethodAttributes
            Get
                ' A new Sample.SampleParameterMethodAttributes is built per read.
                Return New Sample.SampleParameterMethodAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleParameterAccessRights As Global.RnD.BusinessLayer.Interfaces.Sample.ISampleParameterAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleParameterAccessRights
            Get
                ' A new Sample.SampleParameterAccessRights is built per read.
                Return New Sample.SampleParameterAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Samples As Global.RnD.BusinessLayer.Interfaces.Sample.ISamples Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Samples
            Get
                ' The plural Sample.Samples class is built per read.
                Return New Sample.Samples(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Sample types are rebuilt on each read, whereas plate types and worksheet types come from
        ''' backing fields.
        ''' </summary>
        Public ReadOnly Property SampleType As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleType
            Get
                Return New SampleType.SampleType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property InfoField As Global.RnD.BusinessLayer.Interfaces.InfoField.IInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoField
            Get
                ' A new InfoField.InfoField is built per read.
                Return New InfoField.InfoField(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Location, LocationType, Locations and LocationLink all build Location-namespace classes,
        ''' each new on every read.
        ''' </summary>
        Public ReadOnly Property Location As Global.RnD.BusinessLayer.Interfaces.Location.ILocation Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Location
            Get
                Return New Location.Location(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property LocationType As Global.RnD.BusinessLayer.Interfaces.Location.ILocationType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.LocationType
            Get
                ' A new Location.LocationType is built per read.
                Return New Location.LocationType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Locations As Global.RnD.BusinessLayer.Interfaces.Location.ILocations Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Locations
            Get
                ' The plural Location.Locations class is built per read.
                Return New Location.Locations(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterDefinition As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeParameterDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterDefinition
            Get
                ' A new SampleType.SampleTypeParameterDefinition is built per read.
                Return New SampleType.SampleTypeParameterDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterDefinitions As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeParameterDefinitions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterDefinitions
            Get
                ' The plural SampleType.SampleTypeParameterDefinitions class is built per read.
                Return New SampleType.SampleTypeParameterDefinitions(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' This is a spec class from the ParameterProfile namespace, separate from
        ''' SampleParametersSpecs, and it is built new on each read.
        ''' </summary>
        Public ReadOnly Property ParameterProfileParameterDefinitionSpecs As Global.RnD.BusinessLayer.Interfaces.IParameterProfileParameterDefinitionSpecs Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ParameterProfileParameterDefinitionSpecs

            Get
                Return New ParameterProfile.ParameterProfileParameterDefinitionSpecs(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterProfile As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeParameterProfile Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterProfile
            Get
                ' A new SampleType.SampleTypeParameterProfile is built per read.
                Return New SampleType.SampleTypeParameterProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeParameterProfiles As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeParameterProfiles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeParameterProfiles
            Get
                ' The plural SampleType.SampleTypeParameterProfiles class is built per read.
                Return New SampleType.SampleTypeParameterProfiles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeMethodDefinitions As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeMethodDefinitions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeMethodDefinitions
            Get
                ' A new SampleType.SampleTypeMethodDefinitions is built per read.
                Return New SampleType.SampleTypeMethodDefinitions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SampleTypeMethodDefinition As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypeMethodDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypeMethodDefinition
            Get
                ' A new SampleType.SampleTypeMethodDefinition is built per read.
                Return New SampleType.SampleTypeMethodDefinition(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property SampleTypes() As Global.RnD.BusinessLayer.Interfaces.SampleType.ISampleTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleTypes
            Get
                ' The plural SampleType.SampleTypes class is built per read.
                Return New SampleType.SampleTypes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property is Attribute, but the class built is Attribute.AttributeObject, returned as
        ''' IAttribute.
        ''' </summary>
        Public ReadOnly Property Attribute As Global.RnD.BusinessLayer.Interfaces.IAttribute Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Attribute
            Get
                Return New Attribute.AttributeObject(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property Attributes() As Global.RnD.BusinessLayer.Interfaces.IAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Attributes
            Get
                ' Attributes is named without a namespace prefix, unlike Attribute just above,
                ' whose class is qualified with Attribute.
                Return New Attributes(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property Comment() As Global.RnD.BusinessLayer.Interfaces.Comment.IComment Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Comment
            Get
                ' A new Comment.Comment is built per read.
                Return New Comment.Comment(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Layout() As Global.RnD.BusinessLayer.Interfaces.Layout.ILayout Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Layout
            Get
                ' A new Layout.Layout is built per read. Layouts below builds the plural class.
                Return New Layout.Layout(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Layouts() As Global.RnD.BusinessLayer.Interfaces.Layout.ILayouts Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Layouts
            Get
                ' The plural Layout.Layouts class is built per read.
                Return New Layout.Layouts(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PivotTable As Global.RnD.BusinessLayer.Interfaces.PivotTable.IPivotTable Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PivotTable
            Get
                ' A new PivotTable.PivotTable is built per read.
                Return New PivotTable.PivotTable(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The property is Authorization, but the class built is Authorization.Authorized, returned
        ''' as IAuthorization.
        ''' </summary>
        Public ReadOnly Property Authorization() As Global.RnD.BusinessLayer.Interfaces.Authorize.IAuthorization Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Authorization
            Get
                Return New Authorization.Authorized(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ValueFormatter() As Global.RnD.BusinessLayer.Interfaces.Common.IValueFormatter Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ValueFormatter
            Get
                ' ValueFormatter is named without a namespace prefix. A new formatter is built on
                ' every read.
                Return New ValueFormatter(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Launchpad As Global.RnD.BusinessLayer.Interfaces.Launchpad.ILaunchpad Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Launchpad
            Get
                ' A new Launchpad.Launchpad is built per read.
                Return New Launchpad.Launchpad(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The class comes from the Licensing namespace while its interface comes from
        ''' Interfaces.License. It is built new on each read.
        ''' </summary>
        Public ReadOnly Property License As Global.RnD.BusinessLayer.Interfaces.License.ILicense Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.License
            Get
                Return New Licensing.License(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Report() As Global.RnD.BusinessLayer.Interfaces.Report.IReport Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Report
            Get
                ' A new Report.Report is built per read.
                Return New Report.Report(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Reports() As Global.RnD.BusinessLayer.Interfaces.Report.IReports Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Reports
            Get
                ' The plural Report.Reports class is built per read.
                Return New Report.Reports(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This returns Unilink.IEntityLoader. GenericEntityLoader further down returns
        ''' RALSATO.IEntityLoader, a different interface with the same simple name, so the namespace
        ''' decides which loader a caller gets.
        ''' </summary>
        Public ReadOnly Property EntityLoader As Global.RnD.BusinessLayer.Interfaces.Unilink.IEntityLoader Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EntityLoader
            Get
                Return New Unilink.EntityLoader(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Unlike most getters, this caches its object. The first read creates it and later reads
        ''' return the same one, so any state it holds survives SaveChanges, which clears only the
        ''' specification cache.
        ''' </summary>
        Public ReadOnly Property WellType As Global.RnD.BusinessLayer.Interfaces.PlateType.IWellType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WellType
            Get
                ' On the first read the field is Nothing and the object is built. On later reads
                ' the test fails and the stored object is returned.
                If mWelltype Is Nothing Then
                    mWelltype = New PlateType.WellType(mFactorySession)
                End If
                Return mWelltype
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property WellTypes As Global.RnD.BusinessLayer.Interfaces.PlateType.IWellTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WellTypes
            Get
                ' This uses the same empty-field test as WellType, applied to the well type
                ' collection.
                If mWelltypes Is Nothing Then
                    mWelltypes = New PlateType.WellTypes(mFactorySession)
                End If
                Return mWelltypes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypes As Global.RnD.BusinessLayer.Interfaces.PlateType.IPlateTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateTypes
            Get
                ' This is the first-read test for PlateTypes. Once the field holds an object, the
                ' constructor call below is skipped.
                If mPlateTypes Is Nothing Then
                    mPlateTypes = New PlateType.PlateTypes(mFactorySession)
                End If
                Return mPlateTypes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateType As Global.RnD.BusinessLayer.Interfaces.PlateType.IPlateType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateType
            Get
                ' This is the first-read test for PlateType. It compares against Nothing only, so
                ' the stored object is kept whatever its own state.
                If mPlateType Is Nothing Then
                    mPlateType = New PlateType.PlateType(mFactorySession)
                End If
                Return mPlateType
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypeAttributes As Global.RnD.BusinessLayer.Interfaces.IPlateTypeAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateTypeAttributes
            Get
                ' This is the first-read test for PlateTypeAttributes.
                If mPlateTypeAttributes Is Nothing Then
                    mPlateTypeAttributes = New PlateType.PlateTypeAttributes(mFactorySession)
                End If
                Return mPlateTypeAttributes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypeInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IPlateTypeInfoProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateTypeInfoProfileAttributes
            Get
                ' This is the first-read test for PlateTypeInfoProfileAttributes.
                If mPlateTypeInfoProfileAttributes Is Nothing Then
                    mPlateTypeInfoProfileAttributes = New PlateType.PlateTypeInfoProfileAttributes(mFactorySession)
                End If
                Return mPlateTypeInfoProfileAttributes
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, and the same instance is returned afterwards.
        ''' </summary>
        Public ReadOnly Property PlateTypeAccessRights As Global.RnD.BusinessLayer.Interfaces.IPlateTypeAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateTypeAccessRights
            Get
                ' This is the first-read test for PlateTypeAccessRights.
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
        Public ReadOnly Property WorksheetType As Global.RnD.BusinessLayer.Interfaces.WorksheetType.IWorksheetType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetType
            Get
                ' This is the first-read test for WorksheetType. The object stays bound to the
                ' session the factory had when it was built.
                If mWorksheetType Is Nothing Then
                    mWorksheetType = New WorksheetType.WorksheetType(mFactorySession)
                End If
                Return mWorksheetType
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeAttributes As Global.RnD.BusinessLayer.Interfaces.IWorksheetTypeAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetTypeAttributes
            Get
                ' This is the first-read test for WorksheetTypeAttributes.
                If mWorksheetTypeAttributes Is Nothing Then
                    mWorksheetTypeAttributes = New WorksheetType.WorksheetTypeAttributes(mFactorySession)
                End If
                Return mWorksheetTypeAttributes
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IWorksheetTypeInfoProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetTypeInfoProfileAttributes
            Get
                ' This is the first-read test for WorksheetTypeInfoProfileAttributes.
                If mWorksheetTypeInfoProfileAttributes Is Nothing Then
                    mWorksheetTypeInfoProfileAttributes = New WorksheetType.WorksheetTypeInfoProfileAttributes(mFactorySession)
                End If
                Return mWorksheetTypeInfoProfileAttributes
            End Get
        End Property

        Public ReadOnly Property WorksheetTypeAccessRights As Global.RnD.BusinessLayer.Interfaces.IWorksheetTypeAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetTypeAccessRights
            Get
                ' This is the first-read test for WorksheetTypeAccessRights.
                If mWorksheetTypeAccessRights Is Nothing Then
                    mWorksheetTypeAccessRights = New WorksheetType.WorksheetTypeAccessRights(mFactorySession)
                End If
                Return mWorksheetTypeAccessRights
            End Get
        End Property

        Public ReadOnly Property WorksheetTypes As Global.RnD.BusinessLayer.Interfaces.WorksheetType.IWorksheetTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetTypes
            Get
                ' This is the first-read test for WorksheetTypes.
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
        Public ReadOnly Property WorksheetAccessRights As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheetAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetAccessRights
            Get
                ' No backing field is involved, so every read constructs
                ' Worksheet.WorksheetAccessRights again.
                Return New Worksheet.WorksheetAccessRights(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read. The workflow template getters down to WorkflowTemplates all share
        ''' this pattern.
        ''' </summary>
        Public ReadOnly Property WorkflowTemplate As Global.RnD.BusinessLayer.Interfaces.WorkflowTemplate.IWorkflowTemplate Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplate
            Get
                ' This is the first-read test for WorkflowTemplate.
                If mWorkflowTemplate Is Nothing Then
                    mWorkflowTemplate = New WorkflowTemplate.WorkflowTemplate(mFactorySession)
                End If
                Return mWorkflowTemplate
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplateAttributes As Global.RnD.BusinessLayer.Interfaces.IWorkflowTemplateAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplateAttributes
            Get
                ' This is the first-read test for WorkflowTemplateAttributes.
                If mWorkflowTemplateAttributes Is Nothing Then
                    mWorkflowTemplateAttributes = New WorkflowTemplate.WorkflowTemplateAttributes(mFactorySession)
                End If
                Return mWorkflowTemplateAttributes
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplateInfoProfileAttributes As Global.RnD.BusinessLayer.Interfaces.IWorkflowTemplateInfoProfileAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplateInfoProfileAttributes
            Get
                ' This is the first-read test for WorkflowTemplateInfoProfileAttributes.
                If mWorkflowTemplateInfoProfileAttributes Is Nothing Then
                    mWorkflowTemplateInfoProfileAttributes = New WorkflowTemplate.WorkflowTemplateInfoProfileAttributes(mFactorySession)
                End If
                Return mWorkflowTemplateInfoProfileAttributes
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplateAccessRights As Global.RnD.BusinessLayer.Interfaces.IWorkflowTemplateAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplateAccessRights
            Get
                ' This is the first-read test for WorkflowTemplateAccessRights.
                If mWorkflowTemplateAccessRights Is Nothing Then
                    mWorkflowTemplateAccessRights = New WorkflowTemplate.WorkflowTemplateAccessRights(mFactorySession)
                End If
                Return mWorkflowTemplateAccessRights
            End Get
        End Property

        Public ReadOnly Property WorkflowTemplates As Global.RnD.BusinessLayer.Interfaces.WorkflowTemplate.IWorkflowTemplates Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkflowTemplates
            Get
                ' This is the first-read test for WorkflowTemplates.
                If mWorkflowTemplates Is Nothing Then
                    mWorkflowTemplates = New WorkflowTemplate.WorkflowTemplates(mFactorySession)
                End If
                Return mWorkflowTemplates
            End Get
        End Property

        ''' <summary>
        ''' Protocol and Protocols are not cached, unlike the workflow template getters just above.
        ''' Each read builds a new object.
        ''' </summary>
        Public ReadOnly Property Protocol As Global.RnD.BusinessLayer.Interfaces.Protocol.IProtocol Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Protocol
            Get
                Return New Protocol.Protocol(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Protocols As Global.RnD.BusinessLayer.Interfaces.Protocol.IProtocols Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Protocols
            Get
                ' The plural Protocol.Protocols class is built per read.
                Return New Protocol.Protocols(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Condition As Global.RnD.BusinessLayer.Interfaces.Condition.ICondition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Condition
            Get
                ' A new Condition.Condition is built per read, separate from ConditionSet.
                Return New Condition.Condition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Study As Global.RnD.BusinessLayer.Interfaces.Study.IStudy Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Study
            Get
                ' A new Study.Study is built per read. Studies below builds the plural class.
                Return New Study.Study(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Studies As Global.RnD.BusinessLayer.Interfaces.Study.IStudies Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Studies
            Get
                ' The plural Study.Studies class is built per read.
                Return New Study.Studies(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This builds a new UserManagement.UserProfile, whereas the User property above returns
        ''' the session's own User object instead of constructing one.
        ''' </summary>
        Public ReadOnly Property UserProfile As Global.RnD.BusinessLayer.Interfaces.UserManagement.IUserProfile Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.UserProfile
            Get
                Return New UserManagement.UserProfile(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property UserAttributes As Global.RnD.BusinessLayer.Interfaces.UserManagement.IUserAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.UserAttributes
            Get
                ' A new UserManagement.UserAttributes is built per read.
                Return New UserManagement.UserAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property SubstitutionSyntax() As Global.RnD.BusinessLayer.Interfaces.SubstitutionSyntax.ISubstitutionSyntax _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SubstitutionSyntax
            Get
                ' A new SubstitutionSyntax.SubstitutionSyntax is built per read.
                Return New SubstitutionSyntax.SubstitutionSyntax(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' UniqueCodeGenerator and SampleChildElementCodeGenerator both return
        ''' IUniqueCodeGenerator. This one builds the unqualified UniqueCodeGenerator class.
        ''' </summary>
        Public ReadOnly Property UniqueCodeGenerator() As Global.RnD.BusinessLayer.Interfaces.Common.IUniqueCodeGenerator Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.UniqueCodeGenerator
            Get
                Return New UniqueCodeGenerator(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This has the same declared type as UniqueCodeGenerator, but it builds
        ''' Request.SampleChildElementCodeGenerator. The property chosen decides which generator
        ''' class runs behind the shared interface.
        ''' </summary>
        Public ReadOnly Property SampleChildElementCodeGenerator() As Global.RnD.BusinessLayer.Interfaces.Common.IUniqueCodeGenerator Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SampleChildElementCodeGenerator
            Get
                Return New Request.SampleChildElementCodeGenerator(mFactorySession)
            End Get
        End Property


        Public ReadOnly Property UnilabCalendar As Global.RnD.BusinessLayer.Interfaces.Common.IUnilabCalendar Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.UnilabCalendar
            Get
                ' The calendar class comes from the Common namespace and is built new on each
                ' read.
                Return New Common.UnilabCalendar(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Worksheet As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheet Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Worksheet
            Get
                ' A new Worksheet.Worksheet is built per read. It is not cached, unlike
                ' WorksheetType.
                Return New Worksheet.Worksheet(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorksheetInfoCards As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheetInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorksheetInfoCards
            Get
                ' A new Worksheet.WorksheetInfoCards is built per read.
                Return New Worksheet.WorksheetInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Global.RnD.BusinessLayer.Interfaces.Worksheet.IWorksheets Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Worksheets
            Get
                ' The plural Worksheet.Worksheets class is built per read.
                Return New Worksheet.Worksheets(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Plates As Global.RnD.BusinessLayer.Interfaces.Plate.IPlates Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Plates
            Get
                ' A new Plate.Plates is built per read.
                Return New Plate.Plates(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Chart, Charts, ChartDataPoint and ChartDataPoints build Chart-namespace classes, each
        ''' new on every read.
        ''' </summary>
        Public ReadOnly Property Chart As Global.RnD.BusinessLayer.Interfaces.Chart.IChart Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Chart
            Get
                Return New Chart.Chart(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Charts As Global.RnD.BusinessLayer.Interfaces.Chart.ICharts Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Charts
            Get
                ' The plural Chart.Charts class is built per read.
                Return New Chart.Charts(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ChartDataPoint As Global.RnD.BusinessLayer.Interfaces.Chart.IChartDataPoint Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ChartDataPoint
            Get
                ' A new Chart.ChartDataPoint is built per read.
                Return New Chart.ChartDataPoint(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ChartDataPoints As Global.RnD.BusinessLayer.Interfaces.Chart.IChartDataPoints Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ChartDataPoints
            Get
                ' The plural Chart.ChartDataPoints class is built per read.
                Return New Chart.ChartDataPoints(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' Chart types come from their own ChartType namespace, separate from Chart, and are built
        ''' new per read.
        ''' </summary>
        Public ReadOnly Property ChartType As Global.RnD.BusinessLayer.Interfaces.ChartType.IChartType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ChartType
            Get
                Return New ChartType.ChartType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ChartTypes As Global.RnD.BusinessLayer.Interfaces.ChartType.IChartTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ChartTypes
            Get
                ' The plural ChartType.ChartTypes class is built per read.
                Return New ChartType.ChartTypes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EventTemplate As Global.RnD.BusinessLayer.Interfaces.EventTemplate.IEventTemplate Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EventTemplate
            Get
                ' A new EventTemplate.EventTemplate is built per read.
                Return New EventTemplate.EventTemplate(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' EventTemplates is named without a namespace prefix, unlike EventTemplate just above.
        ''' </summary>
        Public ReadOnly Property EventTemplates As Global.RnD.BusinessLayer.Interfaces.EventTemplate.IEventTemplates Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EventTemplates
            Get
                Return New EventTemplates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property MeasurementRanges() As Global.RnD.BusinessLayer.Interfaces.MeasurementRanges.IMeasurementRanges Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.MeasurementRanges
            Get
                ' A new MeasurementRanges.MeasurementRanges is built per read.
                Return New MeasurementRanges.MeasurementRanges(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The interface sits in the MeasurementRanges namespace, but the class is taken from the
        ''' SpreadSheet namespace.
        ''' </summary>
        Public ReadOnly Property SpreadSheetMeasurementRanges() As Global.RnD.BusinessLayer.Interfaces.MeasurementRanges.ISpreadSheetMeasurementRanges Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SpreadSheetMeasurementRanges
            Get
                Return New SpreadSheet.SpreadSheetMeasurementRanges(mFactorySession)
            End Get
        End Property


        ''' <summary>
        ''' EquipmentType, EquipmentTypeEquipments and EquipmentTypes build EquipmentType-namespace
        ''' classes, each new on every read.
        ''' </summary>
        Public ReadOnly Property EquipmentType As Global.RnD.BusinessLayer.Interfaces.EquipmentType.IEquipmentType Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentType
            Get
                Return New EquipmentType.EquipmentType(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentTypeEquipments As Global.RnD.BusinessLayer.Interfaces.EquipmentType.IEquipmentTypeEquipments Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentTypeEquipments
            Get
                ' A new EquipmentType.EquipmentTypeEquipments is built per read.
                Return New EquipmentType.EquipmentTypeEquipments(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentTypes As Global.RnD.BusinessLayer.Interfaces.EquipmentType.IEquipmentTypes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentTypes
            Get
                ' The plural EquipmentType.EquipmentTypes class is built per read.
                Return New EquipmentType.EquipmentTypes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Equipment and the Equipment-namespace getters below each build a new object per read.
        ''' </summary>
        Public ReadOnly Property Equipment As Global.RnD.BusinessLayer.Interfaces.Equipment.IEquipment Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Equipment
            Get
                Return New Equipment.Equipment(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentConstants As Global.RnD.BusinessLayer.Interfaces.Equipment.IEquipmentConstants Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentConstants
            Get
                ' A new Equipment.EquipmentConstants is built per read.
                Return New Equipment.EquipmentConstants(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentAccessRights As Global.RnD.BusinessLayer.Interfaces.Equipment.IEquipmentAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentAccessRights
            Get
                ' A new Equipment.EquipmentAccessRights is built per read.
                Return New Equipment.EquipmentAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentAttributes As Global.RnD.BusinessLayer.Interfaces.Equipment.IEquipmentAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentAttributes
            Get
                ' A new Equipment.EquipmentAttributes is built per read.
                Return New Equipment.EquipmentAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property EquipmentInterventions As Global.RnD.BusinessLayer.Interfaces.Equipment.IEquipmentInterventions Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.EquipmentInterventions
            Get
                ' A new Equipment.EquipmentInterventions is built per read.
                Return New Equipment.EquipmentInterventions(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Equipments As Global.RnD.BusinessLayer.Interfaces.Equipment.IEquipments Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Equipments
            Get
                ' The plural Equipment.Equipments class is built per read.
                Return New Equipment.Equipments(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Workspaces As Global.RnD.BusinessLayer.Interfaces.Workspace.IWorkspaces Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Workspaces
            Get
                ' A new Workspace.Workspaces is built per read.
                Return New Workspace.Workspaces(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property WorkspaceAttributes As Global.RnD.BusinessLayer.Interfaces.Workspace.IWorkspaceAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkspaceAttributes
            Get
                ' A new Workspace.WorkspaceAttributes is built per read.
                Return New Workspace.WorkspaceAttributes(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The declared type here is Interfaces.IWorkspaceAccessRights, outside the
        ''' Interfaces.Workspace namespace used by the two getters above. The class itself still
        ''' comes from Workspace.
        ''' </summary>
        Public ReadOnly Property WorkspaceAccessRights As Global.RnD.BusinessLayer.Interfaces.IWorkspaceAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.WorkspaceAccessRights
            Get
                Return New Workspace.WorkspaceAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Style As Global.RnD.BusinessLayer.Interfaces.Style.IStyle Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Style
            Get
                ' A new Style.Style is built per read.
                Return New Style.Style(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Styles As Global.RnD.BusinessLayer.Interfaces.Style.IStyles Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Styles
            Get
                ' The plural Style.Styles class is built per read.
                Return New Style.Styles(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property UnitConverter As Global.RnD.BusinessLayer.Interfaces.Converters.IUnitConverter Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.UnitConverter
            Get
                ' The converter class comes from the Common namespace and is built new per read.
                Return New Common.UnitConverter(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property GlossarySynchronizerForWorkspace() _
            As Global.RnD.BusinessLayer.Interfaces.GlossarySync.IGlossarySynchronizerForWorkspace _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.GlossarySynchronizerForWorkspace
            Get
                ' The synchronizer receives the factory's session. The settings getter below does
                ' not.
                Return New GlossarySync.GlossarySynchronizerForWorkspace(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property GlossarySynchronizerSettings() _
            As Global.RnD.BusinessLayer.Interfaces.GlossarySync.IGlossarySynchronizerSettings _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.GlossarySynchronizerSettings
            Get
                ' This is the only getter that does not receive the session. It returns a fresh
                ' settings object with no link to this factory's connection.
                Return New GlossarySync.GlossarySynchronizerSettings()
            End Get
        End Property

        Public ReadOnly Property DataLanguages As Global.RnD.BusinessLayer.Interfaces.DataLanguages.IDataLanguages _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.DataLanguages
            Get
                ' A new DataLanguages.DataLanguages is built per read.
                Return New DataLanguages.DataLanguages(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ApplicationCultures As Global.RnD.BusinessLayer.Interfaces.ApplicationCultures.IApplicationCultures _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ApplicationCultures
            Get
                ' A new ApplicationCultures.ApplicationCultures is built per read.
                Return New ApplicationCultures.ApplicationCultures(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ApplicationLanguage() As Global.RnD.BusinessLayer.Interfaces.IApplicationLanguage _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ApplicationLanguage
            Get
                ' ApplicationLanguage is named without a namespace prefix and is built new per
                ' read.
                Return New ApplicationLanguage(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' The class comes from a namespace written Timezone. Because Visual Basic ignores case, it
        ''' matches the TimeZone spelling, and the property receives the factory's session like the
        ''' others.
        ''' </summary>
        Public ReadOnly Property TimeZone As Global.RnD.BusinessLayer.Interfaces.TimeZone.ITimeZone Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TimeZone
            Get
                Return New Timezone.TimeZone(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Belmebex As Global.RnD.BusinessLayer.Interfaces.Belmebex.IBelmebexBusinessObjectFactory Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Belmebex
            Get
                ' A new container is built on every read and only its Instance is returned.
                ' Repeated reads therefore build repeated containers.
                Return New BelmebexIoCContainer(mFactorySession).Instance
            End Get
        End Property

        Public ReadOnly Property SCC As Global.RnD.BusinessLayer.Interfaces.SCC.ISCCBusinessObjectFactory Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SCC
            Get
                ' As with Belmebex, a new container is built per read and only its Instance is
                ' kept.
                Return New SCCIoCContainer(mFactorySession).Instance
            End Get
        End Property

        ''' <summary>
        ''' A new UserManagement.Contact is built per read.
        ''' </summary>
        Public ReadOnly Property Contact As Global.RnD.BusinessLayer.Interfaces.UserManagement.IContact Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Contact
            Get
                Return New UserManagement.Contact(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' ContactImage is named without a namespace prefix, while Contact and ContactAttributes
        ''' carry the UserManagement qualifier.
        ''' </summary>
        Public ReadOnly Property ContactImage As Global.RnD.BusinessLayer.Interfaces.UserManagement.IContactImage Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ContactImage
            Get
                Return New ContactImage(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ContactAttributes As Global.RnD.BusinessLayer.Interfaces.UserManagement.IContactAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ContactAttributes
            Get
                ' A new UserManagement.ContactAttributes is built per read.
                Return New UserManagement.ContactAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property FWB As Global.RnD.BusinessLayer.Interfaces.FWB.Factory.IFWBBusinessObjectFactory _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.FWB
            Get
                ' As with Belmebex, a new container is built per read and only its Instance is
                ' kept.
                Return New FWB.Factory.FWBIoCContainer(mFactorySession).Instance
            End Get
        End Property

        Public ReadOnly Property TestPlan As Global.RnD.BusinessLayer.Interfaces.TestPlan.ITestPlan Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TestPlan
            Get
                ' A new TestPlan.TestPlan is built per read.
                Return New TestPlan.TestPlan(mFactorySession)
            End Get
        End Property
        ''' <summary>
        ''' The property name is singular, but the class built is Location.LocationLinks, returned
        ''' as ILocationLinks.
        ''' </summary>
        Public ReadOnly Property LocationLink As Global.RnD.BusinessLayer.Interfaces.Location.ILocationLinks Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.LocationLink
            Get
                Return New Location.LocationLinks(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Competence As Global.RnD.BusinessLayer.Interfaces.CompetenceManagement.ICompetence _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Competence
            Get
                ' A new CompetenceManagement.Competence is built per read. Training and
                ' CompetenceTrainingTemplates below come from the same namespace.
                Return New CompetenceManagement.Competence(mFactorySession)
            End Get
        End Property
        Public ReadOnly Property ContextKey As Global.RnD.BusinessLayer.Interfaces.Context.IContextKey Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ContextKey
            Get
                ' The class is reached through EF.ContextKeys, a path different from the
                ' Context.Context class built by the Context getter.
                Return New EF.ContextKeys.ContextKey(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property Training As Global.RnD.BusinessLayer.Interfaces.CompetenceManagement.ITraining _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Training
            Get
                ' A new CompetenceManagement.Training is built per read.
                Return New CompetenceManagement.Training(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property ObjectExporter As Global.RnD.BusinessLayer.Interfaces.ExportObject.IObjectExporter Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.ObjectExporter
            Get
                ' A new ExportObject.ObjectExporter is built per read.
                Return New ExportObject.ObjectExporter(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property CompetenceTrainingTemplates As Global.RnD.BusinessLayer.Interfaces.CompetenceManagement.ICompetenceTrainingTemplates Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.CompetenceTrainingTemplates
            Get
                ' A new CompetenceManagement.CompetenceTrainingTemplates is built per read.
                Return New CompetenceManagement.CompetenceTrainingTemplates(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property RequestInfoFieldParameterSpecSet As Global.RnD.BusinessLayer.Interfaces.IRequestInfoFieldParameterSpecSet Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.RequestInfoFieldParameterSpecSet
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
        Private ReadOnly Property InfoFieldParameterSpecSet As Global.RnD.BusinessLayer.Interfaces.IInfoFieldParameterSpecSet Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.InfoFieldParameterSpecSet
            Get
                ' This builds the same class as RequestInfoFieldParameterSpecSet above, so the two
                ' interface members each get a new object of one class on every read.
                Return New InfoField.InfoFieldParameterSpecSet(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' Cached on first read, like the plate and worksheet type getters.
        ''' </summary>
        Public ReadOnly Property TimedEvent As Global.RnD.BusinessLayer.Interfaces.TimedEvents.ITimedEvent Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.TimedEvent
            Get
                ' This is the first-read test for TimedEvent. A stored timed event is returned as
                ' is on later reads.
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
        Private mSystemConfiguration As Global.RnD.BusinessLayer.Interfaces.SystemConfiguration.ISystemConfiguration = Nothing

        ''' <summary>
        ''' Cached on first read, and the same instance is returned for the life of the factory.
        ''' </summary>
        Public ReadOnly Property SystemConfiguration As Global.RnD.BusinessLayer.Interfaces.SystemConfiguration.ISystemConfiguration Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.SystemConfiguration
            Get
                ' This is the first-read test for SystemConfiguration. The class is named without
                ' a namespace prefix.
                If mSystemConfiguration Is Nothing Then
                    mSystemConfiguration = New SystemConfiguration(mFactorySession)
                End If
                Return mSystemConfiguration
            End Get
        End Property

        ''' <summary>
        ''' This is the backing field for Integration. It stays Nothing until the first read.
        ''' </summary>
        Private mIntegration As Global.RnD.BusinessLayer.Interfaces.Integration.IIntegration

        ''' <summary>
        ''' Cached on first read. The type name is fully qualified, as it is for
        ''' AccessRightDefinition and PlateSpreadSheetInfoField.
        ''' </summary>
        Public ReadOnly Property Integration As Global.RnD.BusinessLayer.Interfaces.Integration.IIntegration Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Integration
            Get
                ' This is the first-read test for Integration. The integration responses that
                ' SaveChanges clears after a failure belong to the session, not to this object.
                If mIntegration Is Nothing Then
                    mIntegration = New BusinessLayer.EF.Integration.Integration(mFactorySession)
                End If
                Return mIntegration
            End Get
        End Property

        Public ReadOnly Property AccessRightDefinition As Global.RnD.BusinessLayer.Interfaces.UserManagement.IAccessRightDefinition Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.AccessRightDefinition
            Get
                ' A new UserManagement.AccessRightDefinition is built per read, reached through
                ' the fully written BusinessLayer.EF path.
                Return New BusinessLayer.EF.UserManagement.AccessRightDefinition(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property GenericEntityLoader As Global.RnD.BusinessLayer.Interfaces.RALSATO.IEntityLoader Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.GenericEntityLoader
            Get
                ' This builds RALSATO.GenericEntityLoader for the RALSATO interface, as distinct
                ' from the Unilink loader returned by EntityLoader.
                Return New RALSATO.GenericEntityLoader(mFactorySession)
            End Get
        End Property

        ''' <summary>
        ''' This starts as False and is set to True by Dispose. It is read by IsDisposed and by the
        ''' guard in Dispose.
        ''' </summary>
        Private mDisposedValue As Boolean

        ''' <summary>
        ''' This becomes True after the first Dispose call. None of the property getters in this
        ''' class check it, so they still hand out objects bound to the disposed session.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.IsDisposed
            Get
                ' This reports the flag as it stands. A factory that was never disposed reports
                ' False.
                Return mDisposedValue
            End Get
        End Property

        Public ReadOnly Property Plate As Global.RnD.BusinessLayer.Interfaces.Plate.IPlate Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.Plate
            Get
                ' A new Plate.Plate is built per read. The plate getters that follow each do the
                ' same, while plate types are cached.
                Return New Plate.Plate(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateAssignProcedures As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateAssignProcedures
            Get
                ' The property and class are plural, but the declared type IPlateAssignProcedure
                ' is singular.
                Return New Plate.PlateAssignProcedures(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoCards As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateInfoCards Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateInfoCards
            Get
                ' A new Plate.PlateInfoCards is built per read.
                Return New Plate.PlateInfoCards(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateAccessRights As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateAccessRights Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateAccessRights
            Get
                ' A new Plate.PlateAccessRights is built per read.
                Return New Plate.PlateAccessRights(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateAttributes As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateAttributes Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateAttributes
            Get
                ' A new Plate.PlateAttributes is built per read.
                Return New Plate.PlateAttributes(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateInfoFields As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateInfoField Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateInfoFields
            Get
                ' The property is plural, but both the class Plate.PlateInfoField and its
                ' interface are singular.
                Return New Plate.PlateInfoField(mFactorySession)
            End Get
        End Property

        Public ReadOnly Property PlateSpreadSheetInfoField() _
            As Global.RnD.BusinessLayer.Interfaces.Plate.IPlateSpreadSheetInfoField _
            Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.PlateSpreadSheetInfoField
            Get
                ' A new PlateSpreadSheetInfoField is built per read, reached through the fully
                ' written BusinessLayer.EF.Plate path.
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
                ' Dispose() passes True here. A call with False skips the session entirely and
                ' only sets the flag below.
                If aDisposing Then
                    ' The null check covers a factory built from the wrapping constructor with
                    ' Nothing.
                    If mFactorySession IsNot Nothing Then
                        ' Ending the session affects every business object this factory has handed
                        ' out, including those kept in the backing fields, since all were built
                        ' with this session.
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


        ''' <summary>
        ''' In Not X Is Nothing, the Is comparison binds more tightly than Not, so the expression
        ''' reads as Not (X Is Nothing). For example, a resolver returning an object gives True, and
        ''' one returning Nothing gives False.
        ''' </summary>
        Public ReadOnly Property IsSolverInstalled As Boolean Implements Global.RnD.BusinessLayer.Interfaces.Factory.IBusinessObjectFactory.IsSolverInstalled
            Get
                ' Every read asks SolverResolver again, and nothing is cached. The result is True
                ' whenever a solver is returned for this session.
                Return (Not SolverService.SolverResolver.GetSolver(Me.mFactorySession) Is Nothing)
            End Get
        End Property
#End Region

    End Class

End Namespace
