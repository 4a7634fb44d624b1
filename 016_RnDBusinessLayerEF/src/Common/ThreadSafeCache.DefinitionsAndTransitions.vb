' Memoizes configuration and lifecycle lookups in the class's cache fields. Each public GetOrAdd
' or Get method builds a key from its arguments and asks the matching cache for it. A private
' loader in the Loaders region runs only when nothing is stored yet for that key. Most loaders
' delegate to one repository of the BusinessObjectFactory passed in, while the transition and
' event-rule loaders query the RnDConnection directly or through a helper object. The factory or
' connection a caller supplies is used only when a load happens, so the first request for a key
' decides the stored value, and nothing here removes or refreshes an entry.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.ExceptionTypes
Imports RnD.Common.Interfaces
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.Security.DataProtection
Imports System.Collections.Concurrent
Imports System.Data.Entity.Core.Objects.DataClasses
Imports System.Threading
Imports System.Web
Imports LorriVio.Common
Imports LorriVio.Logger
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.MultiTimezone.NodaTime

Namespace Common

  ''' <summary>
  ''' Thread-safe cache
  ''' </summary>
  Partial Public NotInheritable Class ThreadSafeCache

    ''' <summary>
    ''' The key pairs the method id with its version, so each version is cached separately; the
    ''' lambda ignores its key argument and loads from the captured arguments, which describe the
    ''' same object.
    ''' </summary>
    Public Function GetOrAddMethodDefinition(aMt As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As MethodDefinitionFullDTO
      Dim lRes As MethodDefinitionFullDTO

      Dim _ConfigurationalObjectIdentifier As New ConfigurationalObjectIdentifier(aMt, aVersion)

      lRes = mMethodDefinitionDTOCache.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadMethodDefinitionDTO(aMt, aVersion, aBusinessObjectFactory))

      Return lRes
    End Function

    Public Function GetOrAddParameterDefinition(aPr As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As ParameterDefinitionFullDTO
      Dim lRes As ParameterDefinitionFullDTO

      Dim _ConfigurationalObjectIdentifier As New ConfigurationalObjectIdentifier(aPr, aVersion)

      lRes = mParameterDefinition.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadParameterDefinition(aPr, aVersion, aBusinessObjectFactory))

      Return lRes
    End Function

    ''' <summary>
    ''' The profile key includes the context and all five string keys, so two calls differing only
    ''' in, say, aKey5 get separate entries and separate factory loads.
    ''' </summary>
    Public Function GetOrAddParameterProfile(aPp As Decimal, aVersion As Decimal, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String, aBusinessObjectFactory As BusinessObjectFactory) As ParameterProfileFullDTO
      Dim lRes As ParameterProfileFullDTO

      Dim _ConfigurationalObjectIdentifier As New ParameterProfileIdentifier(aPp, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)

      lRes = mParameterProfile.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadParameterProfile(aPp, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5, aBusinessObjectFactory))

      Return lRes
    End Function

    ''' <summary>
    ''' Worksheet and plate type headers are keyed by id and version together, like method and
    ''' parameter definitions.
    ''' </summary>
    Public Function GetOrAddWorksheetTypeDTO(aWorksheetTypeId As Decimal, aWorksheetTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As WorksheetTypeHeaderDTO
      Dim lRes As WorksheetTypeHeaderDTO

      Dim _ConfigurationalObjectIdentifier As New ConfigurationalObjectIdentifier(aWorksheetTypeId, aWorksheetTypeVersion)

      lRes = mWorksheetTypeDTOCache.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadWorksheetTypeDTO(aWorksheetTypeId, aWorksheetTypeVersion, aBusinessObjectFactory))

      Return lRes
    End Function

    Public Function GetOrAddPlateTypeDTO(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As PlateTypeHeaderDTO
      Dim lRes As PlateTypeHeaderDTO

      Dim _ConfigurationalObjectIdentifier As New ConfigurationalObjectIdentifier(aPlateTypeId, aPlateTypeVersion)

      lRes = mPlateTypeDTOCache.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadPlateTypeDTO(aPlateTypeId, aPlateTypeVersion, aBusinessObjectFactory))

      Return lRes
    End Function

    ''' <summary>
    ''' Unlike the method, parameter, worksheet and plate caches, this one is keyed by aAttributeId
    ''' alone: aAttributeVersion reaches the loader only on the first call for an id. For example,
    ''' asking for attribute 7 version 2 after version 1 was cached returns the version 1 DTO.
    ''' </summary>
    Public Function GetOrAddAttributeDTO(aAttributeId As Decimal, aAttributeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As AttributeDTO
      Dim lRes As AttributeDTO

      lRes = mAttributeDTOCache.GetOrAdd(aAttributeId, Function(key) LoadAttributeDTO(aAttributeId, aAttributeVersion, aBusinessObjectFactory))

      Return lRes
    End Function

    ''' <summary>
    ''' Keyed by id only, as with attributes, so the chart type version of the first request for an
    ''' id is the one kept.
    ''' </summary>
    Public Function GetOrAddChartTypeDTO(aChartTypeId As Decimal, aChartTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As ChartTypeFullDTO
      Dim lRes As ChartTypeFullDTO

      lRes = mChartTypeDTOCache.GetOrAdd(aChartTypeId, Function(key) LoadChartTypeDTO(aChartTypeId, aChartTypeVersion, aBusinessObjectFactory))

      Return lRes
    End Function

#Region "Scheduler"

    ''' <summary>
    ''' Events are cached by id alone, with no version, and loaded through the factory's lazy
    ''' getter.
    ''' </summary>
    Public Function GetOrAddSchedulerEventDTO(aEventId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SchedulerEventFullDTO
      Dim lRes As SchedulerEventFullDTO

      lRes = mSchedulerEventDTOCache.GetOrAdd(aEventId, Function(key) LoadSchedulerEventDTO(aEventId, aBusinessObjectFactory))

      Return lRes
    End Function

    Public Function GetOrAddSchedulerDTO(aSchedulerId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SchedulerFullDTO
      Dim lRes As SchedulerFullDTO

      lRes = mSchedulerDTOCache.GetOrAdd(aSchedulerId, Function(key) LoadSchedulerDTO(aSchedulerId, aBusinessObjectFactory))

      Return lRes
    End Function

    ''' <summary>
    ''' Keyed by aEventTemplateId only; aEventTemplateVersion matters just for the first load of
    ''' each id.
    ''' </summary>
    Public Function GetOrAddEventTemplateDTO(aEventTemplateId As Decimal, aEventTemplateVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As EventTemplateFullDTO
      Dim lRes As EventTemplateFullDTO

      lRes = mEventTemplateDTOCache.GetOrAdd(aEventTemplateId, Function(key) LoadEventTemplateDTO(aEventTemplateId, aEventTemplateVersion, aBusinessObjectFactory))

      Return lRes
    End Function

#End Region

#Region "User"

    ''' <summary>
    ''' The single-argument identifier keys users by id with no version.
    ''' </summary>
    Public Function GetOrAddUserFullDTO(aUserId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As UserFullDTO
      Dim lRes As UserFullDTO

      Dim _ConfigurationalObjectIdentifier As New ConfigurationalObjectIdentifier(aUserId)

      lRes = mUserFullDTOCache.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadUserFullDTO(aUserId, aBusinessObjectFactory))

      Return lRes
    End Function

    ''' <summary>
    ''' Contacts use the same id-only identifier form as users but live in their own cache field, so
    ''' a user and a contact with equal ids never share an entry.
    ''' </summary>
    Public Function GetOrAddContactFullDTO(aContactId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As ContactFullDTO
      Dim lRes As ContactFullDTO

      Dim _ConfigurationalObjectIdentifier As New ConfigurationalObjectIdentifier(aContactId)

      lRes = mContactFullDTOCache.GetOrAdd(_ConfigurationalObjectIdentifier, Function(key) LoadContactFullDTO(aContactId, aBusinessObjectFactory))

      Return lRes
    End Function

#End Region

    ''' <summary>
    ''' Get all LC transitions in the SS (Status) aSsFrom
    ''' </summary>
    ''' <param name="aSsFrom">The status the transitions start from</param>
    Public Function GetLCTransitionsFrom(aSsFrom As Decimal, aContext As RnDConnection) As List(Of RndvLcTr)
      Dim lRes As List(Of RndvLcTr)

      ' The returned list is the cached instance itself, shared by every caller asking for this
      ' status; callers should copy it before changing it, as GetLifecycleTransitions does with
      ' ToList. aContext is used only on the first load for a status.
      lRes = mLCTransitionsCache.GetOrAdd(aSsFrom, Function(key) LoadLCTransitionsFrom(aSsFrom, aContext))

      Return lRes
    End Function

    ''' <summary>
    ''' The transitions of aEntity's lifecycle (LC and LC_VERSION) that leave its current status,
    ''' in TR_NO order.
    ''' </summary>
    Public Function GetLifecycleTransitions(aEntity As IEntityWithLifecycle, aContext As RnDConnection) As List(Of RndvLcTr)
      ' Filters the status's cached transitions down to the entity's lifecycle and lifecycle
      ' version; Where keeps the TR_NO order set by the loader, and ToList hands back a new list
      ' so the cached one is not exposed.
      Return GetLCTransitionsFrom(aEntity.SS.Value, aContext).
        Where(Function(x) x.LC = aEntity.LC AndAlso x.VERSION = aEntity.LC_VERSION).
        ToList()
    End Function

    ''' <summary>
    ''' Loaded without tracking, since the cached rows outlive the context that read them.
    ''' </summary>
    Private Function LoadLCTransitionsFrom(aSsFrom As Decimal, aContext As RnDConnection) As List(Of RndvLcTr)
      ' Every transition leaving aSsFrom is loaded regardless of lifecycle, so one cache entry
      ' serves all lifecycles sharing that status and filtering happens afterwards in
      ' GetLifecycleTransitions.
      Return aContext.RndvLcTr.AsNoTracking().
        Where(Function(x) x.SS_FROM = aSsFrom).
        OrderBy(Function(x) x.TR_NO).
        ToList()
    End Function

    ''' <summary>
    ''' Load transitions in the SS (Status) aSsFrom and its FARs (Formulas, Actions and Rules)
    ''' </summary>
    ''' <param name="aEntity">To identify all the FARs for this entity</param>
    ''' <param name="aQuery">Must be an IQueryable(Of RndvLcTr). It is needed to identify the context and to build on it the query</param>
    ''' <param name="aKey">Must be unique for this query</param>
    ''' <param name="aWhere">Expression to be attached to a query. Search on the aEntity for the FARs</param>
    ''' <param name="aSelect">The output type for the query. It can be one of RndvLcTrFaF, RndvLcTrFaA, RndvLcTrFaR</param>
    Public Function GetLcTrWithFars(Of TResult, TQuery)(aEntity As IEntityWithLifecycle, aQuery As IQueryable(Of TQuery), aKey As String, aWhere As Func(Of IEntityWithLifecycle, TQuery, Expression(Of Func(Of TQuery, Boolean))), aSelect As Expression(Of Func(Of TQuery, TResult))) As List(Of TResult)
      Dim lKey As String
      Dim lRes As List(Of TResult)

      If aEntity IsNot Nothing Then
        ' Example: aKey "TrFaF", LC 12, SS 3, LC_VERSION 1 gives "TrFaF12_3_1", so each lifecycle,
        ' status and version combination gets its own entry under the caller's key.
        lKey = aKey & aEntity.LC.Value & "_" & aEntity.SS.Value & "_" & aEntity.LC_VERSION.Value
      Else
        ' Without an entity the caller's key alone identifies the entry, so aKey must already
        ' distinguish the query on its own.
        lKey = aKey
      End If

      ' aQuery, aWhere and aSelect are used only when the key is missing; a later call with the
      ' same key but a different query or projection receives the earlier result.
      lRes = mLcTrFaCache.GetOrAdd(lKey, Function(key) LoadLcTrFarQuery(Of TQuery, TResult)(aEntity, aQuery, aWhere, aSelect))

      Return lRes
    End Function

    ''' <summary>
    ''' Load Event triggers to the object type in the aObjType
    ''' </summary>
    ''' <param name="aObjType">Semicolon separated values in string type</param>
    Public Function GetEvRules(aObjType As String, aContext As RnDConnection) As List(Of RndvEvRules)
      Dim lRes As List(Of RndvEvRules)

      ' Keyed by the whole semicolon-separated string, so the same object types listed in another
      ' order or with different spacing form a separate entry and a separate load.
      lRes = mEvRulesCache.GetOrAdd(aObjType, Function(key) LoadEvRules(aObjType, aContext))

      Return lRes
    End Function

#Region "Loaders"

    ' Each loader asks the factory once; the GetOrAdd methods above store what it returns.

    Private Function LoadMethodDefinitionDTO(aMt As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As MethodDefinitionFullDTO
      Return aBusinessObjectFactory.MethodDefinition.GetFull(aMt, aVersion)
    End Function

    Private Function LoadParameterDefinition(aPr As Decimal, aVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As ParameterDefinitionFullDTO
      Return aBusinessObjectFactory.ParameterDefinition.GetFull(aPr, aVersion)
    End Function

    Private Function LoadParameterProfile(aPp As Decimal, aVersion As Decimal, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String, aBusinessObjectFactory As BusinessObjectFactory) As ParameterProfileFullDTO
      Return aBusinessObjectFactory.ParameterProfile.GetFull(aPp, aVersion, aContext, aKey1, aKey2, aKey3, aKey4, aKey5)
    End Function

    Private Function LoadWorksheetTypeDTO(aWorksheetTypeId As Decimal, aWorksheetTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As WorksheetTypeHeaderDTO
      Return aBusinessObjectFactory.WorksheetType.GetHeader(aWorksheetTypeId, aWorksheetTypeVersion)
    End Function

    Private Function LoadPlateTypeDTO(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As PlateTypeHeaderDTO
      Return aBusinessObjectFactory.PlateType.GetHeader(aPlateTypeId, aPlateTypeVersion)
    End Function

    Private Function LoadAttributeDTO(aAttributeId As Decimal, aAttributeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As AttributeDTO
      Return aBusinessObjectFactory.Attribute.GetFull(aAttributeId, aAttributeVersion)
    End Function

    Private Function LoadChartTypeDTO(aChartTypeId As Decimal, aChartTypeVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As ChartTypeFullDTO
      Return aBusinessObjectFactory.ChartType.GetFull(aChartTypeId, aChartTypeVersion)
    End Function

    Private Function LoadSchedulerEventDTO(aEventId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SchedulerEventFullDTO
      ' The scheduler event and scheduler loaders call the factory's lazy getters rather than
      ' GetFull, so the cached DTO holds whatever those getters fill in.
      Return aBusinessObjectFactory.SchedulerEvent.GetEventLazy(aEventId)
    End Function

    Private Function LoadSchedulerDTO(aSchedulerId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As SchedulerFullDTO
      Return aBusinessObjectFactory.Scheduler.GetSchedulerLazy(aSchedulerId)
    End Function

    Private Function LoadEventTemplateDTO(aEventTemplateId As Decimal, aEventTemplateVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As EventTemplateFullDTO
      ' Although the template version is passed through here, the cache above stores the result
      ' under the template id only.
      Return aBusinessObjectFactory.EventTemplate.GetFull(aEventTemplateId, aEventTemplateVersion)
    End Function

    Private Function LoadUserFullDTO(aUserId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As UserFullDTO
      Return aBusinessObjectFactory.User.GetFull(aUserId)
    End Function

    Private Function LoadContactFullDTO(aContactId As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As ContactFullDTO
      Return aBusinessObjectFactory.Contact.GetFull(aContactId)
    End Function

    ''' <summary>
    ''' Runs aQuery filtered by aWhere(aEntity) and projected by aSelect, through FilteredProjection.
    ''' </summary>
    Private Function LoadLcTrFarQuery(Of TQuery, TResult)(aEntity As IEntityWithLifecycle, aQuery As IQueryable(Of TQuery), aWhere As Func(Of IEntityWithLifecycle, TQuery, Expression(Of Func(Of TQuery, Boolean))), aSelect As Expression(Of Func(Of TQuery, TResult))) As IEnumerable(Of Object)
      ' The projection receives the entity so the predicate builder aWhere can form its filter
      ' from it, together with the source query and selector; Project is then called with Nothing
      ' as its argument.
      Dim lProjection As New FilteredProjection(Of TResult, TQuery) With {.Source = aQuery, .Predicate = aWhere, .Lifecycle = aEntity, .Selector = aSelect}
      Return lProjection.Project(Nothing)
    End Function

    Private Function LoadEvRules(aObjType As String, aContext As RnDConnection) As List(Of RndvEvRules)
      ' The lookup object carries the connection and the object type string and performs the
      ' query; the list it returns is what GetEvRules stores for that string.
      Dim lLookup As New EvRulesLookup With {.Connection = aContext, .ObjectType = aObjType}
      Return lLookup.LoadRules()
    End Function

#End Region

  End Class

End Namespace
