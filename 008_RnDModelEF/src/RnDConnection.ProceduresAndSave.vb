' Extends an Entity Framework 6 DbContext with code-first entity sets, typed wrappers over
' database stored procedures and composable store functions, and a custom save pipeline. Every
' wrapper turns each argument into a named ObjectParameter, using a type-only parameter when the
' argument is Nothing so the database receives a typed null, and runs it through the underlying
' ObjectContext. The SaveChanges overload detects changes once, switches automatic detection off,
' runs pre-save work, then picks a bulk or batched write by the number of pending entries, and
' finally runs post-save history and access-right work. HistoryEntities is state shared across
' calls: ManageHistory and AddHistoryEntities fill it before a save, post-save processing reads
' it, and the save's Finally block always empties it.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Validation
Imports System.Linq
Imports System.Text
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Logger
Imports RnD.Model.EF.DataLocalization
Imports RnD.Model.EF.ExtensionMethods
Imports Z.EntityFramework.Extensions

Partial Public Class RnDConnection
  Inherits DbContext

#Region "EntityFramework Requirements"

#Region "Code First"

  ''' <summary>
  ''' Code-first sets. Each one queries and tracks the entity class of the same name, alongside the
  ''' model's other sets.
  ''' </summary>
  Public Property RndvRqIiDc As DbSet(Of RndvRqIiDc)
  Public Property RndvSchEvIiDc As DbSet(Of RndvSchEvIiDc)
  Public Property RndvWfIiDc As DbSet(Of RndvWfIiDc)
  Public Property RndvWsIiDc As DbSet(Of RndvWsIiDc)
  Public Property RndvSpIiDc As DbSet(Of RndvSpIiDc)
  Public Property RndvIpIeDc As DbSet(Of RndvIpIeDc)
  Public Property RndvMtCellDc As DbSet(Of RndvMtCellDc)
#End Region

