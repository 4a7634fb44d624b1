' Wraps a parameter-group DTO as an editable model object whose properties carry Index attributes
' numbered 0 to 41. Getters read straight from InternalDTO. Setters write to it and call
' NotifyPropertyChanged only when the value actually changes. The attribute, access-right and
' parameter child lists load lazily: the DTO's own list is used when it has items, otherwise it is
' fetched through InstanceAPI.BusinessObjectFactory, written back to the DTO, handed to
' UpdateCopy, and then wrapped and cached. Saving, translation handling and API propagation pass
' through the base class hooks that this class overrides or implements.
Imports RndApi = RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Common
Imports RnD.Model.EF

Namespace Model
  ''' <summary>
  ''' The sample, group and node keys must all be set before any child collection is read, because
  ''' every collection getter calls .Value on them, and a null key throws InvalidOperationException.
  ''' </summary>
  Public Class ParameterGroup : Inherits CustomizationObjectWithValues(Of ParameterGroupFullDTO, RndvScPg) : Implements IParameterGroup
    ''' <summary>
    ''' Both arguments go to the base constructor, so every property below works on the base's
    ''' InternalDTO and not on a field of this class.
    ''' </summary>
    Public Sub New(aParameterGroupFullDTO As ParameterGroupFullDTO, aApi As RndApi.IAPI)
      MyBase.New(aParameterGroupFullDTO, aApi)
    End Sub

