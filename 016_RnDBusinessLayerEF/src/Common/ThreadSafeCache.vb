' Keeps per-instance, in-memory lookups of objects that have already been loaded or built, such as
' entity rows, full DTOs, version lists, lifecycle transitions and attribute rows, so that
' repeated requests can be served without rebuilding them. Most stores are ConcurrentDictionary
' instances filled and read by key, and a few are plain Dictionary instances. The shared fields
' hold compiled delegates and property-name lists that are reused by every instance. Nothing is
' populated here, so every store starts empty and stays alive as long as the owning instance.
Imports System.Collections.Concurrent
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.SCC.Model

Namespace Common

    Partial Public NotInheritable Class ThreadSafeCache

        ''' <summary>
        ''' The constructor does nothing itself; all fields and auto-properties are set up by their
        ''' initializers, which run before this body.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Keys are Nullable(Of Decimal), but ConcurrentDictionary rejects a null key, so a key
        ''' with no value throws ArgumentNullException instead of being cached.
        ''' </summary>
        Private ReadOnly mLifeCycleCache As New ConcurrentDictionary(Of Nullable(Of Decimal), Decimal)
        Private ReadOnly mRndvobjectsCache As New ConcurrentDictionary(Of RnD.Common.Enums.ObjectType, RnD.Model.EF.RndvObjects)
        Private ReadOnly mObjectVersionCache As New ConcurrentDictionary(Of VersionCollectionIdentifier, List(Of CommonVersionColumns))
        Private ReadOnly mParameterAttributesCache As New ConcurrentDictionary(Of ParameterStub, List(Of ParameterAttributesStub))
        ''' <summary>
        ''' These three caches use the default equality of ConfigurationalObjectIdentifier, unlike
        ''' the caches below that pass ConfigurationalObjectIdentifierComparer, so the same
        ''' identifier may match differently depending on which cache is queried.
        ''' </summary>
        Private ReadOnly mEquipmentFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, EquipmentFullDTO)
        Private ReadOnly mUserFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, UserFullDTO)
        Private ReadOnly mContactFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, ContactFullDTO)
        Private ReadOnly mSampleFullDTOCache As New ConcurrentDictionary(Of Decimal, SampleFullDTO)
        Private ReadOnly mWorkflowFullDTOCache As New ConcurrentDictionary(Of Decimal, WorkflowFullDTO)
        ''' <summary>
        ''' The comparer decides which identifiers count as the same key; changing it changes hit
        ''' and miss behaviour for every cache that is built with it.
        ''' </summary>
        Private ReadOnly mSpecificationFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, SpecificationFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mEnquiryFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, EnquiryFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mSampleTypeFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, SampleTypeFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mRequestTypeFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, RequestTemplateFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mInfoFieldDefinitionDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, InfoFieldFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mInfoProfileDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, InfoProfileFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mMethodDefinitionDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, MethodDefinitionFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mMaterialDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, MaterialDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mParameterDefinition As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, ParameterDefinitionFullDTO)(New ConfigurationalObjectIdentifierComparer)
        ''' <summary>
        ''' Parameter profiles use their own identifier type, and ParameterProfileComparer decides
        ''' which identifiers count as the same key.
        ''' </summary>
        Private ReadOnly mParameterProfile As New ConcurrentDictionary(Of ParameterProfileIdentifier, ParameterProfileFullDTO)(New ParameterProfileComparer)
        Private ReadOnly mRequestFullDTOCache As New ConcurrentDictionary(Of Decimal, RequestFullDTO)
        Private ReadOnly mWorksheetFullDTOCache As New ConcurrentDictionary(Of Decimal, WorksheetFullDTO)
        Private ReadOnly mPlateFullDTOCache As New ConcurrentDictionary(Of Decimal, PlateFullDTO)
        Private ReadOnly mSchedulerTemplateFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, SchedulerTemplateFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mFrameFullDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, FrameFullDTO)(New ConfigurationalObjectIdentifierComparer)
        Private ReadOnly mAttributeDTOCache As New ConcurrentDictionary(Of Decimal, AttributeDTO)
        Private ReadOnly mChartTypeDTOCache As New ConcurrentDictionary(Of Decimal, ChartTypeFullDTO)
        Private ReadOnly mSchedulerEventDTOCache As New ConcurrentDictionary(Of Decimal, SchedulerEventFullDTO)
        Private ReadOnly mSchedulerDTOCache As New ConcurrentDictionary(Of Decimal, SchedulerFullDTO)
        Private ReadOnly mEventTemplateDTOCache As New ConcurrentDictionary(Of Decimal, EventTemplateFullDTO)
        Private ReadOnly mWorksheetTypeDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, Global.RnD.BusinessLayer.Interfaces.Model.WorksheetTypeHeaderDTO)
        Private ReadOnly mPlateTypeDTOCache As New ConcurrentDictionary(Of ConfigurationalObjectIdentifier, Global.RnD.BusinessLayer.Interfaces.Model.PlateTypeHeaderDTO)
        Private ReadOnly mParameterProfileParameterDefinitionAttributesCache As New ConcurrentDictionary(Of ParameterStub, List(Of ParameterProfileParameterDefinitionAttributeStub))
        ''' <summary>
        ''' String keys cannot be Nothing here; ConcurrentDictionary throws ArgumentNullException
        ''' for a null key.
        ''' </summary>
        Private ReadOnly mLimitOverlayCache As New ConcurrentDictionary(Of String, List(Of RnD.Model.EF.RndvLyDetails))
        Private ReadOnly mLuCache As New ConcurrentDictionary(Of LuIdentifier, Double?)
        ''' <summary>
        ''' The key is a DTO compared by its own equality, so a lookup only hits when that type's
        ''' Equals and GetHashCode treat the two DTOs as equal.
        ''' </summary>
        Private ReadOnly mInfoFieldCache As New ConcurrentDictionary(Of RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, RnD.Model.EF.RndvIe)
        Private ReadOnly mDocumentDTOCache As New ConcurrentDictionary(Of String, DocumentDTO)
        Private ReadOnly mChartFullDTOCache As New ConcurrentDictionary(Of Decimal, ChartFullDTO)
        Private ReadOnly mEntityPrimaryKeys As New ConcurrentDictionary(Of String, List(Of String))
        ''' <summary>
        ''' This field has no initializer and is not ReadOnly, so it stays Nothing until something
        ''' assigns a bag, and any use before that assignment raises NullReferenceException.
        ''' </summary>
        Private mAfterSaveChangesNotifications As ConcurrentBag(Of MessageDispatcher.NotficationMessage)

        ''' <summary>
        ''' Entity instances are used as keys with their default equality, so hits depend on how
        ''' RndvEq compares.
        ''' </summary>
        Private ReadOnly mEquipmentUsedCache As New ConcurrentDictionary(Of RnD.Model.EF.RndvEq, List(Of RnD.Model.EF.RndvScMe))
        ''' <summary>
        ''' This is a plain Dictionary with a custom comparer, not a concurrent one, so reads and
        ''' writes from several threads at once need outside synchronization.
        ''' </summary>
        Private ReadOnly mLifeCycleTransitionsCache As New Dictionary(Of LifecycleTransitionsIdentifier, List(Of RnD.Model.EF.RndvLcTr))(New CustomisationObjectWithLifecycleComparer)
        Private ReadOnly mLCTransitionsCache As New ConcurrentDictionary(Of Decimal, List(Of RnD.Model.EF.RndvLcTr))
        Private ReadOnly mEvRulesCache As New ConcurrentDictionary(Of String, List(Of RnD.Model.EF.RndvEvRules))
        ''' <summary>
        ''' Values are stored as IEnumerable(Of Object); if a deferred query is stored, each read
        ''' enumerates it again.
        ''' </summary>
        Private ReadOnly mLcTrFaCache As New ConcurrentDictionary(Of String, IEnumerable(Of Object))

        ''' <summary>
        ''' Shared, so one cache of delegates, keyed by string, serves all instances for the life of
        ''' the process; each delegate takes a connection and a decimal and returns attribute
        ''' entities.
        ''' </summary>
        Private Shared ReadOnly mAttributeQueryCachedFuncs As New ConcurrentDictionary(Of String, Func(Of RnD.Model.EF.RnDConnection, Decimal, IEnumerable(Of RnD.Common.Interfaces.IAttributeEntity)))
        Private Shared ReadOnly mAttributeSearchCachedFuncs As New ConcurrentDictionary(Of String, Func(Of IEnumerable(Of RnD.Common.Interfaces.IAttributeEntity), Decimal(), RnD.Common.Interfaces.IAttributeEntity))
        Private Shared ReadOnly sNavigationProperties As New ConcurrentDictionary(Of String, IEnumerable(Of String))

        ''' <summary>
        ''' Auto-properties with initializers give each instance its own dictionary, but the setter
        ''' allows callers to swap in another instance.
        ''' </summary>
        Friend Property InfoProfileVersionCache As New ConcurrentDictionary(Of Decimal, Decimal)
        Friend Property InfoFieldVersionCache As New ConcurrentDictionary(Of Decimal, ObjectVersion)
        Friend Property InfoFieldCache As New ConcurrentDictionary(Of RnD.Model.EF.RndvIpIe, RnD.Model.EF.RndvIe)(New RndvIpIeComparer)
        Friend Property LifeCycleVersionCache As New ConcurrentDictionary(Of Decimal, Decimal)
        Friend Property MtCellListCache As New ConcurrentDictionary(Of MethodCellStub, List(Of RnD.Model.EF.RndvMtCellList))(New MethodCellStubComparer)

        ''' <summary>
        ''' These Public caches are plain Dictionary instances that callers can read, change or
        ''' replace directly, with no synchronization of their own.
        ''' </summary>
        Public Property CustomisationWorkSheetCache As New Dictionary(Of Decimal, RnD.Model.IWorksheet)
        Public Property CustomisationPlateCache As New Dictionary(Of Decimal, RnD.Model.IPlate)
        Public Property CustomisationWorkflowCache As New Dictionary(Of Decimal, RnD.Model.IWorkflow)
        Public Property CustomisationRequest As New Dictionary(Of Decimal, RnD.Model.IRequest)

        ''' <summary>
        ''' Both flags start as False and are not exposed by any member in this declaration.
        ''' </summary>
        Private _FWBCalculationInProcess As Boolean
        Private _FBCalculationInProcess As Boolean
    End Class

End Namespace
