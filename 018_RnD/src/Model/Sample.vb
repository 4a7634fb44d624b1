' Wraps a sample DTO held by the base class as InternalDTO. Header values are exposed read-only,
' and the standard fields are editable; a setter writes to the DTO and raises a change
' notification only when the new value differs from the current one. The child collections
' (attributes, access rights, info cards, parameter groups) load lazily on first read. Their DTOs
' are fetched through the business object factory and stored in InternalDTO, with a deep copy kept
' in InitialInternalDTO, then wrapped and cached in private fields. The attribute and
' parameter-group caches are rebuilt when the count of locally tracked EF rows for this sample no
' longer matches the cache. Translations are renamed between entity and customization property
' names around the multi-language service, and saving is handed to the sample procedures of the
' API.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods

Namespace Model
''' <summary>
''' The base class pairs the sample DTO with the EF entity type RndvSc, and every property below
''' reads or writes the DTO it holds.
''' </summary>
Public Class Sample
    Inherits CustomizationObject(Of BusinessLayer.Interfaces.Model.SampleFullDTO, RnD.Model.EF.RndvSc)
    Implements ISample


    ''' <summary>
    ''' Assembly-only constructor that passes nothing to the base; the public overload below is the
    ''' one that supplies a DTO and an API.
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' The DTO passed here becomes InternalDTO, so the instance shares that object with the caller,
    ''' and edits made through the setters show up in it.
    ''' </summary>
    Public Sub New(ByVal aSampleFullDTO As BusinessLayer.Interfaces.Model.SampleFullDTO, ByVal aApi As RnD.API.IAPI)
        MyBase.New(aSampleFullDTO, aApi)
    End Sub

#Region "Base properties"
    ''' <summary>Sample Identifier (SC)</summary>
    Public ReadOnly Property ID As Decimal? Implements ISample.ID
        Get
            ' Nullable; the collection getters below use ID.Value, which throws
            ' InvalidOperationException when the sample has no ID yet.
            Return InternalDTO.ID
        End Get
    End Property

    ''' <summary>Sample description</summary>
    Public ReadOnly Property ShortDescription As String Implements ISample.ShortDescription
        Get
            ' Comes from the DTO's CodeMask field, not from Description, and GetExportTitle
            ' returns this same value.
            Return InternalDTO.CodeMask
        End Get
    End Property

    ''' <summary>Sample type (ST)</summary>
    Public ReadOnly Property SampleType As Decimal? Implements ISample.SampleType
        Get
            ' The sample type is read from the DTO's TemplateId, and its version from
            ' TemplateVersion below.
            Return InternalDTO.TemplateId
        End Get
    End Property

    ''' <summary>Sample type version (ST_VERSION)</summary>
    Public ReadOnly Property SampleTypeVersion As Decimal? Implements ISample.SampleTypeVersion
        Get
            Return InternalDTO.TemplateVersion
        End Get
    End Property

    ''' <summary>Concatenated Sample Type Identifiers (ST)_(ST_VERSION)</summary>
    Public ReadOnly Property SampleTypeShortDescription As String Implements ISample.SampleTypeShortDescription
        Get
            Return InternalDTO.TemplateShortDescription
        End Get
    End Property

    ''' <summary>Sample creator (CREATED_BY)</summary>
    Public ReadOnly Property CreatedById As Decimal? Implements ISample.CreatedById
        Get
            Return InternalDTO.CreatedBy
        End Get
    End Property

    ''' <summary>Sample creator (CREATED_BY)</summary>
    Public ReadOnly Property CreatedByUsername As String Implements ISample.CreatedByUsername
        Get
            Return InternalDTO.CreatedByUsername
        End Get
    End Property

    ''' <summary>Sample creation date (CREATION_DATE)</summary>
    Public ReadOnly Property CreationDate As DateTimeOffset? Implements ISample.CreationDate
        Get
            Return InternalDTO.CreationDate
        End Get
    End Property

    ''' <summary>Attribute status allow modify (ALLOW_MODIFY)</summary>
    Public ReadOnly Property AllowModify As AllowModify Implements ISample.AllowModify
        Get
            ' Taken from the DTO's StatusAllowModify, so it reflects the current status rather
            ' than a per-sample flag.
            Return InternalDTO.StatusAllowModify
        End Get
    End Property

    ''' <summary>Indicates if the sample is active</summary>
    Public ReadOnly Property IsActive As NullableBool Implements ISample.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    ''' <summary>Status identifier</summary>
    Public ReadOnly Property Status As Decimal? Implements ISample.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    ''' <summary>Status description</summary>
    Public ReadOnly Property StatusDescription As String Implements ISample.StatusDescription
        Get
            Return InternalDTO.StatusDescription
        End Get
    End Property

    ''' <summary>LifeCycle identifier</summary>
    Public ReadOnly Property LifeCycle As Decimal? Implements ISample.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    ''' <summary>LifeCycle version</summary>
    Public ReadOnly Property LifeCycleVersion As Decimal? Implements ISample.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    ''' <summary>LifeCycle description</summary>
    Public ReadOnly Property LifeCycleDescription As String Implements ISample.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    ''' <summary>Sample access right</summary>
    Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements ISample.AccessRight
        Get
            Return InternalDTO.AccessRight
        End Get
    End Property

    ''' <summary>Indicates if the sample is created from an intervention</summary>
    Public ReadOnly Property IsIntervention As NullableBool Implements ISample.IsIntervention
        Get
            Return InternalDTO.IsIntervention
        End Get
    End Property