#Region "[Properties]"
    ''' <summary>
    ''' Index numbers run from 0 to 41 with no gaps. A new property should take the next free number
    ''' so the ordering stays consistent. NameOf keeps the registered name in step with a rename.
    ''' </summary>
    <Index(0, NameOf(Model.ParameterGroup.Sample), shortDescription:="Sample_Short_Desc")>
    Public Overloads ReadOnly Property Sample As Decimal? Implements IParameterGroup.Sample
      Get
        ' The value is nullable, but Attributes, AccessRights and Parameters all call
        ' Sample.Value, so a null here surfaces as an exception in those getters.
        Return InternalDTO.SampleId
      End Get
    End Property

    <Index(1, NameOf(Model.ParameterGroup.ParameterGroup), shortDescription:="Parameter_Group_Short_Desc")>
    Public Overloads ReadOnly Property ParameterGroup As Decimal? Implements IParameterGroup.ParameterGroup
      Get
        Return InternalDTO.ParameterGroup
      End Get
    End Property

    <Index(2, NameOf(Model.ParameterGroup.ParameterGroupNode), shortDescription:="Parameter_Group_Node_Short_Desc")>
    Public Overloads ReadOnly Property ParameterGroupNode As Decimal? Implements IParameterGroup.ParameterGroupNode
      Get
        Return InternalDTO.ParameterGroupNode
      End Get
    End Property

    ''' <summary>
    ''' This Overloads property hides the base member named Context, which is why the collection
    ''' getters must write MyBase.Context to reach the tracked entity sets.
    ''' </summary>
    <Index(3, NameOf(Model.ParameterGroup.Context), shortDescription:="Context_Short_Desc")>
    Public Overloads ReadOnly Property Context As Decimal Implements IParameterGroup.Context
      Get
        Return InternalDTO.Context
      End Get
    End Property

    <Index(4, NameOf(Model.ParameterGroup.ContextKey1), shortDescription:="Context_Key1_Short_Desc")>
    Public Overloads ReadOnly Property ContextKey1 As String Implements IParameterGroup.ContextKey1
      Get
        Return InternalDTO.CONTEXT_KEY1
      End Get
    End Property

    <Index(5, NameOf(Model.ParameterGroup.ContextKey2), shortDescription:="Context_Key2_Short_Desc")>
    Public Overloads ReadOnly Property ContextKey2 As String Implements IParameterGroup.ContextKey2
      Get
        Return InternalDTO.CONTEXT_KEY2
      End Get
    End Property

    <Index(6, NameOf(Model.ParameterGroup.ContextKey3), shortDescription:="Context_Key3_Short_Desc")>
    Public Overloads ReadOnly Property ContextKey3 As String Implements IParameterGroup.ContextKey3
      Get
        Return InternalDTO.CONTEXT_KEY3
      End Get
    End Property

    <Index(7, NameOf(Model.ParameterGroup.ContextKey4), shortDescription:="Context_Key4_Short_Desc")>
    Public Overloads ReadOnly Property ContextKey4 As String Implements IParameterGroup.ContextKey4
      Get
        Return InternalDTO.CONTEXT_KEY4
      End Get
    End Property

    <Index(8, NameOf(Model.ParameterGroup.ContextKey5), shortDescription:="Context_Key5_Short_Desc")>
    Public Overloads ReadOnly Property ContextKey5 As String Implements IParameterGroup.ContextKey5
      Get
        Return InternalDTO.CONTEXT_KEY5
      End Get
    End Property

    <Index(9, NameOf(Model.ParameterGroup.LifeCycle), shortDescription:="Life_Cycle_Short_Desc")>
    Public Overloads ReadOnly Property LifeCycle As Decimal? Implements IParameterGroup.LifeCycle
      Get
        Return InternalDTO.LifeCycle
      End Get
    End Property

    <Index(10, NameOf(Model.ParameterGroup.LifeCycleVersion), shortDescription:="Life_Cycle_Version_Short_Desc")>
    Public Overloads ReadOnly Property LifeCycleVersion As Decimal? Implements IParameterGroup.LifeCycleVersion
      Get
        Return InternalDTO.LifeCycleVersion
      End Get
    End Property

    <Index(11, NameOf(Model.ParameterGroup.ExecutorUserName), shortDescription:="Executor_Username_Short_Desc")>
    Public Overloads ReadOnly Property ExecutorUserName As String Implements IParameterGroup.ExecutorUserName
      Get
        Return InternalDTO.ExecutorUsername
      End Get
    End Property

    <Index(12, NameOf(Model.ParameterGroup.PlannedExecutorUserName), shortDescription:="Planned_Executor_Username_Short_Desc")>
    Public Overloads ReadOnly Property PlannedExecutorUserName As String Implements IParameterGroup.PlannedExecutorUserName
      Get
        Return InternalDTO.PlannedExecutorUsername
      End Get
    End Property

    <Index(13, NameOf(Model.ParameterGroup.AssignedByUserName), shortDescription:="Assigned_By_Username_Short_Desc")>
    Public Overloads ReadOnly Property AssignedByUserName As String Implements IParameterGroup.AssignedByUserName
      Get
        Return InternalDTO.AssignedByUsername
      End Get
    End Property

    <Index(14, NameOf(Model.ParameterGroup.Reanalysis), shortDescription:="Reanalysis_Short_Desc")>
    Public Overloads ReadOnly Property Reanalysis As Decimal? Implements IParameterGroup.Reanalysis
      Get
        Return InternalDTO.Reanalysis
      End Get
    End Property

    <Index(15, NameOf(Model.ParameterGroup.Status), shortDescription:="Status_Short_Desc")>
    Public Overloads ReadOnly Property Status As Decimal? Implements IParameterGroup.Status
      Get
        Return InternalDTO.Status
      End Get
    End Property

    <Index(16, NameOf(Model.ParameterGroup.AccessRight), shortDescription:="Access_Rights_Short_Desc")>
    Public Overloads ReadOnly Property AccessRight As Enums.AccessRight Implements IParameterGroup.AccessRight
      Get
        Return InternalDTO.AccessRight
      End Get
    End Property

    ''' <summary>
    ''' ShortDescription is the only property marked mandatory. It also serves as the export title
    ''' in GetExportTitle.
    ''' </summary>
    <Index(17, NameOf(Model.ParameterGroup.ShortDescription), shortDescription:="Short_Description_Short_Desc", mandatory:=True)>
    Public Overloads Property ShortDescription As String Implements IParameterGroup.ShortDescription
      Get
        Return InternalDTO.ShortDescription
      End Get
      Set(value As String)
        ' VB string <> treats Nothing and "" as equal. Setting "" over a Nothing description
        ' therefore neither writes nor raises a notification. The same holds for every String
        ' setter in this class.
        If value <> ShortDescription Then
          InternalDTO.ShortDescription = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(18, NameOf(Model.ParameterGroup.Description), shortDescription:="Description_Short_Desc")>
    Public Overloads Property Description As String Implements IParameterGroup.Description
      Get
        Return InternalDTO.Description
      End Get
      Set(value As String)
        If value <> Description Then
          InternalDTO.Description = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(19, NameOf(Model.ParameterGroup.ValueF), shortDescription:="Value_F_Short_Desc")>
    Public Overloads ReadOnly Property ValueF As Double? Implements IParameterGroup.ValueF
      Get
        Return InternalDTO.ValueF
      End Get
    End Property

    <Index(20, NameOf(Model.ParameterGroup.ValueS), shortDescription:="Value_S_Short_Desc")>
    Public Overloads ReadOnly Property ValueS As String Implements IParameterGroup.ValueS
      Get
        Return InternalDTO.ValueS
      End Get
    End Property

    <Index(21, NameOf(Model.ParameterGroup.ParameterProfileVersion), shortDescription:="Parameter_Profile_Version_Short_Desc")>
    Public Overloads Property ParameterProfileVersion As Decimal? Implements IParameterGroup.ParameterProfileVersion
      Get
        Return InternalDTO.ParameterProfileVersion
      End Get
      Set(value As Decimal?)
        ' The change test uses the IsEqualTo extension rather than <>, so nullable comparisons
        ' follow that extension's rules instead of VB's three-valued Nothing logic.
        If Not value.IsEqualTo(ParameterProfileVersion) Then
          InternalDTO.ParameterProfileVersion = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(22, NameOf(Model.ParameterGroup.ExecutionStartDate), shortDescription:="Execution_Start_Date_Short_Desc")>
    Public Overloads Property ExecutionStartDate As DateTimeOffset? Implements IParameterGroup.ExecutionStartDate
      Get
        Return InternalDTO.ExecutionStartDate
      End Get
      Set(value As DateTimeOffset?)
        ' Object.Equals on two Nothing values returns True, so clearing an already empty date is a
        ' no-op. DateTimeOffset equality compares UTC instants, so 10:00+02:00 and 08:00+00:00
        ' count as equal, and the new offset is not stored.
        If Not Object.Equals(value, ExecutionStartDate) Then
          InternalDTO.ExecutionStartDate = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(23, NameOf(Model.ParameterGroup.ExecutionEndDate), shortDescription:="Execution_End_Date_Short_Desc")>
    Public Overloads Property ExecutionEndDate As DateTimeOffset? Implements IParameterGroup.ExecutionEndDate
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

    <Index(24, NameOf(Model.ParameterGroup.Executor), shortDescription:="Executor_Short_Desc")>
    Public Overloads Property Executor As Decimal? Implements IParameterGroup.Executor
      Get
        Return InternalDTO.Executor
      End Get
      Set(value As Decimal?)
        If Not value.IsEqualTo(Executor) Then
          InternalDTO.Executor = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(25, NameOf(Model.ParameterGroup.PlannedExecutor), shortDescription:="Planned_Executor_Short_Desc")>
    Public Overloads Property PlannedExecutor As Decimal? Implements IParameterGroup.PlannedExecutor
      Get
        Return InternalDTO.PlannedExecutor
      End Get
      Set(value As Decimal?)
        If Not value.IsEqualTo(PlannedExecutor) Then
          InternalDTO.PlannedExecutor = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(26, NameOf(Model.ParameterGroup.ManuallyEntered), shortDescription:="Manually_Entered_Short_Desc")>
    Public Overloads Property ManuallyEntered As Enums.NullableBool Implements IParameterGroup.ManuallyEntered
      Get
        Return InternalDTO.ManuallyEntered
      End Get
      Set(value As Enums.NullableBool)
        If Not value.IsEqualTo(ManuallyEntered) Then
          InternalDTO.ManuallyEntered = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(27, NameOf(Model.ParameterGroup.AssignDate), shortDescription:="Assign_Date_Short_Desc")>
    Public Overloads Property AssignDate As DateTimeOffset? Implements IParameterGroup.AssignDate
      Get
        Return InternalDTO.AssignDate
      End Get
      Set(value As DateTimeOffset?)
        If Not Object.Equals(value, AssignDate) Then
          InternalDTO.AssignDate = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(28, NameOf(Model.ParameterGroup.AssignedBy), shortDescription:="Assigned_By_Short_Desc")>
    Public Overloads Property AssignedBy As Decimal? Implements IParameterGroup.AssignedBy
      Get
        Return InternalDTO.AssignedBy
      End Get
      Set(value As Decimal?)
        If Not value.IsEqualTo(AssignedBy) Then
          InternalDTO.AssignedBy = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(29, NameOf(Model.ParameterGroup.ManuallyAdded), shortDescription:="Manually_Added_Short_Desc")>
    Public Overloads Property ManuallyAdded As Enums.NullableBool Implements IParameterGroup.ManuallyAdded
      Get
        Return InternalDTO.ManuallyAdded
      End Get
      Set(value As Enums.NullableBool)
        If Not value.IsEqualTo(ManuallyAdded) Then
          InternalDTO.ManuallyAdded = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(30, NameOf(Model.ParameterGroup.Format), shortDescription:="Format_Short_Desc")>
    Public Overloads Property Format As String Implements IParameterGroup.Format
      Get
        Return InternalDTO.Format
      End Get
      Set(value As String)
        If value <> Format Then
          InternalDTO.Format = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(31, NameOf(Model.ParameterGroup.Unit), shortDescription:="Unit_Short_Desc")>
    Public Overloads Property Unit As String Implements IParameterGroup.Unit
      Get
        Return InternalDTO.Unit
      End Get
      Set(value As String)
        If value <> Unit Then
          InternalDTO.Unit = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(32, NameOf(Model.ParameterGroup.ConfirmAssign), shortDescription:="Confirm_Assign_Short_Desc")>
    Public Overloads Property ConfirmAssign As Enums.NullableBool Implements IParameterGroup.ConfirmAssign
      Get
        Return InternalDTO.ConfirmAssign
      End Get
      Set(value As Enums.NullableBool)
        If Not value.IsEqualTo(ConfirmAssign) Then
          InternalDTO.ConfirmAssign = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(33, NameOf(Model.ParameterGroup.AllowAnyParameter), shortDescription:="Allow_Any_Parameter_Short_Desc")>
    Public Overloads Property AllowAnyParameter As Enums.NullableBool Implements IParameterGroup.AllowAnyParameter
      Get
        Return InternalDTO.AllowAnyParameter
      End Get
      Set(value As Enums.NullableBool)
        If Not value.IsEqualTo(AllowAnyParameter) Then
          InternalDTO.AllowAnyParameter = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(34, NameOf(Model.ParameterGroup.NeverCreateMethods), shortDescription:="Never_Create_Methods_Short_Desc")>
    Public Overloads Property NeverCreateMethods As Enums.NullableBool Implements IParameterGroup.NeverCreateMethods
      Get
        Return InternalDTO.NeverCreateMethods
      End Get
      Set(value As Enums.NullableBool)
        If Not value.IsEqualTo(NeverCreateMethods) Then
          InternalDTO.NeverCreateMethods = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(35, NameOf(Model.ParameterGroup.Delay), shortDescription:="Delay_Short_Desc")>
    Public Overloads Property Delay As Decimal Implements IParameterGroup.Delay
      Get
        Return InternalDTO.Delay
      End Get
      Set(value As Decimal)
        ' Decimal.CompareTo compares numerically. Assigning 1.00 over a stored 1.0 gives 0, so
        ' neither the value nor its scale is written and no notification fires.
        If value.CompareTo(InternalDTO.Delay) <> 0 Then
          InternalDTO.Delay = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(36, NameOf(Model.ParameterGroup.DelayUnit), shortDescription:="Delay_Unit_Short_Desc")>
    Public Overloads Property DelayUnit As Enums.DelayUnit Implements IParameterGroup.DelayUnit
      Get
        ' The DTO member is plural (DelayUnits) while the property is singular. Any mapping by
        ' name must account for this.
        Return InternalDTO.DelayUnits
      End Get
      Set(value As Enums.DelayUnit)
        If Not value.IsEqualTo(DelayUnit) Then
          InternalDTO.DelayUnits = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(37, NameOf(Model.ParameterGroup.LastComment), shortDescription:="Last_Comment_Short_Desc")>
    Public Overloads Property LastComment As String Implements IParameterGroup.LastComment
      Get
        Return InternalDTO.LastComment
      End Get
      Set(value As String)
        If value <> LastComment Then
          InternalDTO.LastComment = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(38, NameOf(Model.ParameterGroup.ParameterGroupClass), shortDescription:="Parameter_Group_Class_Short_Desc")>
    Public Overloads Property ParameterGroupClass As String Implements IParameterGroup.ParameterGroupClass
      Get
        Return InternalDTO.ParameterGroupClass
      End Get
      Set(value As String)
        If value <> ParameterGroupClass Then
          InternalDTO.ParameterGroupClass = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    <Index(39, NameOf(Model.ParameterGroup.LogHistory), shortDescription:="Log_History_Short_Desc")>
    Public Overloads Property LogHistory As Enums.NullableBool Implements IParameterGroup.LogHistory
      Get
        Return InternalDTO.LogHistory
      End Get
      Set(value As Enums.NullableBool)
        If Not value.IsEqualTo(LogHistory) Then
          InternalDTO.LogHistory = value
          NotifyPropertyChanged()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this property is registered as the literal "Active" rather than
    ''' through NameOf, because that is the DTO member name and not the property name.
    ''' </summary>
    <Index(40, "Active", shortDescription:="Active_Short_Desc")>
    Public ReadOnly Property IsActive As Enums.NullableBool Implements IParameterGroup.IsActive
      Get
        Return InternalDTO.Active
      End Get
    End Property

    <Index(41, NameOf(Model.ParameterGroup.AllowModify), shortDescription:="Allow_Modify_Short_Desc")>
    Public ReadOnly Property AllowModify As Enums.AllowModify Implements IParameterGroup.AllowModify
      Get
        ' AllowModify comes from the DTO's StatusAllowModify member, so it is read-only here and
        ' cannot be changed through this object.
        Return InternalDTO.StatusAllowModify
      End Get
    End Property

    ''' <summary>
    ''' A Nothing value in these caches means the wrapper list has not been built yet. The getters
    ''' build it on first access, and the Reset methods set it back to Nothing.
    ''' </summary>
    Private mAttributes As IReadOnlyCollection(Of IAttribute) = Nothing
    Private mAccessRights As IReadOnlyCollection(Of IAccessRight) = Nothing
    Private mParameters As IReadOnlyCollection(Of IParameter) = Nothing

    <Collection(GetType(Attribute))>
    Public Overloads ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute) Implements IParameterGroup.Attributes
      Get
        ' The cache counts as stale when the number of tracked attribute rows in the context's
        ' Local view for this sample, group and node differs from the cached count. For example,
        ' with 3 cached and a fourth row added to the context, Local gives 4, so the cache is
        ' reset and rebuilt. A change that keeps the count the same does not trigger a rebuild.
        If mAttributes IsNot Nothing AndAlso MyBase.Context.RndvScPgAu.Local.Where(Function(x) x.SC = Sample.Value AndAlso x.PG = ParameterGroup.Value AndAlso x.PGNODE = ParameterGroupNode.Value).Count <> mAttributes.Count Then
          ResetAttributeCache()
        End If
        If mAttributes Is Nothing Then
          ' The factory is queried only when the DTO has no attribute list or an empty one. A list
          ' already carried by the DTO, for example from the constructor, is wrapped as-is without
          ' a round trip.
          If InternalDTO.Attributes Is Nothing OrElse Not InternalDTO.Attributes.Any Then
            InternalDTO.Attributes = InstanceAPI.BusinessObjectFactory.SampleParameterGroupAttributes.GetAll(InternalDTO.SampleId.Value, InternalDTO.ParameterGroup.Value, InternalDTO.ParameterGroupNode.Value)
            ' The freshly loaded list is already on InternalDTO when UpdateCopy receives it, so
            ' the base's copy of the DTO includes the children too.
            UpdateCopy(InternalDTO)
          End If
          ' The group itself is passed as the third argument, so each attribute wrapper is built
          ' with a reference to this instance.
          mAttributes = Utilities.WrapperConverter.GetAttributes(Of RndvScPgAu)(InternalDTO.Attributes, Me.API, Me)
        End If
        Return mAttributes
      End Get
    End Property

    <Collection(GetType(AccessRight))>
    Public Overloads ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight) Implements IParameterGroup.AccessRights
      Get
        ' Access rights have no staleness check and no reset method, so once built this list stays
        ' cached for the lifetime of the object.
        If mAccessRights Is Nothing Then
          If InternalDTO.AccessRights Is Nothing OrElse Not InternalDTO.AccessRights.Any Then
            ' ToList materialises the header query right away, so later changes to the source do
            ' not alter what the DTO holds.
            InternalDTO.AccessRights = InstanceAPI.BusinessObjectFactory.SampleParameterGroupAccessRights.GetHeaders(InternalDTO.SampleId.Value, InternalDTO.ParameterGroup.Value, InternalDTO.ParameterGroupNode.Value).ToList
            UpdateCopy(InternalDTO)
          End If
          mAccessRights = Utilities.WrapperConverter.GetAccessRights(InternalDTO.AccessRights, Me.API, Me)
        End If
        Return mAccessRights
      End Get
    End Property

    <Collection(GetType(Parameter))>
    Public Overloads ReadOnly Property Parameters As IReadOnlyCollection(Of IParameter) Implements IParameterGroup.Parameters
      Get
        ' Same count-based staleness rule as Attributes, here against the tracked parameter rows.
        ' For example, after a parameter row is removed from tracking, Local gives one fewer than
        ' the cached count, which forces a reload.
        If mParameters IsNot Nothing AndAlso MyBase.Context.RndvScPa.Local.Where(Function(x) x.SC = Sample.Value AndAlso x.PG = ParameterGroup.Value AndAlso x.PGNODE = ParameterGroupNode.Value).Count <> mParameters.Count Then
          ResetParametersCache()
        End If
        If mParameters Is Nothing Then
          If InternalDTO.Parameters Is Nothing OrElse Not InternalDTO.Parameters.Any Then
            ' The nullable keys are passed straight through, unlike the other loaders that call
            ' .Value. Cast throws InvalidCastException during enumeration if any header is not a
            ' ParameterFullDTO.
            InternalDTO.Parameters = InstanceAPI.BusinessObjectFactory.SampleParameters.GetHeaders(InternalDTO.SampleId, InternalDTO.ParameterGroup, InternalDTO.ParameterGroupNode).Cast(Of ParameterFullDTO)()
            UpdateCopy(InternalDTO)
          End If
          ' Parameter wrappers are built without this group as a third argument, unlike attributes
          ' and access rights.
          mParameters = Utilities.WrapperConverter.GetParameters(InternalDTO.Parameters, Me.API)
        End If
        ' Each call returns a new List containing only parameters whose sample, group and node
        ' match this group's keys. Callers therefore get a snapshot, and adding to it does not
        ' change the cache. A parameter with a null key throws here.
        Return mParameters.Where(Function(x) x.Sample.Value = Sample.Value AndAlso x.ParameterGroup.Value = ParameterGroup.Value AndAlso x.ParameterGroupNode.Value = ParameterGroupNode.Value).ToList
      End Get
    End Property
