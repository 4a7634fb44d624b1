' Models a persisted record keyed by RQ, IC and ICNODE and exposes it to shared code through many
' interfaces, mostly by private explicit implementations that forward to the public properties.
' Enum-like columns are kept in string backing properties and converted to typed values on every
' read and write. Three localizable texts switch between a directly stored main copy and a
' computed copy depending on whether a language-update delegate is attached; when it is, writes
' are routed through that delegate. Audit, lifecycle and access-right data are carried in fields
' and navigation collections surfaced through the matching interfaces.
Imports RnD.Common.Enums
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' Attributes tie the class to an object type value and to the history table and history detail
''' types used for its audit records.
''' </summary>
<Attributes.ObjectType(Global.RnD.Common.Enums.ObjectType.RequestInfoCard, 43),
HistoryTable(GetType(RndvRqIcHs)),
HistoryDetails(GetType(RndvRqIcHsDetails))>
Public Class RndvRqIc
    Inherits BaseEntity
    Implements IEventRules
    Implements IInfoCardEntity
    Implements IUiSynchronizable
    Implements IUseConfigurationOnTranslation
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity,IHasDescriptions,IHasOverridableLanguageEntity,IHasParentLanguageEntity
    Implements IHasNodeNumber
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity
    Implements IStatusChangingEntity
    Implements IAssignableToWorkspace
    Implements IEntityWithLastComment

    ''' <summary>
    ''' Collection navigations start as empty HashSets so code can add to or enumerate them before
    ''' anything is loaded; single-reference navigations such as RndvIp stay Nothing until set.
    ''' </summary>
    Public Sub New()
        Me.RndvRqIcAu = New HashSet(Of RndvRqIcAu)
        Me.RndvRqIi = New HashSet(Of RndvRqIi)
        Me.RndvRqIcAc = New HashSet(Of RndvRqIcAc)
        Me.RndvRqIcLang = New HashSet(Of RndvRqIcLang)
    End Sub

    ''' <summary>
    ''' The explicit IInfoCardEntity members are private and only forward to the public properties,
    ''' so writes through the interface still pass through the blank normalization, delegate routing
    ''' and string conversion those properties perform.
    ''' </summary>
    Private Property IInfoCardEntity_DESCRIPTION As String Implements IInfoCardEntity.DESCRIPTION
        get
            Return DESCRIPTION
        End Get
        Set
            DESCRIPTION = Value
        End Set
    End Property
    Private Property IInfoCardEntity_DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
        Get
            Return DSP_TITLE
        End Get
        Set
            DSP_TITLE = VALUE
        End Set
    End Property
    Private Property IInfoCardEntity_IC_SHORT_DESC As String Implements IInfoCardEntity.IC_SHORT_DESC
        get
            Return IC_SHORT_DESC
        End Get
        Set
            IC_SHORT_DESC = Value
        End Set
    End Property

    Private Property IInfoCardEntity_LOG_HS As NullableBool Implements IInfoCardEntity.LOG_HS
        Get
            Return LOG_HS
        End get
        Set


            LOG_HS = Value
        End Set
    End Property

    Private Property IInfoCardEntity_MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
      Get
            Return MANUALLY_ADDED
        End get
        Set


            MANUALLY_ADDED = Value
        End Set
    End Property

    ''' <summary>
    ''' HIDDEN and IS_PROTECTED are three-state values, unlike the NullableBool flags above;
    ''' forwarding still goes through the string-backed public property.
    ''' </summary>
    Private Property IInfoCardEntity_HIDDEN AS ThreeState Implements IInfoCardEntity.HIDDEN
        Get
            Return HIDDEN
        End get
        Set
        HIDDEN = Value
        End Set
    End Property
   Private Property IInfoCardEntity_IS_PROTECTED As ThreeState _
        Implements IInfoCardEntity.IS_PROTECTED
        Get
            Return IS_PROTECTED
        End Get
        Set
        IS_PROTECTED = Value
        End Set
    End Property
    Private Property IInfoCardEntity_WINSIZE_Y As Decimal _
        Implements IInfoCardEntity.WINSIZE_Y
        Get
            Return WINSIZE_Y
        End Get
        Set
        WINSIZE_Y = Value
        End Set
    End Property
    Private Property IInfoCardEntity_WINSIZE_X As Decimal _
        Implements IInfoCardEntity.WINSIZE_X
        Get
            Return WINSIZE_X
        End Get
        Set
        WINSIZE_X = Value
        End Set
    End Property
     Private Property IInfoCardEntity_IC_CLASS As String Implements IInfoCardEntity.IC_CLASS
        Get
            Return IC_CLASS
        End Get
        Set
            IC_CLASS = Value
        End Set
    End Property
    ''' <summary>
    ''' Through this interface the card reports no execution dates: the getter always returns
    ''' Nothing and the setter discards the value.
    ''' </summary>
    Private Property EXEC_START_DATE As Nullable(Of DateTimeOffset) _
        Implements IInfoCardEntity.EXEC_START_DATE
        Get
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Same as EXEC_START_DATE: reads yield Nothing and writes are dropped.
    ''' </summary>
    Private Property EXEC_END_DATE As Nullable(Of DateTimeOffset) _
        Implements IInfoCardEntity.EXEC_END_DATE
        Get
            Return Nothing
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' True for every new instance; outside the assembly it can be changed only through
    ''' IUseConfigurationOnTranslation.
    ''' </summary>
    Friend Property UseConfigurationalLanguageData As Boolean = True _
        Implements IUseConfigurationOnTranslation.UseConfigurationalLanguageData

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) _
        Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on each call by casting every RndvRqIcAc row, so adding or
            ' removing items in the result does not change the navigation collection; Cast throws
            ' if a row does not implement IAccessRightEntity.
            Return RndvRqIcAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes go through AR, so the value is actually stored as text in AR_STR.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set
            AR = Value
        End Set
    End Property

    Private ReadOnly Property ParentView As IHasLanguageEntity _
        Implements IHasParentLanguageEntity.ParentView
        Get
            ' The language parent is the linked RndvIp entity; this is Nothing whenever that
            ' navigation has not been set or loaded.
            Return RndvIp
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping() _
        As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Pairs each translatable property of RndvRqIcLang with its counterpart on RndvIpLang
            ' so parent text lines up with this card's text; IC_SHORT_DESC pairs with SHORT_DESC
            ' while the other two names match. The cache key is the runtime type name, so the
            ' mapping stored first under that name is what later calls receive.
            Return _
            LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name,
                New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                {
                    {GetType(RndvRqIcLang).GetProperty("IC_SHORT_DESC"), GetType(RndvIpLang).GetProperty("SHORT_DESC")},
                    {GetType(RndvRqIcLang).GetProperty("DESCRIPTION"), GetType(RndvIpLang).GetProperty("DESCRIPTION")},
                    {GetType(RndvRqIcLang).GetProperty("DSP_TITLE"), GetType(RndvIpLang).GetProperty("DSP_TITLE")}
                }
            )
        End Get
    End Property


    ''' <summary>
    ''' Gets the value of computed fallback language if the translation is not present in the database for the current language. If thats false, it gets the language representation located in the Entity itself.
    ''' </summary>
    <Attributes.IgnoreTrack>
    Public Property IC_SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' Which copy is read depends only on whether a language delegate is attached, not on
            ' which copy holds data, so attaching or detaching the delegate can change what this
            ' returns without any write.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return IC_SHORT_DESC_COMPUTED
            Else
                Return IC_SHORT_DESC_MAIN
            End If

        End Get
        Set
            ' Whitespace-only input is stored as Nothing; other text is kept untrimmed, so "  Foo"
            ' stays "  Foo".
            If String.IsNullOrWhiteSpace(Value) Then
                Value = Nothing
            End If

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the PropertyInfo found by name in the cached
                ' localizable-property list for this class, the normalized value and the entity;
                ' Single throws unless exactly one IC_SHORT_DESC entry exists. The main copy is
                ' not touched in this branch.
                Me.UpdateLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache.LocalizableProperties(NameOf(RndvRqIc)).Single(Function(x) x.Name = "IC_SHORT_DESC"),
                    Value,
                    Me)
            Else
                IC_SHORT_DESC_MAIN = Value
            End If

            ' Written in both branches so a following read in delegate mode returns what was just
            ' set; for example, assigning "Foo" with a delegate attached leaves IC_SHORT_DESC_MAIN
            ' unchanged and makes the getter return "Foo".
            IC_SHORT_DESC_COMPUTED = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of computed fallback language if the translation is not present in the database for the current language. If thats false, it gets the language representation located in the Entity itself.
    ''' </summary>

    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If

        End Get
        Set
            ' Same blank normalization as IC_SHORT_DESC, so a whitespace-only description becomes
            ' Nothing in whichever copies are written.
            If String.IsNullOrWhiteSpace(Value) Then
                Value = Nothing
            End If

            ' Same routing as IC_SHORT_DESC, looking up the DESCRIPTION entry; Single throws if
            ' that entry is missing or duplicated in the cached list.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Me.UpdateLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache.LocalizableProperties(NameOf(RndvRqIc)).Single(Function(x) x.Name = "DESCRIPTION"),
                    Value,
                    Me
                    )
            Else
                DESCRIPTION_MAIN = Value
            End If

            ' Kept in step in both branches, mirroring IC_SHORT_DESC_COMPUTED.
            DESCRIPTION_COMPUTED = Value
        End Set
    End Property
    ''' <summary>
    ''' Plain stored reference, unlike ParentView, which is derived from the RndvIp navigation each
    ''' time it is read.
    ''' </summary>
    Friend Property OverridableParentView _
        As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' Gets the value of computed fallback language if the translation is not present in the database for the current language. If thats false, it gets the language representation located in the Entity itself.
    ''' </summary>
    <CanBeOverriden("DSP_TITLE"), Attributes.IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If

        End Get
        Set
            If String.IsNullOrWhiteSpace(Value) Then
                Value = Nothing
            End If

            ' Same routing as the other localized texts, looking up the DSP_TITLE entry;
            ' DSP_TITLE_COMPUTED is updated afterwards in both branches.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Me.UpdateLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache.LocalizableProperties(NameOf(RndvRqIc)).Single(Function(x) x.Name = "DSP_TITLE"),
                    Value,
                    Me
                        )
            Else
                DSP_TITLE_MAIN = Value
            End If

            DSP_TITLE_COMPUTED = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; whether it is Nothing is the switch every
    ''' localized getter and setter tests.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Private, so from outside the class the delegate can be set or read only through
    ''' IHasLanguageEntity.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set
            _AddLanguageInstanceDelegate = Value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new snapshot list each call; adding to it attaches nothing, which is what
            ' AttachLanguageEntity is for.
            Return RndvRqIcLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored; any other argument is added to RndvRqIcLang and so must really be an
        ' RndvRqIcLang, or the implicit conversion fails at runtime.
        If aLangEntity IsNot Nothing Then
            RndvRqIcLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' Alias for ICNODE, the third key part, so setting NodeNumber changes the entity's key.
    ''' </summary>
    Public Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
        Get
            Return ICNODE
        End Get
        Set
            ICNODE = Value
        End Set
    End Property

    ''' <summary>
    ''' The composite key order is RQ, IC, ICNODE, as given by the EntityKey indexes.
    ''' </summary>
    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    Public Property IP_VERSION As Nullable(Of Decimal)

    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' The COMPUTED and MAIN copies are public to read but settable only from this class or
    ''' subclasses; writes reach them through the localized properties above.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property WINSIZE_X As Decimal
    Public Property WINSIZE_Y As Decimal
    Public Property NEXT_II As Decimal?



    ''' <summary>
    ''' Last IP_COMMENT in the IP_COMMENTS table for this Event/Ip/Node combination
    ''' </summary>
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property IC_CLASS As String

    ''' <summary>
    ''' Lifecycle identifiers, all nullable, exposed through IEntityWithLifecycle together with
    ''' ALLOW_MODIFY and LifeCycleEvaluationPath.
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS


    

    Private _IC_SHORT_DESC_COMPUTED As String
   <Obsolete()>
    Public Property IC_SHORT_DESC_COMPUTED As String
        Get
            Return _IC_SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _IC_SHORT_DESC_MAIN As String
    <Obsolete()>
    Public Property IC_SHORT_DESC_MAIN As String
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _IS_PROTECTED_STR As String
    ''' <summary>
    ''' Raw stored text behind IS_PROTECTED; the string is the only state, so setting it directly
    ''' changes the typed value on the next read.
    ''' </summary>
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(ByVal value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Every read converts IS_PROTECTED_STR with ConvertThreeState and every write stores the
    ''' enum's description text, so a value survives a round trip only if its description converts
    ''' back to the same member.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(ByVal value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()

        End Set
    End Property

    Private _HIDDEN_STR As String
   <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(ByVal value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string-backed pattern as IS_PROTECTED, with HIDDEN_STR as the stored state.
    ''' </summary>
    Public Property HIDDEN As ThreeState
       Get
            Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(ByVal value As ThreeState)
            HIDDEN_STR = value.GetDescription()

        End Set
    End Property


    Private _MANUALLY_ADDED_STR As String
   <Obsolete>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(ByVal value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' NullableBool view over MANUALLY_ADDED_STR, converted on each access rather than cached.
    ''' </summary>
    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(ByVal value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription()

        End Set
    End Property


    Private _LOG_HS_STR As String
   <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same conversion pattern as MANUALLY_ADDED, stored in LOG_HS_STR.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription()

        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property


    ''' <summary>
    ''' Lifecycle modify permission, converted from ALLOW_MODIFY_STR on every read.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()

        End Set
    End Property


    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Activation flag exposed through IDeactivatableEntity; the stored state is ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = value.GetDescription()

        End Set
    End Property

    Private _AR_STR As String
   <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Access right converted from AR_STR on each read; the explicit IEntityWithAccessRights member
    ''' above also goes through here.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = value.GetDescription()

        End Set
    End Property


    Public Property UNIQUE_ID As decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Public Property IMG_LINK As String

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete()>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    Private _DSP_TITLE_MAIN As String
    <Obsolete()>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Private _FREQ_TP_STR As String
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Frequency type converted from FREQ_TP_STR on read and stored as its description text on
    ''' write.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType
        Get
            Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(ByVal value As FrequencyType)
            FREQ_TP_STR = value.GetDescription()

        End Set
    End Property


#Region "IPRS and IPRC Versions"


    Private mLifeCycleEvaluationPath As List(Of decimal?) = Nothing
    
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first access and then reused, so every caller appends to and reads the
            ' same list for the lifetime of the instance.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = new list(of Decimal?)()
            Return mLifeCycleEvaluationPath
        End Get
    End Property

#End Region

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT

        End Get
        Set
            ' While the stored value equals the description text of What.None the setter ignores
            ' new values, so once that marker text is stored later writes to WHAT have no effect.
            If Not mWHAT = EnumExtensions.GetDescription(RnD.Common.Enums.What.None) Then
                mWHAT = Value
            End If

        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


#Region "CAUTION: is SWAPPED PART in generated File"



    ''' <summary>
    ''' History is enabled for each new instance unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, since it carries its own audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvRqIcAu As ICollection(Of RndvRqIcAu)

    Public Overridable Property RndvRqIi As ICollection(Of RndvRqIi)

    
    <Attributes.ConfigurationalObject>
    Public Overridable Property RndvIp As RndvIp
    Public Overridable Property RndvRq As RndvRq
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' Rows in this collection are what AccessRights returns.
    ''' </summary>
    <Attributes.AccessRightObject>
    Public Overridable Property RndvRqIcAc As ICollection(Of RndvRqIcAc)

    ''' <summary>
    ''' Rows in this collection are what LanguageView returns and where AttachLanguageEntity adds
    ''' entries.
    ''' </summary>
    Public Overridable Property RndvRqIcLang As ICollection(Of RndvRqIcLang)
#End Region

    Public Overrides Function ToString() As String
        ' The text form is produced entirely by RnDConnection.GetStringFunction, not by this
        ' class.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
