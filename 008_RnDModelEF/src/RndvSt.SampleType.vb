' Maps one sample type record onto Entity Framework and adds the behaviour shared with the rest of
' the model. Many flag and enum columns are stored as text in Obsolete-marked *_STR properties;
' each typed property converts that text through EdmFunctions when read and stores the enum's
' GetDescription text when written. SHORT_DESC and DESCRIPTION go through a language delegate when
' one is attached, and otherwise through the *_MAIN columns. The constructor creates every
' related-row collection, and the audit members keep a delete marker in WHAT once it is set.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common
Imports RnD.Common.Interfaces

<ObjectType(ObjectType.SampleType, 67)>
<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStHsDetails))>
Partial Public Class RndvSt
    Inherits BaseEntity
    Implements IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IEntityWithAttributes, IConfigurationalEntityWithVersioning, IDeactivatableEntity, ITransferableEntityWithVersioning, IHasSequence, IPlannableEntity, IEntityWithEffectiveDates, IConfEntityWithNumericId, IStatusChangingEntity, IStatusChangingConfigurationEntity, IAssignableToWorkspace, IEntityWithLastComment

    ''' <summary>
    ''' Every navigation collection starts as an empty HashSet, so callers can add related rows to a
    ''' new instance without null checks. History is on by default, and the lifecycle path is left
    ''' Nothing so that LifeCycleEvaluationPath creates it on first use.
    ''' </summary>
    Sub New()
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True
        RndvScs = New HashSet(Of RndvSc)
        RndvStIps = New HashSet(Of RndvStIp)
        RndvStPp = New HashSet(Of RndvStPp)
        RndvStAc = New HashSet(Of RndvStAc)
        RndvPtCellSt = New HashSet(Of RndvPtCellSt)
        RndvStAu = New HashSet(Of RndvStAu)
        RndvStLo = New HashSet(Of RndvStLo)
        RndvRtStAu = New HashSet(Of RndvRtStAu)
        RndvRtSt = New HashSet(Of RndvRtSt)
        RndvStLang = New HashSet(Of RndvStLang)
        RndvStDc = New HashSet(Of RndvStDc)
        ParentSampleTemplates = New HashSet(Of RndvStSt)
        ChildSampleTemplates = New HashSet(Of RndvStSt)
    End Sub

    ''' <summary>
    ''' Private explicit implementation of the interface's access right. It reads and writes through
    ''' AR, so the value is actually kept as text in AR_STR.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set
            AR = Value
        End Set
    End Property

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to or removing from the result never
    ''' changes RndvStAc.
    ''' </summary>
    Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvStAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

    ''' <summary> Returns appropriate descritption according to the language of the object. </summary>
    Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' Inside a Property Get in VB, assigning to the property's own name sets the return
            ' value and does not call the setter. With a delegate attached the value comes from
            ' SHORT_DESC_COMPUTED; otherwise it comes from the main column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                SHORT_DESC = SHORT_DESC_COMPUTED
            Else
                SHORT_DESC = SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is stored as Nothing, so " " and "" both clear the
            ' description.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the SHORT_DESC metadata entry for "RndvSt", the value and
                ' this entity. Single throws unless exactly one entry has that name.
                ' SHORT_DESC_MAIN is not written in this branch.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSt").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' The computed copy is updated in both branches, so a later read with a delegate
            ' attached returns the last value set on this instance.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary> Returns appropriate descritption according to the language of the object. </summary>
    Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Same routing as SHORT_DESC: the language delegate's presence chooses between the
            ' computed copy and the main column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                DESCRIPTION = DESCRIPTION_COMPUTED
            Else
                DESCRIPTION = DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' As with SHORT_DESC, Single needs exactly one "DESCRIPTION" entry in the "RndvSt"
                ' localizable metadata, or the set throws.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSt").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' This auto-property's backing field _AddLanguageInstanceDelegate is also read and written by
    ''' the private UpdateLanguageInstanceDelegate below. Setting either one therefore switches how
    ''' SHORT_DESC and DESCRIPTION are stored.
    ''' </summary>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' This is a new list of the language rows on each call, so adding to it attaches nothing; use
    ''' AttachLanguageEntity for that.
    ''' </summary>
    <IgnoreSerialization>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvStLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Nothing is silently ignored. A non-null argument is converted to RndvStLang at run time, so
    ''' any other ILanguageEntity implementation fails with a cast error.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then RndvStLang.Add(aLangEntity)
    End Sub

    Public Property ST As Decimal
    ''' <summary>
    ''' ID is the key and reads and writes ST's backing field _ST, so ST and ID always hold the same
    ''' value.
    ''' </summary>
    <EntityKey(1)> Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _ST
        End Get
        Set(value As Decimal)
            _ST = value
        End Set
    End Property
    Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION
    Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
    ''' <summary>
    ''' The protected setter on the computed and main description copies keeps outside code from
    ''' writing them directly. In the code shown they are set only through DESCRIPTION and
    ''' SHORT_DESC.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    Private _IS_TEMPLATE_STR As String
    <Obsolete>
    Property IS_TEMPLATE_STR As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' A typed view over IS_TEMPLATE_STR. Each read converts the stored text with
    ''' ConvertNullableBool, and each write stores value.GetDescription, so only the string is
    ''' persisted. The same pattern is used by the other *_STR pairs below.
    ''' </summary>
    Property IS_TEMPLATE As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
        Set(value As NullableBool)
            IS_TEMPLATE_STR = value.GetDescription
        End Set
    End Property
    Property CONFIRM_USERID As String
    Property SHELF_LIFE_VAL As Decimal
    Property SHELF_LIFE_UNIT As String
    Property NR_PLANNED_SC As Decimal?
    Private _FREQ_TP_STR As String
    <Obsolete>
    Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The frequency type kept as text in FREQ_TP_STR is converted to FrequencyType by
    ''' EdmFunctions.ConvertFrequencyType on every read.
    ''' </summary>
    Property FREQ_TP As FrequencyType Implements IPlannableEntity.FREQ_TP
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property
    Property FREQ_VAL As Decimal
    Property FREQ_UNIT As String Implements IPlannableEntity.FREQ_UNIT
    Private _INVERT_FREQ_STR As String
    <Obsolete>
    Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property
    ''' <summary>
    ''' INVERT_FREQ uses the same NullableBool-over-text conversion as IS_TEMPLATE.
    ''' </summary>
    Property INVERT_FREQ As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription
        End Set
    End Property
    Property LAST_SCHED As DateTimeOffset? Implements IPlannableEntity.LAST_SCHED
    Property LAST_CNT As Decimal
    Property LAST_VAL As String
    <Filterable> Property PRIORITY As Decimal?
    <Filterable> Property LABEL_FORMAT As String
    Property DESCR_DOC As String
    Property DESCR_DOC_VERSION As Decimal?
    Property SC_UC As String
    Property SC_SC_UC As String
    Property SC_LC As Decimal?
    Property SC_LC_VERSION As Decimal?
    Private _INHERIT_AU_STR As String
    <Obsolete>
    Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Attribute inheritance is a three-state value stored as text. ConvertThreeState turns the
    ''' stored string back into ThreeState on each read.
    ''' </summary>
    Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription
        End Set
    End Property
    Property INHERIT_GK As String

    Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
    <Filterable> Property ST_CLASS As String
    Property LC As Decimal? Implements IStatusChangingEntity.LC
    Property LC_VERSION As Decimal? Implements IStatusChangingEntity.LC_VERSION
    <Filterable> Property CONTEXT As Decimal?
    Property SS As Decimal? Implements IEntityWithLifecycle.SS
    Private _SHORT_DESC_COMPUTED As String
    <Obsolete>
    Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _ALLOW_ANY_PP_STR As String
    <Obsolete>
    Property ALLOW_ANY_PP_STR As String
        Get
            Return _ALLOW_ANY_PP_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_PP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' ALLOW_ANY_PP and ALLOW_ANY_IP below are separate NullableBool flags, each with its own text
    ''' column.
    ''' </summary>
    Property ALLOW_ANY_PP As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_PP_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ANY_PP_STR = value.GetDescription
        End Set
    End Property
    Private _ALLOW_ANY_IP_STR As String
    <Obsolete>
    Property ALLOW_ANY_IP_STR As String
        Get
            Return _ALLOW_ANY_IP_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_IP_STR = value
        End Set
    End Property
    Property ALLOW_ANY_IP As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ANY_IP_STR = value.GetDescription
        End Set
    End Property
    Private _LOG_HS_STR As String
    <Obsolete>
    Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property
    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The typed value comes from ConvertAllowModify on ALLOW_MODIFY_STR. Writing stores only the
    ''' enum's description text.
    ''' </summary>
    Property ALLOW_MODIFY As AllowModify Implements IStatusChangingConfigurationEntity.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
    Private _ACTIVE_STR As String
    <Obsolete>
    Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' ACTIVE is the deactivation flag for IDeactivatableEntity, kept as text in ACTIVE_STR.
    ''' </summary>
    Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property
    Private _AR_STR As String
    <Obsolete>
    Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' AR is the public typed access right that the private interface property above reads and
    ''' writes. Its text form lives in AR_STR.
    ''' </summary>
    Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property
    Private _TRANSFERRED_STR As String
    <Obsolete>
    Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' TRANSFERRED follows the same NullableBool text conversion as the other flags.
    ''' </summary>
    Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property
    Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    ''' <summary>
    ''' The list is created once and then kept, so each call returns the same instance. Callers add
    ''' to it in place rather than replacing it.
    ''' </summary>
    <IgnoreSerialization>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifecycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Private Property mWHAT As String
    ''' <summary>
    ''' Shadows hides any WHAT on BaseEntity. Code holding this object through a BaseEntity
    ''' reference reaches the base member, not this one, while code using IAuditable reaches this
    ''' one.
    ''' </summary>
    Shadows Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the OBJECT_DELETE description text, later assignments are ignored,
            ' so a delete mark cannot be overwritten by a following update. While WHAT holds any
            ' other value, the assignment goes through.
            If mWHAT <> RnD.Common.Enums.What.OBJECT_DELETE.GetDescription() Then mWHAT = value
        End Set
    End Property
    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' The constructor sets this to True, so new instances are audited unless a caller turns it
    ''' off.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' NotMapped keeps this self-reference out of the database mapping. It returns the entity
    ''' itself, because the entity is its own auditable object.
    ''' </summary>
    <NotMapped>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The navigation properties are Overridable so that Entity Framework proxies can override them
    ''' for lazy loading. The collection-valued ones are the ones the constructor fills with empty
    ''' sets.
    ''' </summary>
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvScs As ICollection(Of RndvSc)
    Public Overridable Property RndvStIps As ICollection(Of RndvStIp)
    Public Overridable Property RndvLc As RndvLc
    ''' <summary>
    ''' The ChildAssociationsObject and AccessRightObject attributes mark these two collections.
    ''' RndvStAc is the collection that IEntityWithAccessRights.AccessRights exposes.
    ''' </summary>
    <ChildAssociationsObject> Public Overridable Property RndvStPp As ICollection(Of RndvStPp)
    <AccessRightObject> Public Overridable Property RndvStAc As ICollection(Of RndvStAc)
    Public Overridable Property RndvPtCellSt As ICollection(Of RndvPtCellSt)
    Public Overridable Property RndvContext As RndvContext
    Public Overridable Property RndvStAu As ICollection(Of RndvStAu)
    Public Overridable Property RndvStLo As ICollection(Of RndvStLo)
    Public Overridable Property RndvRtStAu As ICollection(Of RndvRtStAu)
    Public Overridable Property RndvRtSt As ICollection(Of RndvRtSt)
    Public Overridable Property RndvStLang As ICollection(Of RndvStLang)
    Public Overridable Property RndvStDc As ICollection(Of RndvStDc)
    ''' <summary>
    ''' Both directions of the link between entities of this type use the same link type RndvStSt;
    ''' one collection holds the parent side and the other the child side.
    ''' </summary>
    Public Overridable Property ParentSampleTemplates As ICollection(Of RndvStSt)
    Public Overridable Property ChildSampleTemplates As ICollection(Of RndvStSt)
    ''' <summary>
    ''' The display text is produced by RnDConnection.GetStringFunction rather than by anything in
    ''' this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