#End Region

#Region "[Methods]"
    ''' <summary>
    ''' Translations are fetched for the underlying entity. Their property names are then mapped in
    ''' place from entity names to this class's customization names before being returned.
    ''' </summary>
    Friend Function GetAllTranslations() As IEnumerable(Of Common.Interfaces.ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
      Dim localizations As List(Of TranslationDTO) = InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Entity)
      For Each translation As TranslationDTO In localizations
        AdaptToCustomizationPropertyNames(translation.LocalizedProperties)
      Next
      Return localizations
    End Function

    ''' <summary>
    ''' Only delegates to the base. It exists so the base behaviour can satisfy the
    ''' ICustomizationObjectWithTranslations member.
    ''' </summary>
    Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As Common.Interfaces.ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
      Return MyBase.GetTranslationInstance(aLanguageId)
    End Function

    ''' <summary>
    ''' Reverses the name mapping of GetAllTranslations before saving. This mutates the
    ''' LocalizedProperties of the caller's translation objects, so they hold entity names after the
    ''' call.
    ''' </summary>
    Friend Sub SaveTranslations(aTranslations As List(Of Common.Interfaces.ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
      For Each translation As Common.Interfaces.ITranslation In aTranslations
        AdaptToEntityPropertyNames(translation.LocalizedProperties)
      Next
      InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Entity, aTranslations)
    End Sub

    ''' <summary>
    ''' Uses ShortDescription as the title. If it is empty, the export title is empty too.
    ''' </summary>
    Function GetExportTitle() As String Implements Global.RnD.Model.BaseTypes.ICustomizationExportableObject.GetExportTitle
      Return Me.ShortDescription
    End Function

    ''' <summary>
    ''' The save is delegated to the API, which receives the whole wrapper, so the current DTO state
    ''' including any loaded children is what gets persisted.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
      InstanceAPI.SaveParameterGroup(Me)
    End Sub

    ''' <summary>
    ''' Clears the DTO list as well as the wrapper cache. Otherwise the next getter call would
    ''' rewrap the stale DTO list instead of fetching a fresh one from the factory.
    ''' </summary>
    Private Sub ResetAttributeCache()
      mAttributes = Nothing
      InternalDTO.Attributes = Nothing
    End Sub

    ''' <summary>
    ''' Public through the interface, so code that adds or removes parameters elsewhere can force
    ''' the next Parameters read to fetch a fresh list from the factory.
    ''' </summary>
    Public Sub ResetParametersCache() Implements Global.RnD.Model.IParameterGroup.ResetParametersCache
      mParameters = Nothing
      InternalDTO.Parameters = Nothing
    End Sub

    ''' <summary>
    ''' Only child collections that have already been built receive the new API instance.
    ''' Collections built later get Me.API when they are wrapped, so no child keeps an outdated API
    ''' either way.
    ''' </summary>
    Protected Overrides Sub PropagateAPI(aApi As RndApi.IAPI)
      If mAttributes IsNot Nothing Then
        For Each lAttr In mAttributes
          lAttr.SetAPIInstance(aApi)
        Next
      End If
      If mAccessRights IsNot Nothing Then
        For Each lAccessRight In mAccessRights
          lAccessRight.SetAPIInstance(aApi)
        Next
      End If
      If mParameters IsNot Nothing Then
        For Each lParameter In mParameters
          lParameter.SetAPIInstance(aApi)
        Next
      End If
    End Sub
#End Region

  End Class
End Namespace
