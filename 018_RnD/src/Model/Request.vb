' Request wraps a RequestFullDTO held in InternalDTO and exposes its fields as customization
' properties. Setters write to the DTO and raise NotifyPropertyChanged only when the value
' actually changes. Related collections (attributes, access rights, info cards, samples, child
' requests and the formulation material) load on first access through
' InstanceAPI.BusinessObjectFactory. Each loaded list is stored in InternalDTO, a deep copy goes
' into InitialInternalDTO, and the wrapped result is cached in a private field. The attribute and
' sample caches are rebuilt when the number of matching entries tracked locally by Context differs
' from the cached count. Clearentitycache and PropagateAPI pass cache clearing and a new API
' instance on to every wrapper already loaded, and CommitChanges hands saving to
' RequestProcedures.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Entities
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.FWB
Imports RnD.Utilities
Imports EnumFWB = RnD.Common.Enums.FWB
Imports RnD.API.Procedures

Namespace Model

''' <summary>
''' The class never holds field values of its own: every property reads or writes InternalDTO, and
''' the private fields only cache wrappers built from DTO lists.
''' </summary>
Public Class Request
  Inherits CustomizationObject(Of RequestFullDTO, RndvRq)
  Implements IRequest

#Region "Constructors"

  ''' <summary>
  ''' Only the base is initialised here; every cache field starts as Nothing, so the first read of
  ''' each collection property triggers its load.
  ''' </summary>
  Public Sub New(ByVal aRequestFullDTO As RequestFullDTO, ByVal aApi As API.IAPI)
    MyBase.New(aRequestFullDTO, aApi)
  End Sub

#End Region 'Constructors

#Region "Public Properties"

  <CustomizationProperty>
  Public ReadOnly Property NumberOfSamplesAssigned As Decimal? Implements IRequest.NumberOfSamplesAssigned
    Get
      ' Read straight from the DTO as loaded; it is not recounted from Samples, so it can differ
      ' from Samples.Count after samples are added or removed.
      Return InternalDTO.NumberOfSamplesAssigned
    End Get
  End Property

  <CustomizationProperty>
  Public ReadOnly Property NumberOfChildRequests As Decimal? Implements IRequest.NumberOfChildRequests
    Get
      ' Also taken as stored in the DTO, independent of whether ChildRequests has been loaded.
      Return InternalDTO.NumberOfChildRequests
    End Get
  End Property

