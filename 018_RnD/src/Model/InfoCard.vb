' Wraps an InfoCardFullDTO held by the change-tracking base class and exposes its values as
' properties. Each setter writes to the DTO and raises a change notification only when the new
' value differs from the old one. The database entity is located lazily from the parent's primary
' ids plus the card's ID and node number, and it stays cached until Clearentitycache runs. Info
' fields, attributes and access rights are wrapped from the DTO on first read and then kept. Info
' fields missing from the DTO are fetched through a factory chosen by the concrete entity type.
' Translations are renamed between customization and entity property names in both directions.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Language
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Interfaces.Language
Imports RnD.Common.Interfaces.Model
Imports RnD.Common.Utilities
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.Interfaces

Namespace Model
''' <summary>
''' TInfoCardEntityType is the type looked up in the context and handed to the translation services,
''' TInfoCardAttributeType is the type passed to WrapperConverter.GetAttributes, and TInfoFieldType
''' is the type passed to GetInfoFields.
''' </summary>
Friend Class InfoCard(Of TInfoCardEntityType As {Class, Common.IEntity, IInfoCardEntity, IHasLanguageEntity}, TInfoCardAttributeType As {Class, Common.IEntity, IHasLanguageEntity}, TInfoFieldType As {Class, Common.IEntity, IInfoFieldEntity, IHasLanguageEntity})
  Inherits CustomizationObjectWithChangeTracking(Of InfoCardFullDTO, TInfoCardEntityType)
  Implements IInfoCard, ICustomizationObjectWithLifeCycle

  ''' <summary>
  ''' Property name passed to ValueChanged by the IsProtected setter, computed once for all
  ''' instances.
  ''' </summary>
  Private Shared ReadOnly mIsProtected_STR As String = NameOf(IsProtected)

  ''' <summary>
  ''' The parent is kept because Entity, ParentId, ParentVersion, StepStatus and InfoFields all
  ''' depend on it, and Entity requires a parent that implements IInternalCustomizationObject.
  ''' </summary>
  Public Sub New(ByVal aInfoCardFullDTO As InfoCardFullDTO, ByVal aApi As API.IAPI, ByVal aParentInstance As IStandardCustomizationObject)
    MyBase.New(aInfoCardFullDTO, aApi)

    mParentInstance = aParentInstance
  End Sub
  ''' <summary>
  ''' Dropping the cached entity makes the next Entity read query the context again.
  ''' </summary>
  Friend Overrides Sub Clearentitycache()
    mEntity = Nothing
  End Sub

  Friend Overrides ReadOnly Property Entity As TInfoCardEntityType
    Get
      ' The key is the parent's primary ids followed by this card's ID and node number; for a
      ' parent keyed (5) with card ID 12 and node 3, FindFast receives {5, 12, 3}. Both DTO values
      ' must be set, because reading .Value on an empty Nullable throws.
      If mEntity Is Nothing Then
        Dim lIds As New List(Of Object)
        lIds.AddRange(CType(mParentInstance, IInternalCustomizationObject).Entity.GetPrimaryIds())
        lIds.Add(MyBase.InternalDTO.ID.Value)
        lIds.Add(MyBase.InternalDTO.InfoCardNodeNumber.Value)
        mEntity = Context.Set(Of TInfoCardEntityType).FindFast(Context, lIds.ToArray)
      End If

      Return mEntity
    End Get
  End Property
  ''' <summary>
  ''' Each translation's localized property names are converted to entity names before
  ''' UpdateTranslations stores them against Entity; GetAllTranslations performs the reverse
  ''' conversion.
  ''' </summary>
  Friend Sub SaveTranslations(aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations

    For Each lTranslation As ITranslation In aTranslations
      AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
    Next

    Me.InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Me.Entity, aTranslations)
  End Sub
  ''' <summary>
  ''' Cached entity from the Entity getter; Nothing means it has not been looked up yet.
  ''' </summary>
  Dim mEntity As TInfoCardEntityType = Nothing

  ''' <summary>
  ''' The export title is the short description.
  ''' </summary>
  Public Function GetExportTitle() As String Implements IInfoCard.GetExportTitle

    Return Me.ShortDescription
  End Function

  Private mParentInstance As IStandardCustomizationObject

  ''' <summary>
  ''' Persistence is delegated to the API, which receives this whole card.
  ''' </summary>
  Friend Overrides Sub CommitChanges()
    Me.InstanceAPI.SaveInfoCard(Me)
  End Sub

  ''' <summary>
  ''' Only collections that are already built are touched; collections built later are wrapped with
  ''' Me.API at that time.
  ''' </summary>
  Protected Overrides Sub PropagateAPI(aApi As API.IAPI)
    If Me.mInfoFields IsNot Nothing Then
      For Each lInfoField As IInfoField In Me.mInfoFields
        lInfoField.SetAPIInstance(aApi)
      Next
    End If

    If Me.mAttributes IsNot Nothing Then
      For Each lAttribute As IAttribute In Me.mAttributes
        lAttribute.SetAPIInstance(aApi)
      Next
    End If

    If Me.mAccessRights IsNot Nothing Then
      For Each lAccessRight As IAccessRight In Me.mAccessRights
        lAccessRight.SetAPIInstance(aApi)
      Next
    End If
  End Sub

  ''' <summary>
  ''' One value serves both the info card ID and the root ID interface.
  ''' </summary>
  Public ReadOnly Property ID As Decimal? Implements IInfoCard.ID, Global.RnD.Model.BaseTypes.IRootId.ID
    Get
      Return MyBase.InternalDTO.ID
    End Get
  End Property

  Public ReadOnly Property ShortDescription As String Implements IInfoCard.ShortDescription
    Get
      Return MyBase.InternalDTO.ShortDescription
    End Get
  End Property


  Public ReadOnly Property NodeNumber As Decimal? Implements IInfoCard.NodeNumber
    Get
      Return MyBase.InternalDTO.InfoCardNodeNumber
    End Get
  End Property

  Public ReadOnly Property AllowModify As AllowModify Implements IInfoCard.AllowModify
    Get
      Return MyBase.InternalDTO.AllowModify
    End Get
  End Property

  Public ReadOnly Property IsActive As NullableBool Implements IInfoCard.IsActive
    Get
      Return MyBase.InternalDTO.Active
    End Get
  End Property  
  ''' <summary>
  ''' For a request, sample, specification, worksheet or scheduler event parent, the parent's own
  ''' DTO ID is returned instead of the card's stored ParentID. For example, a Sample parent with ID
  ''' 42 yields 42 whatever ParentID holds; any other parent, including Nothing, falls through to
  ''' the stored ParentID. Each check casts to the concrete class that matches the tested interface.
  ''' </summary>
  Public ReadOnly Property ParentId As Decimal? Implements IInfoCard.ParentId
    Get
      If TypeOf Me.ParentInstance Is IRequest Then
        Return (CType(Me.ParentInstance, Request).InternalDTO).ID
      End If

      If TypeOf Me.ParentInstance Is ISample Then
        Return (CType(Me.ParentInstance, Sample).InternalDTO).ID
      End If
      If TypeOf Me.ParentInstance Is ISpecification Then
        Return (CType(Me.ParentInstance, Specification).InternalDTO).ID
      End If
      If TypeOf Me.ParentInstance Is IWorksheet Then
        Return (CType(Me.ParentInstance, Worksheet).InternalDTO).ID
      End If
      If TypeOf Me.ParentInstance Is ISchedulerEvent Then
        Return (CType(Me.ParentInstance, SchedulerEvent).InternalDTO).ID
      End If

      Return MyBase.InternalDTO.ParentID
    End Get
  End Property

  ''' <summary>
  ''' Only a specification parent supplies a version; every other parent gives 0 rather than
  ''' Nothing, so callers can read .Value without checking.
  ''' </summary>
  Public ReadOnly Property ParentVersion As Decimal?  Implements Global.RnD.Model.IInfoCard.ParentVersion
    Get
      If TypeOf Me.ParentInstance Is ISpecification Then
        Return CType(CType(Me.ParentInstance, Specification).InternalDTO, BusinessLayer.Interfaces.Belmebex.Model.SpecificationHeaderDTO).Version
      End If

      Return 0
    End Get
  End Property

  Public ReadOnly Property InfoProfileVersion As Decimal? Implements Global.RnD.Model.IInfoCard.InfoProfileVersion
    Get
      Return MyBase.InternalDTO.InfoProfileVersion
    End Get
  End Property
  Public ReadOnly Property Status As Decimal? Implements IInfoCard.Status
    Get
      Return MyBase.InternalDTO.Status
    End Get
  End Property
  Public ReadOnly Property AccessRight As Common.Enums.AccessRight Implements IInfoCard.AccessRight
    Get
      Return MyBase.InternalDTO.AccessRight
    End Get
  End Property

  Public ReadOnly Property ParentInstance As IStandardCustomizationObject Implements IInfoCard.ParentInstance
    Get
      Return mParentInstance
    End Get
  End Property

  Public ReadOnly Property LifeCycle As Decimal? Implements IInfoCard.LifeCycle
    Get
      Return MyBase.InternalDTO.LifeCycle
    End Get
  End Property

  Public ReadOnly Property LifeCycleVersion As Decimal? Implements IInfoCard.LifeCycleVersion
    Get
      Return MyBase.InternalDTO.LifeCycleVersion
    End Get
  End Property

  Public Property Description As String Implements IInfoCard.Description
    Get
      Return MyBase.InternalDTO.Description
    End Get
    Set(value As String)
      ' String.Compare treats two Nothing values as equal and Nothing as less than any string, so
      ' assigning Nothing to an already empty value raises no notification.
      If String.Compare(value, Me.Description) <> 0 Then
        MyBase.InternalDTO.Description = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property
  Public Property DisplayTitle As String Implements IInfoCard.DisplayTitle
    Get
      Return MyBase.InternalDTO.DisplayTitle
    End Get
    Set(value As String)
      If String.Compare(value, Me.DisplayTitle) <> 0 Then
        MyBase.InternalDTO.DisplayTitle = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property WindowSizeX As Decimal Implements IInfoCard.WindowSizeX
    Get
      Return MyBase.InternalDTO.WindowSizeX
    End Get
    Set(value As Decimal)
      ' Decimal comparison ignores trailing zeros, so 1.0 and 1.00 count as unchanged.
      If value.CompareTo(Me.WindowSizeX) <> 0 Then
        MyBase.InternalDTO.WindowSizeX = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property WindowSizeY As Decimal Implements IInfoCard.WindowSizeY
    Get
      Return MyBase.InternalDTO.WindowSizeY
    End Get
    Set(value As Decimal)
      If value.CompareTo(Me.WindowSizeY) <> 0 Then
        MyBase.InternalDTO.WindowSizeY = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property ExecutionStartDate As DateTimeOffset? Implements IInfoCard.ExecutionStartDate
    Get
      Return MyBase.InternalDTO.ExecutionStartDate
    End Get
    Set(value As DateTimeOffset?)
      ' Object.Equals compares the boxed nullables, so two Nothing values or two equal offsets
      ' count as unchanged.
      If Not Object.Equals(value, Me.ExecutionStartDate) Then
        MyBase.InternalDTO.ExecutionStartDate = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property ExecutionEndDate As DateTimeOffset? Implements IInfoCard.ExecutionEndDate
    Get
      Return MyBase.InternalDTO.ExecutionEndDate
    End Get
    Set(value As DateTimeOffset?)
      If Not Object.Equals(value, Me.ExecutionEndDate) Then
        MyBase.InternalDTO.ExecutionEndDate = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  ''' <summary>
  ''' The stored step status is returned only when the parent is a workflow; in every other case the
  ''' result is 0.
  ''' </summary>
  Public ReadOnly Property StepStatus As Decimal? Implements IInfoCard.StepStatus
    Get
      If TypeOf Me.ParentInstance Is IWorkflow Then
        Return MyBase.InternalDTO.StepStatus
      End If

      Return 0
    End Get
  End Property

  Public Property IsProtected As ThreeState Implements IInfoCard.IsProtected
    Get
      Return MyBase.InternalDTO.IsProtected
    End Get
    Set(value As ThreeState)
      ' This is the only setter that reports through ValueChanged, with the cached property name,
      ' before the general change notification.
      If Not value.IsEqualTo(Me.IsProtected) Then
        MyBase.InternalDTO.IsProtected = value
        ValueChanged(mIsProtected_STR, value)
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property IsHidden As ThreeState Implements IInfoCard.IsHidden
    Get
      Return MyBase.InternalDTO.IsHidden
    End Get

    Set(value As ThreeState)
      If Not value.IsEqualTo(Me.IsHidden) Then
        MyBase.InternalDTO.IsHidden = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property IsManuallyAdded As NullableBool Implements IInfoCard.IsManuallyAdded
    Get
      Return MyBase.InternalDTO.IsManuallyAdded
    End Get
    Set(value As NullableBool)
      If Not value.IsEqualTo(Me.IsManuallyAdded) Then
        MyBase.InternalDTO.IsManuallyAdded = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property

  Public Property InfoCardClass As String Implements IInfoCard.InfoCardClass
    Get
      Return MyBase.InternalDTO.InfoCardClass
    End Get
    Set(value As String)
      If String.Compare(value, Me.InfoCardClass) <> 0 Then
        MyBase.InternalDTO.InfoCardClass = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property
  Public Property LogHistory As NullableBool Implements IInfoCard.LogHistory
    Get
      Return MyBase.InternalDTO.LogHistory
    End Get
    Set(value As NullableBool)
      If Not value.IsEqualTo(Me.LogHistory) Then
        MyBase.InternalDTO.LogHistory = value
        Me.NotifyPropertyChanged()
      End If
    End Set
  End Property
  ''' <summary>
  ''' The wrappers are built once from the DTO's list and cached; after that, PropagateAPI is the
  ''' only code here that touches them.
  ''' </summary>
  Public ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IInfoCard.AccessRights
    Get
      If Me.mAccessRights Is Nothing Then
        Me.mAccessRights = Utilities.WrapperConverter.GetAccessRights(Me.InternalDTO.AccessRights, Me.API, Me)
      End If

      Return Me.mAccessRights
    End Get
  End Property

  Public ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IInfoCard.Attributes
    Get
      If Me.mAttributes Is Nothing Then
        Me.mAttributes = Utilities.WrapperConverter.GetAttributes(Of TInfoCardAttributeType)(Me.InternalDTO.Attributes, Me.API, Me)
      End If

      Return Me.mAttributes
    End Get
  End Property
  ''' <summary>
  ''' A field that is Nothing marks a collection that has not been wrapped yet; the getters and
  ''' PropagateAPI test for this.
  ''' </summary>
  Dim mInfoFields As IReadOnlyCollection(Of IInfoField) = Nothing
  Dim mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
  Dim mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing
  Public ReadOnly Property InfoFields As IReadOnlyCollection(Of IInfoField) Implements IInfoCard.InfoFields
    Get
      If Me.mInfoFields Is Nothing Then

        ' A null or empty DTO list triggers a fetch. The factory depends on the entity type:
        ' workflow cards pass no card ID, and specification cards pass ParentVersion in its place.
        ' If no type matches, lInfoFields stays Nothing and the DTO's own list is wrapped
        ' unchanged.
        If Me.InternalDTO.InfoFields Is Nothing OrElse Not Me.InternalDTO.InfoFields.Any Then

          Dim lInfoFields As List(Of InfoFieldFullDTO) = Nothing

          If TypeOf Me.Entity Is RndvScIc Then
            lInfoFields = Me.InstanceAPI.BusinessObjectFactory.SampleInfoField.GetLazy(Me.ParentId.Value, Me.ID.Value, Me.NodeNumber.Value, False).ToList

          ElseIf TypeOf Me.Entity Is RndvRqIc Then
            lInfoFields = Me.InstanceAPI.BusinessObjectFactory.RequestInfoField.GetLazy(Me.ParentId.Value, Me.ID.Value, Me.NodeNumber.Value, False).ToList

          ElseIf TypeOf Me.Entity Is RndvWfIc Then
            lInfoFields = Me.InstanceAPI.BusinessObjectFactory.WorkflowInfoField.GetLazy(Me.ParentId.Value, Me.NodeNumber.Value, False).ToList

          ElseIf TypeOf Me.Entity Is RndvSpIc Then
            lInfoFields = Me.InstanceAPI.BusinessObjectFactory.Belmebex.SpecificationInfoField.GetLazy(Me.ParentId.Value, Me.ParentVersion.Value, Me.NodeNumber.Value, False).ToList

          ElseIf TypeOf Me.Entity Is RndvSchEvIc Then
            lInfoFields = Me.InstanceAPI.BusinessObjectFactory.SchedulerEventInfoField.GetLazy(Me.ParentId.Value, Me.ID.Value, Me.NodeNumber.Value, False).ToList
          End If

          If lInfoFields IsNot Nothing Then

            ' The current and initial DTOs receive the same list instance.
            Me.InternalDTO.InfoFields = lInfoFields
            Me.InitialInternalDTO.InfoFields = lInfoFields

            ' The card the parent returns for this ID and node number gets the list, and its
            ' initial snapshot gets a deep copy so later edits can be detected against it. If that
            ' lookup returns this same instance, the deep copy replaces the shared list assigned
            ' just above.
            With CType(CType(Me.ParentInstance, IHasInfoCards).GetInfoCard(Me.ID, Me.NodeNumber), InfoCard(Of TInfoCardEntityType, TInfoCardAttributeType, TInfoFieldType))
              .InternalDTO.InfoFields = lInfoFields
              .InitialInternalDTO.InfoFields = Me.GetDeepCopy(lInfoFields)
            End With
          End If
        End If


        ' The wrapping uses TInfoFieldType and this card as owner, whether the list came from the
        ' DTO or was just fetched.
        Me.mInfoFields = Utilities.WrapperConverter.GetInfoFields(Of TInfoFieldType)(Me.InternalDTO.InfoFields, Me.API, Me)
      End If

      Return Me.mInfoFields
    End Get
  End Property

  ''' <summary>
  ''' Defaults to True for every new card.
  ''' </summary>
  Public Property DataLayerSyncronizationEnabled As Boolean = True Implements IInfoCard.DataLayerSyncronizationEnabled

#Region "IHasLanguage Implementation"

  ''' <summary>
  ''' Delegates directly to the base implementation.
  ''' </summary>
  Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance

    Return MyBase.GetTranslationInstance(aLanguageId)
  End Function

  ''' <summary>
  ''' Translations are read for the current Entity, so the entity lookup must succeed. Their
  ''' property names are then converted back to customization names.
  ''' </summary>
  Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
    Dim lTranslations = Me.InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Me.Entity)

    For Each lTranslation In lTranslations
      AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
    Next

    Return lTranslations
  End Function
#End Region
End Class
End Namespace