#Region "Stored Procedures"
  ''' <summary>
  ''' anSeq is created by the caller and passed straight through as the procedure's output
  ''' parameter, so the produced value is read from anSeq.Value after the call. The Integer returned
  ''' is the affected-row count from the non-generic ExecuteFunction, not the sequence value.
  ''' </summary>
  Public Overridable Function RndprGetSeqNextValue(ByVal asSequenceFor As String, ByVal anSeq As ObjectParameter) As Integer
    ' A Nothing string becomes a parameter that carries only its type, which EF sends as a typed
    ' database null. The name must match the function import's parameter name exactly.
    Dim asSequenceForParameter As ObjectParameter = If(asSequenceFor IsNot Nothing, New ObjectParameter("asSequenceFor", asSequenceFor), New ObjectParameter("asSequenceFor", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction("RndprGetSeqNextValue", asSequenceForParameter, anSeq)
  End Function

  ''' <summary>
  ''' Same output pattern as RndprGetSeqNextValue, with an extra size argument. The produced value
  ''' again arrives in anSeq.Value rather than in the return value.
  ''' </summary>
  Public Overridable Function RndprGetSeqNextValueRange(ByVal asSequenceFor As String, ByVal range_size As Nullable(Of Decimal), ByVal anSeq As ObjectParameter) As Integer
    Dim asSequenceForParameter As ObjectParameter = If(asSequenceFor IsNot Nothing, New ObjectParameter("asSequenceFor", asSequenceFor), New ObjectParameter("asSequenceFor", GetType(String)))
    ' The parameter name here is "Range_size", with a capital R and unlike the argument name, and
    ' it must stay as the import declares it.
    Dim rangeSizeParameter As ObjectParameter = If(range_size.HasValue, New ObjectParameter("Range_size", range_size), New ObjectParameter("Range_size", GetType(Decimal)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction("RndprGetSeqNextValueRange", asSequenceForParameter, rangeSizeParameter, anSeq)
  End Function

  ''' <summary>
  ''' anTOP and anSKIP are passed through unchanged, so any paging happens inside the procedure. The
  ''' returned ObjectResult streams rows and can be enumerated only once, so materialize it with
  ''' ToList when it is needed twice.
  ''' </summary>
  Public Overridable Function RndprGetSpecificationsWithVersionFiltered(ByVal asSearchString As String, ByVal includeHistoric As Nullable(Of Boolean), ByVal searchInSpecificationStatus As Nullable(Of Boolean), ByVal anPrefCONTEXT As Nullable(Of Decimal), ByVal anTOP As Nullable(Of Long), ByVal anSKIP As Nullable(Of Long)) As ObjectResult(Of RndprGetSpecificationsWithVersionFiltered_Result)
    Dim asSearchStringParameter As ObjectParameter = If(asSearchString IsNot Nothing, New ObjectParameter("asSearchString", asSearchString), New ObjectParameter("asSearchString", GetType(String)))
    Dim includeHistoricParameter As ObjectParameter = If(includeHistoric.HasValue, New ObjectParameter("IncludeHistoric", includeHistoric), New ObjectParameter("IncludeHistoric", GetType(Boolean)))
    Dim searchInSpecificationStatusParameter As ObjectParameter = If(searchInSpecificationStatus.HasValue, New ObjectParameter("SearchInSpecificationStatus", searchInSpecificationStatus), New ObjectParameter("SearchInSpecificationStatus", GetType(Boolean)))
    Dim anPrefCONTEXTParameter As ObjectParameter = If(anPrefCONTEXT.HasValue, New ObjectParameter("anPrefCONTEXT", anPrefCONTEXT), New ObjectParameter("anPrefCONTEXT", GetType(Decimal)))
    Dim anTOPParameter As ObjectParameter = If(anTOP.HasValue, New ObjectParameter("anTOP", anTOP), New ObjectParameter("anTOP", GetType(Long)))
    Dim anSKIPParameter As ObjectParameter = If(anSKIP.HasValue, New ObjectParameter("anSKIP", anSKIP), New ObjectParameter("anSKIP", GetType(Long)))

    ' The generic ExecuteFunction runs the procedure immediately and maps each returned row onto
    ' RndprGetSpecificationsWithVersionFiltered_Result by column name.
    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction(Of RndprGetSpecificationsWithVersionFiltered_Result)("RndprGetSpecificationsWithVersionFiltered", asSearchStringParameter, includeHistoricParameter, searchInSpecificationStatusParameter, anPrefCONTEXTParameter, anTOPParameter, anSKIPParameter)
  End Function

  ''' <summary>
  ''' Of the eight arguments, seven are nullable values and only asInDevelopment is a string. Each
  ''' one left as Nothing reaches the procedure as a typed null.
  ''' </summary>
  Public Overridable Function RndprBomTree(ByVal asSP As Nullable(Of Decimal), ByVal anSP_VERSION As Nullable(Of Decimal), ByVal asLO As Nullable(Of Decimal), ByVal anALTERNATIVE As Nullable(Of Decimal), ByVal anBOM_USAGE As Nullable(Of Decimal), ByVal useBomPath As Nullable(Of Boolean), ByVal adDrillDownDate As Nullable(Of DateTime), ByVal asInDevelopment As String) As ObjectResult(Of RndprBomTree_Result)
    Dim asSPParameter As ObjectParameter = If(asSP.HasValue, New ObjectParameter("asSP", asSP), New ObjectParameter("asSP", GetType(Decimal)))
    Dim anSP_VERSIONParameter As ObjectParameter = If(anSP_VERSION.HasValue, New ObjectParameter("anSP_VERSION", anSP_VERSION), New ObjectParameter("anSP_VERSION", GetType(Decimal)))
    Dim asLOParameter As ObjectParameter = If(asLO.HasValue, New ObjectParameter("asLO", asLO), New ObjectParameter("asLO", GetType(Decimal)))
    Dim anALTERNATIVEParameter As ObjectParameter = If(anALTERNATIVE.HasValue, New ObjectParameter("anALTERNATIVE", anALTERNATIVE), New ObjectParameter("anALTERNATIVE", GetType(Decimal)))
    Dim anBOM_USAGEParameter As ObjectParameter = If(anBOM_USAGE.HasValue, New ObjectParameter("anBOM_USAGE", anBOM_USAGE), New ObjectParameter("anBOM_USAGE", GetType(Decimal)))
    Dim useBomPathParameter As ObjectParameter = If(useBomPath.HasValue, New ObjectParameter("UseBomPath", useBomPath), New ObjectParameter("UseBomPath", GetType(Boolean)))
    ' A missing drill-down date is sent as a typed DateTime null, not as DateTime.MinValue.
    Dim adDrillDownDateParameter As ObjectParameter = If(adDrillDownDate.HasValue, New ObjectParameter("adDrillDownDate", adDrillDownDate), New ObjectParameter("adDrillDownDate", GetType(DateTime)))
    Dim asInDevelopmentParameter As ObjectParameter = If(asInDevelopment IsNot Nothing, New ObjectParameter("asInDevelopment", asInDevelopment), New ObjectParameter("asInDevelopment", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction(Of RndprBomTree_Result)("RndprBomTree", asSPParameter, anSP_VERSIONParameter, asLOParameter, anALTERNATIVEParameter, anBOM_USAGEParameter, useBomPathParameter, adDrillDownDateParameter, asInDevelopmentParameter)
  End Function

  ''' <summary>
  ''' Returns only the affected-row count. No rows or output parameters come back to the caller.
  ''' </summary>
  Public Overridable Function RndprBomImplosion(ByVal anImplosionId As Nullable(Of Decimal), ByVal anSP As Nullable(Of Decimal), ByVal anVersion As Nullable(Of Decimal), ByVal anLo As Nullable(Of Decimal), ByVal asIncludeAlternatives As String) As Integer
    Dim anImplosionIdParameter As ObjectParameter = If(anImplosionId.HasValue, New ObjectParameter("anImplosionId", anImplosionId), New ObjectParameter("anImplosionId", GetType(Decimal)))
    Dim anSPParameter As ObjectParameter = If(anSP.HasValue, New ObjectParameter("anSP", anSP), New ObjectParameter("anSP", GetType(Decimal)))
    Dim anVersionParameter As ObjectParameter = If(anVersion.HasValue, New ObjectParameter("anVersion", anVersion), New ObjectParameter("anVersion", GetType(Decimal)))
    Dim anLoParameter As ObjectParameter = If(anLo.HasValue, New ObjectParameter("anLo", anLo), New ObjectParameter("anLo", GetType(Decimal)))
    Dim asIncludeAlternativesParameter As ObjectParameter = If(asIncludeAlternatives IsNot Nothing, New ObjectParameter("asIncludeAlternatives", asIncludeAlternatives), New ObjectParameter("asIncludeAlternatives", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction("RndprBomImplosion", anImplosionIdParameter, anSPParameter, anVersionParameter, anLoParameter, asIncludeAlternativesParameter)
  End Function

#End Region

  ''' <summary>
  ''' Through DbFunctionAttribute, EF translates a call to this method inside a LINQ to Entities
  ''' query into the store function RnDConnection.RndfGetUsTkPrefList. A direct call builds an
  ''' Entity SQL query whose IQueryable runs only when enumerated and can be composed with further
  ''' operators first.
  ''' </summary>
  <System.Data.Entity.DbFunctionAttribute("RnDConnection", "RndfGetUsTkPrefList")> _
  Public Overridable Function RndfGetUsTkPrefList(ByVal asTkTp As String, ByVal asTk As String, ByVal asPrefName As String) As IQueryable(Of RndfGetUsTkPrefList_Result)
    Dim asTkTpParameter As ObjectParameter = If(asTkTp IsNot Nothing, New ObjectParameter("asTkTp", asTkTp), New ObjectParameter("asTkTp", GetType(String)))
    Dim asTkParameter As ObjectParameter = If(asTk IsNot Nothing, New ObjectParameter("asTk", asTk), New ObjectParameter("asTk", GetType(String)))
    Dim asPrefNameParameter As ObjectParameter = If(asPrefName IsNot Nothing, New ObjectParameter("asPrefName", asPrefName), New ObjectParameter("asPrefName", GetType(String)))

    ' The @ names in the Entity SQL text must equal the ObjectParameter names above, or the query
    ' fails when it executes.
    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.CreateQuery(Of RndfGetUsTkPrefList_Result)("[RnDConnection].[RndfGetUsTkPrefList](@asTkTp, @asTk, @asPrefName)", asTkTpParameter, asTkParameter, asPrefNameParameter)
  End Function

  <System.Data.Entity.DbFunctionAttribute("RnDConnection", "RndfGetUsLyPrefList")> _
  Public Overridable Function RndfGetUsLyPrefList(ByVal asLyTp As String, ByVal asLy As String, ByVal asPrefName As String) As IQueryable(Of RndfGetUsLyPrefList_Result)
    Dim asLyTpParameter As ObjectParameter = If(asLyTp IsNot Nothing, New ObjectParameter("asLyTp", asLyTp), New ObjectParameter("asLyTp", GetType(String)))
    Dim asLyParameter As ObjectParameter = If(asLy IsNot Nothing, New ObjectParameter("asLy", asLy), New ObjectParameter("asLy", GetType(String)))
    Dim asPrefNameParameter As ObjectParameter = If(asPrefName IsNot Nothing, New ObjectParameter("asPrefName", asPrefName), New ObjectParameter("asPrefName", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.CreateQuery(Of RndfGetUsLyPrefList_Result)("[RnDConnection].[RndfGetUsLyPrefList](@asLyTp, @asLy, @asPrefName)", asLyTpParameter, asLyParameter, asPrefNameParameter)
  End Function

  ''' <summary>
  ''' Reuses RndfGetUsTkPrefList_Result as its row type, so the columns of RndfGetUsPrefList must
  ''' fit that class.
  ''' </summary>
  <System.Data.Entity.DbFunctionAttribute("RnDConnection", "RndfGetUsPrefList")> _
  Public Overridable Function RndfGetUsPrefList(ByVal asPrefTp As String, ByVal asPrefName As String) As IQueryable(Of RndfGetUsTkPrefList_Result)
    Dim asPrefTpParameter As ObjectParameter = If(asPrefTp IsNot Nothing, New ObjectParameter("asPrefTp", asPrefTp), New ObjectParameter("asPrefTp", GetType(String)))
    Dim asPrefNameParameter As ObjectParameter = If(asPrefName IsNot Nothing, New ObjectParameter("asPrefName", asPrefName), New ObjectParameter("asPrefName", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.CreateQuery(Of RndfGetUsTkPrefList_Result)("[RnDConnection].[RndfGetUsPrefList](@asPrefTp, @asPrefName)", asPrefTpParameter, asPrefNameParameter)
  End Function

  ''' <summary>
  ''' Same composable pattern. anTk is a nullable Decimal, so Nothing reaches the function as a
  ''' typed null.
  ''' </summary>
  <System.Data.Entity.DbFunctionAttribute("RnDConnection", "RndfGetRpList")> _
  Public Overridable Function RndfGetRpList(ByVal asRpTp As String, ByVal anTk As Nullable(Of Decimal)) As IQueryable(Of RndfGetRpList_Result)
    Dim asRpTpParameter As ObjectParameter = If(asRpTp IsNot Nothing, New ObjectParameter("asRpTp", asRpTp), New ObjectParameter("asRpTp", GetType(String)))
    Dim anTkParameter As ObjectParameter = If(anTk.HasValue, New ObjectParameter("anTk", anTk), New ObjectParameter("anTk", GetType(Decimal)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.CreateQuery(Of RndfGetRpList_Result)("[RnDConnection].[RndfGetRpList](@asRpTp, @anTk)", asRpTpParameter, anTkParameter)
  End Function

  ''' <summary>
  ''' anErrorCode is the caller's output parameter. EF fills output parameters only after the result
  ''' rows have been fully read, so enumerate the returned ObjectResult before reading
  ''' anErrorCode.Value.
  ''' </summary>
  Public Overridable Function RndprCreateLoginUser(ByVal asAuthType As String, ByVal asLogin As String, ByVal asSQLPassword As String, ByVal asDBUser As String, ByVal asDefaultDB As String, ByVal asDefaultSchema As String, ByVal asRole As String, ByVal anErrorCode As ObjectParameter) As ObjectResult(Of RndprCreateLoginUser_Result)
    Dim asAuthTypeParameter As ObjectParameter = If(asAuthType IsNot Nothing, New ObjectParameter("asAuthType", asAuthType), New ObjectParameter("asAuthType", GetType(String)))
    Dim asLoginParameter As ObjectParameter = If(asLogin IsNot Nothing, New ObjectParameter("asLogin", asLogin), New ObjectParameter("asLogin", GetType(String)))
    Dim asSQLPasswordParameter As ObjectParameter = If(asSQLPassword IsNot Nothing, New ObjectParameter("asSQLPassword", asSQLPassword), New ObjectParameter("asSQLPassword", GetType(String)))
    Dim asDBUserParameter As ObjectParameter = If(asDBUser IsNot Nothing, New ObjectParameter("asDBUser", asDBUser), New ObjectParameter("asDBUser", GetType(String)))
    Dim asDefaultDBParameter As ObjectParameter = If(asDefaultDB IsNot Nothing, New ObjectParameter("asDefaultDB", asDefaultDB), New ObjectParameter("asDefaultDB", GetType(String)))
    Dim asDefaultSchemaParameter As ObjectParameter = If(asDefaultSchema IsNot Nothing, New ObjectParameter("asDefaultSchema", asDefaultSchema), New ObjectParameter("asDefaultSchema", GetType(String)))
    Dim asRoleParameter As ObjectParameter = If(asRole IsNot Nothing, New ObjectParameter("asRole", asRole), New ObjectParameter("asRole", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction(Of RndprCreateLoginUser_Result)("RndprCreateLoginUser", asAuthTypeParameter, asLoginParameter, asSQLPasswordParameter, asDBUserParameter, asDefaultDBParameter, asDefaultSchemaParameter, asRoleParameter, anErrorCode)
  End Function

  ''' <summary>
  ''' Same as RndprCreateLoginUser but without the authentication type and password arguments. The
  ''' anErrorCode value is likewise available only after the results are consumed.
  ''' </summary>
  Public Overridable Function RndprCreateExternalLoginUser(ByVal asLogin As String, ByVal asDBUser As String, ByVal asDefaultDB As String, ByVal asDefaultSchema As String, ByVal asRole As String, ByVal anErrorCode As ObjectParameter) As ObjectResult(Of RndprCreateExternalLoginUser_Result)
    Dim asLoginParameter As ObjectParameter = If(asLogin IsNot Nothing, New ObjectParameter("asLogin", asLogin), New ObjectParameter("asLogin", GetType(String)))
    Dim asDBUserParameter As ObjectParameter = If(asDBUser IsNot Nothing, New ObjectParameter("asDBUser", asDBUser), New ObjectParameter("asDBUser", GetType(String)))
    Dim asDefaultDBParameter As ObjectParameter = If(asDefaultDB IsNot Nothing, New ObjectParameter("asDefaultDB", asDefaultDB), New ObjectParameter("asDefaultDB", GetType(String)))
    Dim asDefaultSchemaParameter As ObjectParameter = If(asDefaultSchema IsNot Nothing, New ObjectParameter("asDefaultSchema", asDefaultSchema), New ObjectParameter("asDefaultSchema", GetType(String)))
    Dim asRoleParameter As ObjectParameter = If(asRole IsNot Nothing, New ObjectParameter("asRole", asRole), New ObjectParameter("asRole", GetType(String)))

    Return DirectCast(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext.ExecuteFunction(Of RndprCreateExternalLoginUser_Result)("RndprCreateExternalLoginUser", asLoginParameter, asDBUserParameter, asDefaultDBParameter, asDefaultSchemaParameter, asRoleParameter, anErrorCode)
  End Function
#End Region

#Region "Z_Entity_Framework_Plus"
  ''' <summary>
  ''' The name and key are handed together to LicenseManager.AddLicense by
  ''' Init_Z_EntityFrameworkLicense.
  ''' </summary>
  Private Const Z_EntityFramework_Extensions_LicenseName As String = "<Z_ENTITYFRAMEWORK_EXTENSIONS_LICENSE_NAME>"
  Private Const Z_EntityFramework_Extensions_LicenseKey As String = "<Z_ENTITYFRAMEWORK_EXTENSIONS_LICENSE_KEY>"
#End Region

  ''' <summary>
  ''' Gets the underlying ObjectContext once and stores it in mObjectContext. Later reads return
  ''' that stored reference, and SaveChanges uses it to count pending state entries.
  ''' </summary>
  Public ReadOnly Property ObjectContext() As ObjectContext
    Get
      If mObjectContext Is Nothing Then
        mObjectContext = CType(Me, System.Data.Entity.Infrastructure.IObjectContextAdapter).ObjectContext
      End If
      Return mObjectContext
    End Get
  End Property

  ''' <summary>
  ''' Because the flag is Shared, the license is registered at most once per process whatever the
  ''' number of contexts. After the first call the method always returns True.
  ''' </summary>
  Private Shared Function Init_Z_EntityFrameworkLicense() As Boolean
    If Not mIs_Z_EntityFrameworkLicense_Initialized Then
      LicenseManager.AddLicense(Z_EntityFramework_Extensions_LicenseName, Z_EntityFramework_Extensions_LicenseKey)
      mIs_Z_EntityFrameworkLicense_Initialized = True
    End If
    Return mIs_Z_EntityFrameworkLicense_Initialized
  End Function

  ''' <summary>
  ''' GetObjectType maps an EF proxy type back to the entity class, so the text shows the real class
  ''' name. For an Order entity with keys Id=5 and Rev=2 the result is "Order: Id: 5Rev: 2", and an
  ''' entity with no keys gives "Order: ".
  ''' </summary>
  Public Shared Function GetStringFunction(ByVal aEntity As IEntity) As String
    Dim lEntityType As Type = System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType())
    Dim lStringBuilder As New StringBuilder()
    Dim lPrimaryKeys As List(Of RnD.Common.Model.PrimaryKey) = aEntity.GetPrimaryKey()
    lStringBuilder.Append(lEntityType.Name).Append(": ")
    For Each lPrimaryKey As PrimaryKey In lPrimaryKeys
      lStringBuilder.Append(lPrimaryKey.Name).Append(": ").Append(lPrimaryKey.Value)
    Next

    Return lStringBuilder.ToString()
  End Function

#Region "History"
  ''' <summary>
  ''' Filled by ManageHistory or AddHistoryEntities, read after a successful save, and cleared in
  ''' the Finally of SaveChanges whether the save worked or failed.
  ''' </summary>
  Public Property HistoryEntities As New List(Of History.HistoryObject)
  ''' <summary>
  ''' When set to False, post-save processing skips SaveAuditableEntities, but the collected list is
  ''' still cleared.
  ''' </summary>
  Public Property IsHistoryEnabled() As Boolean = True
#End Region

#Region "Access Rights"
  Public Property EntitiesWithAccessRights As New List(Of IEntityWithAccessRights)
#End Region

#Region "Constructor And Language"

#Region "Connection Id"
  ''' <summary>
  ''' Seeding Random from a new Guid's hash keeps contexts created at the same instant from drawing
  ''' the same number. The value lies between 0 and Int32.MaxValue - 1, and two instances are not
  ''' prevented from matching.
  ''' </summary>
  Public ConnectionID As Integer = New Random(Guid.NewGuid().GetHashCode()).Next()
#End Region

  Friend Property UseDataLanguagePref As NullableBool
  Friend Property DataLanguage As String

  ''' <summary>
  ''' All three fields are assigned before Init runs, so Init can rely on the language settings and
  ''' the delegate container. The history delegate and data language are optional here.
  ''' </summary>
  Public Sub New(ByVal aConnectionString As String, ByVal aUseDataLanguagePref As NullableBool, Optional ByVal aManageHistoryDelegate As Delegates.DelegatesContainer = Nothing, Optional ByVal aDataLanguage As String = Nothing)
    MyBase.New(aConnectionString)
    UseDataLanguagePref = aUseDataLanguagePref
    DataLanguage = aDataLanguage
    mDelegatesContainer = aManageHistoryDelegate
    Init()
  End Sub

  ''' <summary>
  ''' For an existing EntityConnection, aOwnsConnection = True makes the context dispose the
  ''' connection when the context is disposed. Pass False to keep the connection usable afterwards.
  ''' </summary>
  Public Sub New(ByVal aConnection As EntityConnection, ByVal aUseDataLanguagePref As NullableBool, ByVal aManageHistoryDelegate As Delegates.DelegatesContainer, Optional ByVal aOwnsConnection As Boolean = True, Optional ByVal aDataLanguage As String = Nothing)
    MyBase.New(aConnection, aOwnsConnection)
    UseDataLanguagePref = aUseDataLanguagePref
    DataLanguage = aDataLanguage
    mDelegatesContainer = aManageHistoryDelegate
    Init()
  End Sub

  ''' <summary>
  ''' Has the ObjectMaterialized handler signature. Each loaded entity that implements
  ''' IHasLanguageEntity receives a delegate to LanguageCreator.UpdateLanguageInstance, so language
  ''' work goes through this context's data.
  ''' </summary>
  Private Sub Materialized(ByVal sender As Object, ByVal e As ObjectMaterializedEventArgs)
    Dim lEntity As Object = e.Entity
    If TypeOf lEntity Is IHasLanguageEntity AndAlso MyBase.Entry(lEntity) IsNot Nothing Then
      DirectCast(lEntity, IHasLanguageEntity).UpdateLanguageInstanceDelegate = New AddLanguageInstance(AddressOf LanguageCreator.UpdateLanguageInstance)
    End If
  End Sub

#End Region

#Region "Save Changes"
  ''' <summary>
  ''' Sends every plain SaveChanges call through the full pipeline with no reason, no skipped steps
  ''' and no caller transaction.
  ''' </summary>
  Public Overrides Function SaveChanges() As Integer
    Return SaveChanges(Nothing, False, False, Nothing)
  End Function

  ''' <summary>
  ''' Returns the integer result of this call, which is 0 on every successful path because neither
  ''' write branch's count is stored. The caller owns aTransactionScope: it is rolled back here on
  ''' failure, but committing it stays with the caller.
  ''' </summary>
  Public Overloads Function SaveChanges(ByVal aWhyReason As String, Optional ByVal aSkipMultiLanguage As Boolean = False, Optional ByVal aSkipAccessRights As Boolean = False, Optional ByVal aTransactionScope As DbContextTransaction = Nothing) As Integer
    ' The caller's setting is saved so the Finally block can restore it whatever happens.
    Dim lAutoDetectChangesEnabled As Boolean = MyBase.Configuration.AutoDetectChangesEnabled
    Try
      ' Pending edits are detected once, before automatic detection is turned off. From then on,
      ' changes to tracked property values made by the pre-save steps are seen only if those steps
      ' call DetectChanges or set entity state directly.
      MyBase.ChangeTracker.DetectChanges()
      MyBase.Configuration.AutoDetectChangesEnabled = False
      ' Runs before the count, so entries that pre-save steps add or delete count toward the bulk
      ' threshold.
      ExecutePreSaveOperations(aWhyReason, aSkipMultiLanguage, aSkipAccessRights)
      ' The three flags are combined with Or, so one count covers all pending writes. For example,
      ' 2000 pending entries use BatchSaveChanges while 2001 use BulkSaveChanges.
      If Me.ObjectContext.ObjectStateManager.GetObjectStateEntries(EntityState.Added Or EntityState.Deleted Or EntityState.Modified).Count() > 2000 Then
        ' EntityFrameworkManager holds this setting for the whole Z.EntityFramework.Extensions
        ' library. It is set on the bulk path and not set back in this method.
        EntityFrameworkManager.ForceSelectOutput = True
        Me.BulkSaveChanges()
      Else
        Me.BatchSaveChanges()
      End If
      ' Reached only when the write succeeds, so history and access-right work never runs for a
      ' failed save.
      ExecutePostSaveOperations(aSkipAccessRights)
    Catch ex As Exception
      ' Rolling back here, before the exception is rethrown, leaves the caller's transaction
      ' unusable for further work.
      If aTransactionScope IsNot Nothing Then
        aTransactionScope.Rollback()
      End If
      ' The exact-type comparison means a subclass of DbEntityValidationException is rethrown
      ' unchanged, without the detailed message.
      If ex.GetType() = GetType(DbEntityValidationException) Then
        Dim lStringBuilder As New StringBuilder()
        Dim lValidationException As DbEntityValidationException = DirectCast(ex, DbEntityValidationException)
        For Each lValidationResult As DbEntityValidationResult In lValidationException.EntityValidationErrors
          ' Builds lines such as "MyApp.Order failed validation" followed by "- Name : The Name
          ' field is required." for each error. The type printed is the runtime type, which may be
          ' a proxy type.
          lStringBuilder.AppendFormat("{0} failed validation" & vbLf, lValidationResult.Entry.Entity.GetType())
          For Each lValidationError As DbValidationError In lValidationResult.ValidationErrors
            lStringBuilder.AppendFormat("- {0} : {1}", lValidationError.PropertyName, lValidationError.ErrorMessage)
            lStringBuilder.AppendLine()
          Next
        Next
        ' The new exception keeps the original EntityValidationErrors and wraps the original
        ' exception as its inner exception.
        Throw New DbEntityValidationException("Entity Validation Failed - errors follow:" & vbLf & lStringBuilder.ToString(), lValidationException.EntityValidationErrors, lValidationException)
      End If
      ' A bare Throw rethrows the original exception with its stack trace intact.
      Throw
    Finally
      ' Restores the caller's detection setting and discards collected history even after a
      ' failure. A retried save therefore has to gather its history again.
      MyBase.Configuration.AutoDetectChangesEnabled = lAutoDetectChangesEnabled
      HistoryEntities.Clear()
    End Try
  End Function

  ''' <summary>
  ''' SaveAuditableEntities is skipped when history is disabled or nothing was collected.
  ''' Access-right clearing runs unless the caller asked to skip it.
  ''' </summary>
  Private Sub ExecutePostSaveOperations(Optional ByVal aSkipAccessRights As Boolean = False)
    If IsHistoryEnabled AndAlso HistoryEntities.Count > 0 Then
      SaveAuditableEntities()
    End If
    If Not aSkipAccessRights Then
      ClearViewAccessRights()
    End If
  End Sub
#End Region

#Region "Extension Methods"

#Region "History"
  ''' <summary>
  ''' Replaces the list instead of adding to it, so anything added earlier through
  ''' AddHistoryEntities is lost. Call this first, then add extra entries, then save.
  ''' </summary>
  Public Sub ManageHistory(Optional aWhyReason As String = "")
    HistoryEntities = Me.GetHistoryEntities(aWhyReason)
  End Sub

  ''' <summary>
  ''' Appends as given with no duplicate check. A Nothing argument makes AddRange throw
  ''' ArgumentNullException.
  ''' </summary>
  Public Sub AddHistoryEntities(ByVal lHistoryEntities As List(Of History.HistoryObject))
    HistoryEntities.AddRange(lHistoryEntities)
  End Sub
#End Region

#End Region
End Class