#End Region 'Public Properties

  ''' <summary>
  ''' Pairs with SaveTranslations: translations come back keyed by entity property names and are
  ''' renamed in place to customization names, so callers see the same names as the properties on
  ''' this class.
  ''' </summary>
  Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements IRequest.GetAllTranslations
    'Get all Translations for this object.
    Dim lTranslations = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Entity)
    For Each lTranslation In lTranslations
      AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
    Next
    Return lTranslations
  End Function

  ''' <summary>
  ''' Only forwards to the base implementation, so that the override can be mapped to
  ''' ICustomizationObjectWithTranslations.GetTranslationInstance.
  ''' </summary>
  Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
    Return MyBase.GetTranslationInstance(aLanguageId)
  End Function

  ''' <summary>
  ''' Mutates the caller's list: after this call every LocalizedProperties uses entity names, so the
  ''' same list cannot be reused as if it still held customization names.
  ''' </summary>
  Friend Sub SaveTranslations(ByVal aTranslations As List(Of ITranslation)) Implements IRequest.SaveTranslations
    For Each lTranslation In aTranslations
      AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
    Next
    InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Entity, aTranslations)
  End Sub

  Public Function GetExportTitle() As String Implements IRequest.GetExportTitle
    ' The export title is the short description as it stands and can be Nothing.
    Return ShortDescription
  End Function

  Friend Overrides Sub CommitChanges()
    ' The cast requires InstanceAPI.Request to be a RequestProcedures; any other implementation
    ' throws InvalidCastException here.
    DirectCast(InstanceAPI.Request, RequestProcedures).SaveRequestStandardProperties(Me)
  End Sub

#Region "Formulation Workbench"

  ''' <summary>
  ''' Loads the workbench only while InternalDTO.FormulaWorkbench is Nothing, so once it is loaded
  ''' later calls do nothing. ID.Value throws if the request has no ID.
  ''' </summary>
  Friend Sub EnsureFwbIsLoaded()
    If InternalDTO.FormulaWorkbench Is Nothing Then
      Dim lFWB = InstanceAPI.BusinessObjectFactory.FWB.FormulaWorkbench.GetFull(ID.Value)
      InternalDTO.FormulaWorkbench = lFWB
      ' The deep copy keeps InitialInternalDTO from sharing the workbench instance that later
      ' edits change through InternalDTO.
      InitialInternalDTO.FormulaWorkbench = GetDeepCopy(lFWB)
    End If
  End Sub

  Friend Sub ResetFormulationCache()
    ' Only the wrapper is dropped; InternalDTO.FormulaWorkbench stays loaded, so the next
    ' FormulationMaterial read re-wraps the same data without going back to the factory.
    mFormulation = Nothing
  End Sub

  <CustomizationProperty()>
  Public ReadOnly Property FormulationMaterial As IFormulationMaterial Implements IRequest.FormulationMaterial
    Get
      If mFormulation Is Nothing Then
        EnsureFwbIsLoaded()
        ' When the workbench has no formulation material, mFormulation stays Nothing and the check
        ' runs again on every read. EnsureFwbIsLoaded does not fetch again unless GetFull returned
        ' Nothing.
        If InternalDTO.FormulaWorkbench?.FormulationMaterial IsNot Nothing Then
          mFormulation = New FormulationMaterial(InternalDTO.FormulaWorkbench?.FormulationMaterial, Me.API, Me)
        End If
      End If
      Return mFormulation
    End Get
  End Property

#End Region 'Formulation Workbench

  ''' <summary>
  ''' Clearing both the wrapper and the DTO list forces the next Attributes read to fetch from the
  ''' factory. Clearing only mAttributes would re-wrap the stale list.
  ''' </summary>
  Private Sub ResetAttributeCache()
    mAttributes = Nothing
    InternalDTO.Attributes = Nothing
  End Sub

  ''' <summary>
  ''' Same two-step reset as for attributes, so the next Samples read goes back to
  ''' BusinessObjectFactory.Request.GetSamples.
  ''' </summary>
  Public Sub ResetSampleCache()
    mSamples = Nothing
    InternalDTO.Samples = Nothing
  End Sub

  ''' <summary>
  ''' Clears the base entity cache, then cascades only into wrappers that are already loaded. Child
  ''' requests clear recursively through their own Clearentitycache, while each sample only has its
  ''' Entity set to Nothing. The cached collections themselves stay in place.
  ''' </summary>
  Friend Overrides Sub Clearentitycache()
    MyBase.Clearentitycache()
    If mRequests IsNot Nothing Then
      For Each lRequest In mRequests
        DirectCast(lRequest, BaseCustomisationObject).Clearentitycache()
      Next
    End If
    If mSamples IsNot Nothing Then
      For Each lSample In mSamples
        DirectCast(lSample, IInternalCustomizationObject).Entity = Nothing
      Next
    End If
  End Sub

  <CustomizationProperty()>
  Public Overloads ReadOnly Property ID() As Decimal? Implements Global.RnD.Model.BaseTypes.IRootId.ID
    Get
      ' Many members use ID.Value, so a request whose DTO has no ID fails when those collections
      ' are loaded or checked.
      Return InternalDTO.ID
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property ShortDescription() As String Implements IRequest.ShortDescription
    Get
      Return InternalDTO.ShortDescription
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property RequestTemplate() As Decimal? Implements IRequest.RequestTemplate
    Get
      Return InternalDTO.TemplateId
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property RequestTemplateType() As String Implements IRequest.RequestTemplateType
    Get
      Return InternalDTO.RequestTemplateType
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property RequestTemplateVersion() As Decimal? Implements IRequest.RequestTemplateVersion
    Get
      Return InternalDTO.TemplateVersion
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property CreationDate() As DateTimeOffset? Implements IRequest.CreationDate
    Get
      Return InternalDTO.CreationDate
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property SamplingDate() As DateTimeOffset? Implements IRequest.SamplingDate
    Get
      Return InternalDTO.SamplingDate
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property CreatedById() As Decimal? Implements IRequest.CreatedById
    Get
      Return InternalDTO.CreatedBy
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property CreatedByUsername() As String Implements IRequest.CreatedByUsername
    Get
      Return InternalDTO.CreatedByUsername
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property Status() As Decimal? Implements IRequest.Status
    Get
      Return InternalDTO.Status
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property StatusDescription() As String Implements IRequest.StatusDescription
    Get
      Return InternalDTO.StatusDescription
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property AllowModify() As AllowModify Implements IRequest.AllowModify
    Get
      ' Maps the DTO's StatusAllowModify field, so the value follows the current status.
      Return InternalDTO.StatusAllowModify
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property IsActive() As NullableBool Implements IRequest.IsActive
    Get
      Return InternalDTO.Active
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property AllowAnySampleType() As String Implements IRequest.AllowAnySampleType
    Get
      Return InternalDTO.AllowAnySampleType
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property AllowNewSample() As String Implements IRequest.AllowNewSample
    Get
      Return InternalDTO.AllowNewSample
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property HasFormulaWorkbench() As NullableBool Implements IRequest.HasFormulaWorkbench
    Get
      Return InternalDTO.HasFormulaWorkbench
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property LifeCycleDescription() As String Implements IRequest.LifeCycleDescription
    Get
      Return InternalDTO.LifeCycleDescription
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property ResponsableForHandlingOfRequest() As Decimal? Implements IRequest.ResponsableForHandlingOfRequest
    Get
      Return InternalDTO.ResponsibleForHandlingOfRequest
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property ResponsableForHandlingOfRequestUserName() As String Implements IRequest.ResponsableForHandlingOfRequestUserName
    Get
      Return InternalDTO.ResponsibleForHandlingOfRequestUsername
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property LifeCycle() As Decimal? Implements IRequest.LifeCycle
    Get
      Return InternalDTO.LifeCycle
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property LifeCycleVersion() As Decimal? Implements IRequest.LifeCycleVersion
    Get
      Return InternalDTO.LifeCycleVersion
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property ObjectType() As ObjectType Implements IRequest.ObjectType
    Get
      Return InternalDTO.ObjectType
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property AssignableRequestTypes As IReadOnlyCollection(Of String) Implements IRequest.AssignableRequestTypes
    Get
      Return InternalDTO.AssignableRequestTypes
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property AccessRight() As Common.Enums.AccessRight Implements IRequest.AccessRight
    Get
      Return InternalDTO.AccessRight
    End Get
  End Property

  <CustomizationProperty()>
  Public Property DueDate() As DateTimeOffset? Implements IRequest.DueDate
    Get
      Return InternalDTO.DueDate
    End Get
    Set(value As DateTimeOffset?)
      ' Object.Equals on the nullable values treats two Nothing values as equal and otherwise
      ' compares the values. Assigning the current value therefore changes nothing and raises no
      ' notification. The same pattern is used by the other date and Description setters below.
      If (Not Object.Equals(value, Me.DueDate)) Then
        InternalDTO.DueDate = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property ExecutionStartDate() As DateTimeOffset? Implements IRequest.ExecutionStartDate
    Get
      Return InternalDTO.ExecutionStartDate
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.ExecutionStartDate)) Then
        InternalDTO.ExecutionStartDate = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property ExecutionEndDate() As DateTimeOffset? Implements IRequest.ExecutionEndDate
    Get
      Return InternalDTO.ExecutionEndDate
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.ExecutionEndDate)) Then
        InternalDTO.ExecutionEndDate = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Description() As String Implements IRequest.Description
    Get
      Return InternalDTO.Description
    End Get
    Set(value As String)
      If (Not Object.Equals(value, Me.Description)) Then
        InternalDTO.Description = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Date1() As DateTimeOffset? Implements IRequest.Date1
    Get
      Return InternalDTO.Date1
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.Date1)) Then
        InternalDTO.Date1 = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Date2() As DateTimeOffset? Implements IRequest.Date2
    Get
      Return InternalDTO.Date2
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.Date2)) Then
        InternalDTO.Date2 = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Date3() As DateTimeOffset? Implements IRequest.Date3
    Get
      Return InternalDTO.Date3
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.Date3)) Then
        InternalDTO.Date3 = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Date4() As DateTimeOffset? Implements IRequest.Date4
    Get
      Return InternalDTO.Date4
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.Date4)) Then
        InternalDTO.Date4 = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Date5() As DateTimeOffset? Implements IRequest.Date5
    Get
      Return InternalDTO.Date5
    End Get
    Set(value As DateTimeOffset?)
      If (Not Object.Equals(value, Me.Date5)) Then
        InternalDTO.Date5 = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property Priority() As Decimal? Implements IRequest.Priority
    Get
      Return InternalDTO.Priority
    End Get
    Set(value As Decimal?)
      ' Priority is compared through the IsEqualTo extension instead of Object.Equals. Only a
      ' difference it reports causes a write and a notification.
      If (Not value.IsEqualTo(Me.Priority)) Then
        InternalDTO.Priority = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property LabelFormat() As String Implements IRequest.LabelFormat
    Get
      Return InternalDTO.LabelFormat
    End Get
    Set(ByVal value As String)
      ' String.Compare is culture-sensitive and case-sensitive, and it treats Nothing as less than
      ' an empty string. Changing Nothing to "" therefore counts as a change and raises a
      ' notification. ModifyReason and RequestClass follow the same rule.
      If (String.Compare(value, Me.LabelFormat) <> 0) Then
        InternalDTO.LabelFormat = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property ModifyReason() As String Implements IRequest.ModifyReason
    Get
      Return InternalDTO.ModifyReason
    End Get
    Set(ByVal value As String)
      If (String.Compare(value, Me.ModifyReason) <> 0) Then
        InternalDTO.ModifyReason = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty>
  Public Property HasSample As Boolean Implements IRequest.HasSample
    Get
      Return InternalDTO.HasSample
    End Get
    Set(ByVal value As Boolean)
      ' Plain Boolean inequality; an equal value neither writes nor notifies. HasAssignableSample
      ' below behaves the same.
      If (value <> Me.HasSample) Then
        InternalDTO.HasSample = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty>
  Public Property HasAssignableSample As Boolean Implements IRequest.HasAssignableSample
    Get
      Return InternalDTO.HasAssignableSample
    End Get
    Set(ByVal value As Boolean)
      If (value <> Me.HasAssignableSample) Then
        InternalDTO.HasAssignableSample = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public Property RequestClass() As String Implements IRequest.RequestClass
    Get
      Return InternalDTO.RequestClass
    End Get
    Set(ByVal value As String)
      If (String.Compare(value, Me.RequestClass) <> 0) Then
        InternalDTO.RequestClass = value
        NotifyPropertyChanged()
      End If
    End Set
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property Attributes() As IReadOnlyCollection(Of IAttribute) Implements IRequest.Attributes
    Get
      'First check whether we need to invalidate the cache.
      If mAttributes IsNot Nothing Then
        ' Counts the RndvRqAu rows for this request that are tracked in the context's Local view.
        ' Example: with 3 cached attributes and a 4th added to the context, 4 <> 3 resets the
        ' cache and it reloads. A change that keeps the count the same leaves the cache in place.
        If Context.RndvRqAu.Local.
         Where(Function(x) x.RQ = ID.Value).Count <> mAttributes.Count Then
          ResetAttributeCache()
        End If
      End If
      If mAttributes Is Nothing Then
        ' The factory is called only when the DTO list is missing or empty. An empty list is
        ' therefore fetched again each time the wrapper is rebuilt.
        If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any Then
          Dim lAttributes = InstanceAPI.BusinessObjectFactory.RequestAttributes.GetHeaders(InternalDTO.ID).ToList
          InternalDTO.Attributes = lAttributes
          InitialInternalDTO.Attributes = GetDeepCopy(lAttributes)
        End If
        ' The wrappers receive Me as owner and are built from the DTO list, not from the deep
        ' copy.
        mAttributes = WrapperConverter.GetAttributes(Of RndvRqAu)(InternalDTO.Attributes, API, Me)
      End If
      Return mAttributes
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property AccessRights() As IReadOnlyCollection(Of IAccessRight) Implements IRequest.AccessRights
    Get
      ' Unlike Attributes and Samples, there is no count check here, and nothing in this class
      ' clears mAccessRights. Once built, the collection stays until the object is replaced.
      If mAccessRights Is Nothing Then
        If InternalDTO.AccessRights Is Nothing OrElse Not InternalDTO.AccessRights.Any Then
          InternalDTO.AccessRights = InstanceAPI.BusinessObjectFactory.RequestAccessRights.GetHeaders(InternalDTO.ID)
          ' The copy is taken after the assignment, so InitialInternalDTO starts with the same
          ' content as InternalDTO.
          InitialInternalDTO.AccessRights = GetDeepCopy(InternalDTO.AccessRights)
        End If
        mAccessRights = WrapperConverter.GetAccessRights(InternalDTO.AccessRights, API, Me)
      End If
      Return mAccessRights
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property InfoCards() As IReadOnlyCollection(Of IInfoCard) Implements IRequest.InfoCards
    Get
      If mInfoCards Is Nothing Then
        If InternalDTO.InfoCards Is Nothing OrElse Not InternalDTO.InfoCards.Any Then
          ' ToList materialises the lazy result once, so the list stored in the DTO and the list
          ' that is deep-copied hold the same items.
          Dim lInfoCards = InstanceAPI.BusinessObjectFactory.RequestInfoCards.GetLazy(InternalDTO.ID).ToList
          InternalDTO.InfoCards = lInfoCards
          InitialInternalDTO.InfoCards = GetDeepCopy(lInfoCards)
        End If
        mInfoCards = WrapperConverter.GetInfoCards(Of RndvRqIc, RndvRqIcAu, RndvRqIi)(InternalDTO.InfoCards, API, Me)
      End If
      Return mInfoCards
    End Get
  End Property

  <CustomizationProperty()>
  Public ReadOnly Property Samples() As IReadOnlyCollection(Of ISample) Implements IRequest.Samples
    Get
      If mSamples IsNot Nothing Then
        ' Same invalidation as Attributes, but it counts tracked RndvRqSc rows for this request
        ' against the cached sample count.
        If Context.RndvRqSc.Local.
       Where(Function(x) x.RQ = ID.Value).Count <> mSamples.Count Then
          ResetSampleCache()
        End If
      End If
      If mSamples Is Nothing Then
        If InternalDTO.Samples Is Nothing OrElse Not InternalDTO.Samples.Any Then
          ' GetSamples yields sample IDs. Each ID is resolved to a full DTO through the session
          ' cache's GetOrAddSampleFullDTO, one call per ID, and the result keeps the order of the
          ' IDs.
          Dim lSamples = (From lSampleId In InstanceAPI.BusinessObjectFactory.Request.GetSamples(InternalDTO.ID)
                          Select InstanceAPI.BusinessObjectFactory.GenericFactorySession.
                                                                           Cache.
                                                                           GetOrAddSampleFullDTO(lSampleId, InstanceAPI.BusinessObjectFactory)).ToList()
          InternalDTO.Samples = lSamples
          InitialInternalDTO.Samples = GetDeepCopy(lSamples)
        End If
        ' Unlike attributes and info cards, no owner is passed to the sample wrappers.
        mSamples = WrapperConverter.GetSamples(InternalDTO.Samples, API)
      End If
      Return mSamples
    End Get
  End Property

  <CustomizationProperty>
  Public ReadOnly Property ChildRequests As IReadOnlyCollection(Of IRequest) Implements IRequest.ChildRequests
    Get
      ' Child requests are not checked against the context, and Clearentitycache does not clear
      ' mRequests. The list stays as first loaded.
      If mRequests Is Nothing Then
        If InternalDTO.ChildRequests Is Nothing OrElse Not InternalDTO.ChildRequests.Any Then
          Dim lMatchingRequestIds = InstanceAPI.BusinessObjectFactory.Request.GetChildRequests(InternalDTO.ID).ToList
          Dim lRequests As New List(Of RequestFullDTO)()
          For Each lRequestId In lMatchingRequestIds
            ' Each child ID is resolved to a full DTO through the session cache's
            ' GetOrAddRequestFullDTO, in the order returned by GetChildRequests.
            lRequests.Add(InstanceAPI.BusinessObjectFactory.GenericFactorySession.Cache.GetOrAddRequestFullDTO(lRequestId, InstanceAPI.BusinessObjectFactory))
          Next lRequestId
          InternalDTO.ChildRequests = lRequests
          InitialInternalDTO.ChildRequests = GetDeepCopy(lRequests)
        End If
        mRequests = WrapperConverter.GetRequest(InternalDTO.ChildRequests, API)
      End If
      Return mRequests
    End Get
  End Property

  ''' <summary>
  ''' Defaults to True; nothing in this class reads it.
  ''' </summary>
  Public Property DataLayerSyncronizationEnabled() As Boolean = True Implements IRequest.DataLayerSyncronizationEnabled

  ''' <summary>
  ''' Only wrappers already built receive the new API. Collections not yet loaded pick up the
  ''' current API when their getter creates them later.
  ''' </summary>
  Protected Overrides Sub PropagateAPI(ByVal aApi As API.IAPI)
    If mInfoCards IsNot Nothing Then
      For Each lInfoCard In mInfoCards
        lInfoCard.SetAPIInstance(aApi)
      Next lInfoCard
    End If
    If mAttributes IsNot Nothing Then
      For Each lAttributes In mAttributes
        lAttributes.SetAPIInstance(aApi)
      Next lAttributes
    End If
    If mAccessRights IsNot Nothing Then
      For Each lAccessRight In mAccessRights
        lAccessRight.SetAPIInstance(aApi)
      Next
    End If
    If mSamples IsNot Nothing Then
      For Each lSample In mSamples
        lSample.SetAPIInstance(aApi)
      Next
    End If
    If mRequests IsNot Nothing Then
      For Each lRequest In mRequests
        lRequest.SetAPIInstance(aApi)
      Next
    End If
    If mFormulation IsNot Nothing Then
      mFormulation.SetAPIInstance(aApi)
    End If
  End Sub

#Region "Declaration"

  ''' <summary>
  ''' Nothing in any of these fields means the matching property getter has not yet built its
  ''' wrapper, or that a reset has cleared it.
  ''' </summary>
  Private mInfoCards As IReadOnlyCollection(Of IInfoCard) = Nothing
  Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
  Private mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing
  Private mSamples As IReadOnlyCollection(Of ISample) = Nothing

  Private mFormulation As IFormulationMaterial = Nothing
  Private mRequests As IReadOnlyCollection(Of IRequest) = Nothing

#End Region 'Declaration

End Class

End Namespace
