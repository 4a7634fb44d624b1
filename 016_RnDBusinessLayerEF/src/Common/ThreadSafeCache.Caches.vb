' Holds the customisation dictionaries, calculation flags and lookup-or-load helpers of the shared
' cache. Each cache method copies its arguments, including the connection or factory, into a small
' lookup object, because the loader delegate given to GetOrAdd receives only the key; that
' object's method then loads the value on a miss. Entries are keyed only by the lookup key, so
' whichever connection first fills an entry decides what every later caller gets for that key. The
' customisation dictionaries are handed out as the stored instances, so callers share and change
' them in place.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Factory

Namespace Common
Partial Public NotInheritable Class ThreadSafeCache

#Region "Cache objects"

    #Region "Version cache"

    #End Region

    #Region "Caches for searching PrAu and PpPrAu"

    #End Region

    #Region "Layout cache"

    #End Region

    #Region "LU cache"

    #End Region

    #Region "Information Field cache"

    #End Region

    #Region "Equipment cache"

    #End Region

    #Region "Customisation cache"

    ''' <summary>
    ''' These are plain Dictionary instances, unlike the GetOrAdd caches used below; each property
    ''' returns the same instance, and assigning a property replaces the dictionary for every later
    ''' reader.
    ''' </summary>
    Private _CustomisationDocument As New Dictionary(Of String, IDocument)
    Private _CustomisationSample As New Dictionary(Of Decimal, ISample)
    Private _CustomisationChartCache As New Dictionary(Of Decimal, IChart)
    Private _CustomisationEquipmentCache As New Dictionary(Of String, IEquipment)
    Private _CustomisationSpecification As New Dictionary(Of String, ISpecification)
    Private _CustomisationUser As New Dictionary(Of Decimal, IUser)
    Private _CustomisationContact As New Dictionary(Of Decimal, IContact)
    Private _CustomisationEnquiry As New Dictionary(Of Decimal, IEnquiry)
    ''' <summary>
    ''' Not initialised here, so it stays Nothing until something assigns RndvLcAfCache.
    ''' </summary>
    Private _RndvLcAfCache As Dictionary(Of RndvLcTr, List(Of RndvLcAf))

    #End Region

    #Region "Calculation flags"

    ''' <summary>
    ''' Plain Boolean flags with no locking; the properties below read and write them directly.
    ''' </summary>
    Private _FWBCalculationsEnabled As Boolean
    Private _FBCalculationsEnabled As Boolean
    Private _FWBAutoPersistChanges As Boolean

    #End Region

    #Region "Navigation properties cache"

    #End Region

#End Region

#Region "Properties"

    Public Property CustomisationDocument As Dictionary(Of String, IDocument)
        Get
            Return _CustomisationDocument
        End Get
        Set(value As Dictionary(Of String, IDocument))
            _CustomisationDocument = value
        End Set
    End Property

    Public Property CustomisationSample As Dictionary(Of Decimal, ISample)
        Get
            Return _CustomisationSample
        End Get
        Set(value As Dictionary(Of Decimal, ISample))
            _CustomisationSample = value
        End Set
    End Property

    Public Property CustomisationChartCache As Dictionary(Of Decimal, IChart)
        Get
            Return _CustomisationChartCache
        End Get
        Set(value As Dictionary(Of Decimal, IChart))
            _CustomisationChartCache = value
        End Set
    End Property

    ''' <summary>
    ''' Friend, unlike the other customisation properties, so only code in this assembly can read or
    ''' replace the equipment dictionary.
    ''' </summary>
    Friend Property CustomisationEquipmentCache As Dictionary(Of String, IEquipment)
        Get
            Return _CustomisationEquipmentCache
        End Get
        Set(value As Dictionary(Of String, IEquipment))
            _CustomisationEquipmentCache = value
        End Set
    End Property

    Public Property CustomisationSpecification As Dictionary(Of String, ISpecification)
        Get
            Return _CustomisationSpecification
        End Get
        Set(value As Dictionary(Of String, ISpecification))
            _CustomisationSpecification = value
        End Set
    End Property

    Public Property CustomisationUser As Dictionary(Of Decimal, IUser)
        Get
            Return _CustomisationUser
        End Get
        Set(value As Dictionary(Of Decimal, IUser))
            _CustomisationUser = value
        End Set
    End Property

    Public Property CustomisationContact As Dictionary(Of Decimal, IContact)
        Get
            Return _CustomisationContact
        End Get
        Set(value As Dictionary(Of Decimal, IContact))
            _CustomisationContact = value
        End Set
    End Property

    Public Property CustomisationEnquiry As Dictionary(Of Decimal, IEnquiry)
        Get
            Return _CustomisationEnquiry
        End Get
        Set(value As Dictionary(Of Decimal, IEnquiry))
            _CustomisationEnquiry = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing unless a dictionary was assigned first, so callers must set it before adding
    ''' or reading entries.
    ''' </summary>
    Public Property RndvLcAfCache As Dictionary(Of RndvLcTr, List(Of RndvLcAf))
        Get
            Return _RndvLcAfCache
        End Get
        Set(value As Dictionary(Of RndvLcTr, List(Of RndvLcAf)))
            _RndvLcAfCache = value
        End Set
    End Property

    Public Property FWBCalculationInProcess As Boolean
        Get
            Return _FWBCalculationInProcess
        End Get
        Set(value As Boolean)
            _FWBCalculationInProcess = value
        End Set
    End Property

    Public Property FWBCalculationsEnabled As Boolean
        Get
            Return _FWBCalculationsEnabled
        End Get
        Set(value As Boolean)
            _FWBCalculationsEnabled = value
        End Set
    End Property

    Public Property FBCalculationInProcess As Boolean
        Get
            Return _FBCalculationInProcess
        End Get
        Set(value As Boolean)
            _FBCalculationInProcess = value
        End Set
    End Property

    Public Property FBCalculationsEnabled As Boolean
        Get
            Return _FBCalculationsEnabled
        End Get
        Set(value As Boolean)
            _FBCalculationsEnabled = value
        End Set
    End Property

    Public Property FWBAutoPersistChanges As Boolean
        Get
            Return _FWBAutoPersistChanges
        End Get
        Set(value As Boolean)
            _FWBAutoPersistChanges = value
        End Set
    End Property

#End Region

#Region "Cache methods"

    ''' <summary>
    ''' Returns the cached version list for an identifier, loading it from aCommonVersionColumns
    ''' only when no matching entry exists and a source query was given.
    ''' </summary>
    Public Function GetOrAddVersions(aVersionCollectionIdentifier As VersionCollectionIdentifier, Optional aCommonVersionColumns As IQueryable(Of CommonVersionColumns) = Nothing) As List(Of CommonVersionColumns)
        Dim query As New VersionCollectionQuery()
        query.Identifier = aVersionCollectionIdentifier
        query.Versions = aCommonVersionColumns
        Dim versions As List(Of CommonVersionColumns)
        ' Any tests every entry with the query's predicate instead of a key lookup, so a match
        ' depends on IsSameCollectionKey rather than on the identifier's own equality.
        If Not mObjectVersionCache.Any(AddressOf query.IsSameCollectionKey) Then
            ' With no source query there is nothing to load, so a miss returns Nothing and leaves
            ' the cache unchanged; a later call that passes aCommonVersionColumns fills the entry.
            If query.Versions IsNot Nothing Then
                versions = mObjectVersionCache.GetOrAdd(query.Identifier, AddressOf query.LoadVersionColumns)
            Else
                versions = Nothing
            End If
        Else
            ' The hit is located with a second predicate; if that one matches nothing,
            ' FirstOrDefault yields a default pair whose Value is Nothing.
            Dim entry As KeyValuePair(Of VersionCollectionIdentifier, List(Of CommonVersionColumns)) = mObjectVersionCache.FirstOrDefault(AddressOf query.IsSameCollectionEntry)
            versions = entry.Value
        End If
        Return versions
    End Function

    ''' <summary>
    ''' Layout details are keyed by the short description alone; aContext is used only by the loader
    ''' when the description is not cached yet.
    ''' </summary>
    Public Function GetOrAddLayout(aLayout As String, aContext As RnDConnection) As List(Of RndvLyDetails)
        Dim lookup As New LayoutLookupContext()
        lookup.ShortDescription = aLayout
        lookup.Context2 = aContext
        Dim details As New List(Of RndvLyDetails)()
        ' TryGetValue overwrites the pre-built list, so on a miss details holds Nothing until
        ' GetOrAdd returns the loaded list.
        If Not mLimitOverlayCache.TryGetValue(lookup.ShortDescription, details) Then
            details = mLimitOverlayCache.GetOrAdd(lookup.ShortDescription, AddressOf lookup.LoadDetailsByShortDesc)
        End If
        Return details
    End Function

    ''' <summary>
    ''' Returns the virtual property names of the entity's type, computed once per type name.
    ''' </summary>
    Public Function GetNavigationProperties(aEntity As Object) As IEnumerable(Of String)
        Dim lookup As New NavigationPropertyLookupContext()
        lookup.Target = aEntity
        Dim properties As IEnumerable(Of String) = Nothing
        ' Throws if aEntity is Nothing; Name omits the namespace, so same-named types from
        ' different namespaces share one cached list.
        Dim typeName As String = lookup.Target.GetType().Name
        If Not sNavigationProperties.TryGetValue(typeName, properties) Then
            properties = sNavigationProperties.GetOrAdd(typeName, AddressOf lookup.GetVirtualPropertyNamesFor)
        End If
        Return properties
    End Function

    ''' <summary>
    ''' Keyed by ObjectType only, so the connection reaches FindObject only on the first request for
    ''' each type.
    ''' </summary>
    Public Function GetRndvObjects(aObjectType As ObjectType, aContext As RnDConnection) As RndvObjects
        Dim lookup As New ObjectLookup()
        lookup.ObjectType = aObjectType
        lookup.Connection = aContext
        Dim rndvObject As RndvObjects = Nothing
        If Not mRndvobjectsCache.TryGetValue(lookup.ObjectType, rndvObject) Then
            rndvObject = mRndvobjectsCache.GetOrAdd(lookup.ObjectType, AddressOf lookup.FindObject)
        End If
        Return rndvObject
    End Function

    ''' <summary>
    ''' Keyed by the DTO itself; the connection is used only when GetInfoFieldEntity has to load the
    ''' entity.
    ''' </summary>
    Public Function GetOrAddInfoField(aInfoFieldDto As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, aContext As RnDConnection) As RndvIe
        Dim lookup As New InfoFieldLookup()
        lookup.InfoField = aInfoFieldDto
        lookup.Connection = aContext
        Dim infoField As RndvIe = Nothing
        If Not mInfoFieldCache.TryGetValue(lookup.InfoField, infoField) Then
            infoField = mInfoFieldCache.GetOrAdd(lookup.InfoField, AddressOf lookup.GetInfoFieldEntity)
        End If
        Return infoField
    End Function

    ''' <summary>
    ''' Result is nullable, so a lookup that finds no numeric value can be cached as Nothing and is
    ''' not reloaded.
    ''' </summary>
    Public Function GetOrAddLu(aFormatValue As String, aTextValue As String, aContext As RnDConnection) As Double?
        Dim lookup As New LuLookupContext()
        lookup.LuName = aFormatValue
        lookup.LuStringValue = aTextValue
        lookup.Connection = aContext
        Dim luValue As Double? = Nothing
        ' Format and text together form the key, so the same text under two formats is cached as
        ' two separate entries.
        Dim key As New LuIdentifier()
        key.FormatValue = lookup.LuName
        key.TextValue = lookup.LuStringValue
        If Not mLuCache.TryGetValue(key, luValue) Then
            luValue = mLuCache.GetOrAdd(key, AddressOf lookup.GetLuNumValue)
        End If
        Return luValue
    End Function

    ''' <summary>
    ''' Keyed by the nullable life-cycle value; the connection matters only on the first request for
    ''' that value.
    ''' </summary>
    Public Function GetCurrentLifeCycleVersion(aLifeCycle As Decimal?, aContext As RnDConnection) As Decimal
        Dim lookup As New LcVersionLookup()
        lookup.LcValue = aLifeCycle
        lookup.Connection = aContext
        Dim version As Decimal = 0D
        If Not mLifeCycleCache.TryGetValue(lookup.LcValue, version) Then
            version = mLifeCycleCache.GetOrAdd(lookup.LcValue, AddressOf lookup.GetLcVersion)
        End If
        Return version
    End Function

    Public Function GetRndvPpPrAu(aParameterStub As Stubs.ParameterStub, aContext As RnDConnection) As List(Of Stubs.ParameterProfileParameterDefinitionAttributeStub)
        Dim matcher As New ParameterKeyMatcher()
        matcher.Parameter = aParameterStub
        matcher.Connection = aContext
        Dim attributes As List(Of Stubs.ParameterProfileParameterDefinitionAttributeStub)
        ' A predicate scan rather than a key lookup, so two distinct stub instances that
        ' MatchesParameterKey treats as equal share one entry; on a miss the new entry is stored
        ' under this stub instance.
        If Not mParameterProfileParameterDefinitionAttributesCache.Any(AddressOf matcher.MatchesParameterKey) Then
            attributes = mParameterProfileParameterDefinitionAttributesCache.GetOrAdd(matcher.Parameter, AddressOf matcher.GetParameterAttributes)
        Else
            Dim entry As KeyValuePair(Of Stubs.ParameterStub, List(Of Stubs.ParameterProfileParameterDefinitionAttributeStub)) = mParameterProfileParameterDefinitionAttributesCache.FirstOrDefault(AddressOf matcher.MatchesParameterKeyChecked)
            attributes = entry.Value
        End If
        Return attributes
    End Function

    Public Function GetRndvPrAu(aParameterStub As Stubs.ParameterStub, aContext As RnDConnection) As List(Of Stubs.ParameterAttributesStub)
        Dim matcher As New AttributeKeyMatcher()
        matcher.Parameter = aParameterStub
        matcher.Connection = aContext
        Dim attributes As List(Of Stubs.ParameterAttributesStub)
        ' Same scan-then-add pattern as GetRndvPpPrAu, using the attribute matcher and loader.
        If Not mParameterAttributesCache.Any(AddressOf matcher.MatchesAttributeKey) Then
            attributes = mParameterAttributesCache.GetOrAdd(matcher.Parameter, AddressOf matcher.GetAttributes)
        Else
            Dim entry As KeyValuePair(Of Stubs.ParameterStub, List(Of Stubs.ParameterAttributesStub)) = mParameterAttributesCache.FirstOrDefault(AddressOf matcher.MatchesAttributeKeyChecked)
            attributes = entry.Value
        End If
        Return attributes
    End Function

    ''' <summary>
    ''' Skips the TryGetValue pre-check and relies on GetOrAdd alone, which calls the loader only
    ''' when the key is absent.
    ''' </summary>
    Public Function GetOrAddEquipmentFullDTO(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aBusinessObjectFactory As BusinessObjectFactory) As Global.RnD.BusinessLayer.Interfaces.Model.EquipmentFullDTO
        Dim lookup As New EquipmentFullDtoLookupContext()
        lookup.EquipmentId = aEquipmentId
        lookup.EquipmentVersion = aEquipmentVersion
        lookup.Factory = aBusinessObjectFactory
        ' Id and version together form the key, so equipment 12 at version 3 and at version 4 are
        ' two separate cached DTOs.
        Dim key As New ConfigurationalObjectIdentifier(lookup.EquipmentId, lookup.EquipmentVersion)
        Return mEquipmentFullDTOCache.GetOrAdd(key, AddressOf lookup.MapEquipmentFromKey)
    End Function

    ''' <summary>
    ''' Returns True when aMethod is already recorded for aEquipment; otherwise records it and
    ''' returns False, so for methods M1 then M1 then M2 the results are False, True, False.
    ''' </summary>
    Public Function IsEquipmentUsed(aEquipment As RndvEq, aMethod As RndvScMe) As Boolean
        Dim lookup As New EquipmentUsedLookupContext()
        lookup.ScMeEntity = aMethod
        Dim isUsed As Boolean
        Dim methods As List(Of RndvScMe) = Nothing
        mEquipmentUsedCache.TryGetValue(aEquipment, methods)
        If methods Is Nothing Then
            Dim lNewMethods As New List(Of RndvScMe) From {lookup.ScMeEntity}
            ' If another thread stored a list for this equipment first, the method is recorded in
            ' that stored list below instead of the list built here.
            methods = mEquipmentUsedCache.GetOrAdd(aEquipment, lNewMethods)
            ' The list stored is the one built here, so this call is the first registration and
            ' the method is already inside it.
            If methods Is lNewMethods Then Return False
        End If
        If methods.Count > 0 Then
            ' Locks on the shared list itself because several threads can reach the same
            ' equipment's list and List is not thread-safe.
            SyncLock methods
                If methods.Find(AddressOf lookup.MatchesKey) Is Nothing Then
                    methods.Add(lookup.ScMeEntity)
                    isUsed = False
                Else
                    isUsed = True
                End If
            End SyncLock
        Else
            ' A stored list with no methods reports True and adds nothing.
            isUsed = True
        End If
        Return isUsed
    End Function

    ''' <summary>
    ''' Returns the cached sample DTO for aSampleId; on a miss the factory and optional aSample are
    ''' handed to LoadSampleFor through the lookup object.
    ''' </summary>
    Public Function GetOrAddSampleFullDTO(aSampleId As Decimal, aBusinessObjectFactory As BusinessObjectFactory, Optional aSample As Global.RnD.BusinessLayer.Interfaces.Model.SampleFullDTO = Nothing) As Global.RnD.BusinessLayer.Interfaces.Model.SampleFullDTO
        Dim lookup As New SampleFullDtoLookupContext()
        lookup._sampleId = aSampleId
        lookup._factory = aBusinessObjectFactory
        lookup._cachedSample = aSample
        ' When the id is already cached, the stored DTO is returned and aSample is not used.
        Return mSampleFullDTOCache.GetOrAdd(lookup._sampleId, AddressOf lookup.LoadSampleFor)
    End Function

#End Region

End Class
End Namespace