#End Region

#Region "Standard Fields"

    ''' <summary>Description text for the sample</summary>
    Public Property Description As String Implements ISample.Description
        Get
            Return InternalDTO.Description
        End Get
        Set(value As String)
            ' String.Compare is culture-sensitive and case-sensitive; two Nothing values compare
            ' as equal, but Nothing against "" returns non-zero, so setting "" on a null
            ' description writes it and notifies.
            If String.Compare(value, Description) <> 0 Then
                InternalDTO.Description = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Value associated to shelf life of the sample</summary>
    Public Property ShelfLifeValue As Decimal? Implements ISample.ShelfLifeValue
        Get
            Return InternalDTO.ShelfLifeValue
        End Get
        Set(value As Decimal?)
            ' IsEqualTo is the extension from the imported ExtensionMethods module; the DTO and
            ' the notification are touched only when it reports a difference.
            If Not value.IsEqualTo(ShelfLifeValue) Then
                InternalDTO.ShelfLifeValue = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Indicates the unit of measure of the shelf life value</summary>
    Public Property ShelfLifeUnit As String Implements ISample.ShelfLifeUnit
        Get
            Return InternalDTO.ShelfLifeUnit
        End Get
        Set(value As String)
            If String.Compare(value, ShelfLifeUnit) <> 0 Then
                InternalDTO.ShelfLifeUnit = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Sampling date of the sample</summary>
    Public Property SamplingDate As DateTimeOffset? Implements ISample.SamplingDate
        Get
            Return InternalDTO.SamplingDate
        End Get
        Set(value As DateTimeOffset?)
            ' Object.Equals on boxed DateTimeOffset values compares instants, so 10:00 +02:00 and
            ' 08:00 +00:00 count as equal and the stored offset is not replaced; two Nothing
            ' values are also equal.
            If Not Object.Equals(value, SamplingDate) Then
                InternalDTO.SamplingDate = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Start date of an action execution</summary>
    Public Property ExecutionStartDate As DateTimeOffset? Implements ISample.ExecutionStartDate
        Get
            Return InternalDTO.ExecutionStartDate
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, ExecutionStartDate) Then
                InternalDTO.ExecutionStartDate = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>End date of an action execution</summary>
    Public Property ExecutionEndDate As DateTimeOffset? Implements ISample.ExecutionEndDate
        Get
            Return InternalDTO.ExecutionEndDate
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, ExecutionEndDate) Then
                InternalDTO.ExecutionEndDate = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Sample priority</summary>
    Public Property Priority As Decimal? Implements ISample.Priority
        Get
            Return InternalDTO.Priority
        End Get
        Set(value As Decimal?)
            ' Same pattern as ShelfLifeValue: an unchanged priority leaves the DTO and listeners
            ' untouched.
            If Not value.IsEqualTo(Priority) Then
                InternalDTO.Priority = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Label associated to the sample</summary>
    Public Property LabelFormat As String Implements ISample.LabelFormat
        Get
            Return InternalDTO.LabelFormat
        End Get
        Set(value As String)
            If String.Compare(value, LabelFormat) <> 0 Then
                InternalDTO.LabelFormat = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Indicates if assigned parameters groups assigned to the sample can have profile different from that one assigned to the sample</summary>
    Public Property AllowAnyParameterProfile As NullableBool Implements ISample.AllowAnyParameterProfile
        Get
            Return InternalDTO.AllowAnyParameterProfile
        End Get
        Set(value As NullableBool)
            ' NullableBool goes through the same IsEqualTo extension, so its three-state
            ' comparison is decided there.
            If Not value.IsEqualTo(AllowAnyParameterProfile) Then
                InternalDTO.AllowAnyParameterProfile = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Sample class characteristic</summary>
    Public Property SampleClass As String Implements ISample.SampleClass
        Get
            Return InternalDTO.SampleClass
        End Get
        Set(value As String)
            If String.Compare(value, SampleClass) <> 0 Then
                InternalDTO.SampleClass = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Free date 1</summary>
    Public Property Date1 As DateTimeOffset? Implements ISample.Date1
        Get
            Return InternalDTO.Date1
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date1) Then
                InternalDTO.Date1 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Free date 2</summary>
    Public Property Date2 As DateTimeOffset? Implements ISample.Date2
        Get
            Return InternalDTO.Date2
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date2) Then
                InternalDTO.Date2 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Free date 3</summary>
    Public Property Date3 As DateTimeOffset? Implements ISample.Date3
        Get
            Return InternalDTO.Date3
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date3) Then
                InternalDTO.Date3 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Free date 4</summary>
    Public Property Date4 As DateTimeOffset? Implements ISample.Date4
        Get
            Return InternalDTO.Date4
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date4) Then
                InternalDTO.Date4 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Free date 5</summary>
    Public Property Date5 As DateTimeOffset? Implements ISample.Date5
        Get
            Return InternalDTO.Date5
        End Get
        Set(value As DateTimeOffset?)
            If Not Object.Equals(value, Date5) Then
                InternalDTO.Date5 = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Indicates if a sample has at least one parameters group assigned</summary>
    Public Property HasAssignableSample As Boolean Implements ISample.HasAssignableSample
        Get
            Return InternalDTO.HasAssignableSample
        End Get
        Set(value As Boolean)
            ' A plain Boolean comparison; no null case exists here.
            If value <> HasAssignableSample Then
                InternalDTO.HasAssignableSample = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Indicates the modify reason of a sample</summary>
    Public Property ModifyReason As String Implements ISample.ModifyReason
        Get
            Return InternalDTO.ModifyReason
        End Get
        Set(value As String)
            If String.Compare(value, ModifyReason) <> 0 Then
                InternalDTO.ModifyReason = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>Study relationship identifier</summary>
    Public Property Study As Decimal? Implements ISample.Study
        Get
            Return InternalDTO.Study
        End Get
        Set(value As Decimal?)
            ' Changing the study link only updates the DTO field; nothing in this class reloads
            ' related data when it changes.
            If Not value.IsEqualTo(Study) Then
                InternalDTO.Study = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

#End Region

#Region "References"
    ''' <summary>
    ''' Returns the cached attribute wrappers, first rebuilding them if the tracked EF rows have
    ''' changed in number, and loading the DTOs if none are present.
    ''' </summary>
    Public Overloads ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements ISample.Attributes
        Get
            ' Staleness check by count alone: the entities in Context.RndvScAu.Local whose SC
            ' equals this ID are counted against the cached wrappers. For example, 3 cached
            ' wrappers against 4 local rows resets the cache, which is then rebuilt below.
            If mAttributes IsNot Nothing AndAlso
                Context.RndvScAu.Local.Where(Function(x) x.SC = ID.Value).Count <> mAttributes.Count Then
                ResetAttributeCache()
            End If
            ' The cache is Nothing either on first access or just after the reset above.
            If mAttributes Is Nothing Then
                'Load DTOs
                If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any Then
                    Dim lDataTransferObjects = InstanceAPI.BusinessObjectFactory.SampleAttributes.GetHeaders(InternalDTO.ID).ToList
                    InternalDTO.Attributes = lDataTransferObjects
                    ' The deep copy gives InitialInternalDTO its own list, so edits made through
                    ' the wrappers to InternalDTO's list do not reach it.
                    InitialInternalDTO.Attributes = GetDeepCopy(lDataTransferObjects)
                End If

                'Wrapper creation
                mAttributes = Utilities.WrapperConverter.GetAttributes(Of RnD.Model.EF.RndvScAu)(InternalDTO.Attributes, API, Me)
            End If
            Return mAttributes
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the access-right wrappers once; unlike attributes there is no count check and
    ''' no reset method, so the cache lasts for the life of this instance.
    ''' </summary>
    Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements ISample.AccessRights
        Get
            If mAccessRights Is Nothing Then
                'Load DTOs
                If InternalDTO.AccessRights Is Nothing OrElse Not InternalDTO.AccessRights.Any Then 'DataTransferObjects have not been loaded
                    ' The headers are fetched by the sample ID, stored as the working list, and
                    ' deep-copied into the initial DTO, in that order.
                    Dim lDataTransferObjects = InstanceAPI.BusinessObjectFactory.SampleAccessRights.GetHeaders(InternalDTO.ID).ToList
                    InternalDTO.AccessRights = lDataTransferObjects
                    InitialInternalDTO.AccessRights = GetDeepCopy(lDataTransferObjects)
                End If

                'Wrapper creation
                mAccessRights = Utilities.WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
            End If
            Return mAccessRights
        End Get
    End Property

    ''' <summary>
    ''' Builds the info-card wrappers on first access and keeps them; the wrapper converter is given
    ''' the EF types for the card, its attributes and its items.
    ''' </summary>
    Public ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard) Implements ISample.InfoCards
        Get
            If mInfoCards Is Nothing Then
                'Load DTOs
                If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any Then 'DataTransferObjects have not been loaded
                    ' Info cards are loaded with GetLazy rather than GetHeaders, and the result is
                    ' materialised with ToList before it is stored.
                    Dim lDataTransferObjects = InstanceAPI.BusinessObjectFactory.SampleInfoCards.GetLazy(InternalDTO.ID).ToList()
                    InternalDTO.InfoCards = lDataTransferObjects
                    InitialInternalDTO.InfoCards = GetDeepCopy(lDataTransferObjects)
                End If

                'Wrapper creation
                Dim lReturn = Utilities.WrapperConverter.GetInfoCards(Of RnD.Model.EF.RndvScIc, RnD.Model.EF.RndvScIcAu, RnD.Model.EF.RndvScIi)(InternalDTO.InfoCards, API, Me)
                ' Once assigned, this cache is only replaced by building a new Sample; nothing in
                ' this class clears it.
                mInfoCards = lReturn
            End If
            Return mInfoCards
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list on every call, holding only the cached groups whose Sample equals this
    ''' ID; x.Sample.Value throws if a cached group has no sample set.
    ''' </summary>
    Public ReadOnly Property ParameterGroups As IReadOnlyCollection(Of IParameterGroup) Implements ISample.ParameterGroups
        Get
            ' Uses the same count-based staleness check as Attributes, here against the locally
            ' tracked RndvScPg rows for this sample.
            If mParameterGroups IsNot Nothing AndAlso
                Context.RndvScPg.Local.Where(Function(x) x.SC = ID.Value).Count <> mParameterGroups.Count Then
                ResetParameterGroupCache()
            End If

            If mParameterGroups Is Nothing Then
                'Load DTOs
                If InternalDTO.ParameterGroups Is Nothing OrElse Not (InternalDTO.ParameterGroups.Any) Then
                    ' The Cast throws InvalidCastException if any header returned is not a
                    ' ParameterGroupFullDTO.
                    Dim lDataTransferObjects = InstanceAPI.BusinessObjectFactory.SampleParameterGroups.GetHeaders(InternalDTO.ID).Cast(Of BusinessLayer.Interfaces.Model.ParameterGroupFullDTO).ToList
                    InternalDTO.ParameterGroups = lDataTransferObjects
                    InitialInternalDTO.ParameterGroups = GetDeepCopy(lDataTransferObjects)
                End If

                'Wrapper creation
                mParameterGroups = Utilities.WrapperConverter.GetParameterGroups(InternalDTO.ParameterGroups, API)
            End If

            'We return only the parameter groups assigned to the sample.
            'In the cache we may have these extra-entities as well because they may be expanded while loading info of the parameter groups.
            Return mParameterGroups.Where(Function(x) x.Sample.Value = ID.Value).ToList
        End Get
    End Property


    Public Property DataLayerSyncronizationEnabled As Boolean = True Implements ISample.DataLayerSyncronizationEnabled

    ''' <summary>
    ''' Fetches the translations of the underlying entity, renames the keys of each
    ''' LocalizedProperties in place to customization property names, and returns the same list as
    ''' ITranslation items.
    ''' </summary>
    Friend Function GetAllTranslations() As IEnumerable(Of Common.Interfaces.ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
        Dim lTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO) = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Me.Entity)

        For Each lDTO In lTranslations
            AdaptToCustomizationPropertyNames(lDTO.LocalizedProperties)
        Next

        Return lTranslations
    End Function

    ''' <summary>
    ''' Only forwards to the base implementation, so that it can be bound to the interface member
    ''' through Implements.
    ''' </summary>
    Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As Common.Interfaces.ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
        Return MyBase.GetTranslationInstance(aLanguageId)
    End Function

    ''' <summary>
    ''' Renames the keys of each item's LocalizedProperties in place to entity property names before
    ''' the update. The caller's translation objects are changed by this call.
    ''' </summary>
    Friend Sub SaveTranslations(aTranslations As List(Of Common.Interfaces.ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
        For Each lTranslationItem In aTranslations
            AdaptToEntityPropertyNames(lTranslationItem.LocalizedProperties)
        Next

        InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Me.Entity, aTranslations)
    End Sub

#End Region

    ''' <summary>
    ''' The export title is ShortDescription, which holds the DTO's CodeMask.
    ''' </summary>
    Public Function GetExportTitle() As String Implements Global.RnD.Model.BaseTypes.ICustomizationExportableObject.GetExportTitle
        Return ShortDescription
    End Function

    ''' <summary>
    ''' Hands this wrapper to SaveSampleStandardProperties; CType throws InvalidCastException if
    ''' InstanceAPI.Sample is not a SampleProcedures instance.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        CType(InstanceAPI.Sample, RnD.API.Procedures.SampleProcedures).SaveSampleStandardProperties(Me)
    End Sub

#Region "Inner members"
    ''' <summary>
    ''' Nothing means the wrappers have not been built; the matching getter fills the field on its
    ''' next read.
    ''' </summary>
    Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
    Private mInfoCards As IReadOnlyCollection(Of IInfoCard) = Nothing
    Private mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing
    ''' <summary>
    ''' Typed as the concrete ParameterGroup so the getter can read Sample and PropagateAPI can
    ''' reach each group; the list is exposed through the IParameterGroup interface by covariance.
    ''' </summary>
    Private mParameterGroups As IReadOnlyCollection(Of ParameterGroup) = Nothing

    ''' <summary>
    ''' Both parts must be cleared. If only the wrapper cache were nulled, the getter would rebuild
    ''' the wrappers from the old DTO list, because it refetches only when that list is Nothing or
    ''' empty.
    ''' </summary>
    Public Sub ResetParameterGroupCache() Implements ISample.ResetParameterGroupCache
        mParameterGroups = Nothing
        InternalDTO.ParameterGroups = Nothing
    End Sub

    ''' <summary>
    ''' Clears the attribute wrappers and DTO list for the same reason;
    ''' InitialInternalDTO.Attributes is left as is until the next load overwrites it.
    ''' </summary>
    Public Sub ResetAttributeCache()
        mAttributes = Nothing
        InternalDTO.Attributes = Nothing
    End Sub

    ''' <summary>
    ''' Pushes a new API instance into every wrapper already cached. Caches still Nothing are
    ''' skipped, since the getters pass the current API when they build them later.
    ''' </summary>
    Protected Overrides Sub PropagateAPI(aApi As RnD.API.IAPI)
        If mInfoCards IsNot Nothing Then
            For Each lItem In mInfoCards
                lItem.SetAPIInstance(aApi)
            Next
        End If
        If mAttributes IsNot Nothing Then
            For Each lItem In mAttributes
                lItem.SetAPIInstance(aApi)
            Next
        End If
        If mAccessRights IsNot Nothing Then
            For Each lItem In mAccessRights
                lItem.SetAPIInstance(aApi)
            Next
        End If
        ' This loop also reaches groups cached for other samples, which the ParameterGroups getter
        ' filters out of what it returns.
        If mParameterGroups IsNot Nothing Then
            For Each lItem In mParameterGroups
                lItem.SetAPIInstance(aApi)
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
