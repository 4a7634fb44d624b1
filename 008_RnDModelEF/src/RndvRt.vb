' Maps one request template row to an object and exposes it through many shared interfaces. Most
' flags and enums are stored as text in obsolete `*_STR` properties, and typed wrappers convert
' that text on every read and write. The short description and long description switch between a
' main value and a language-aware value, depending on whether a language delegate has been set.
' `ID` shares its storage with `RT`. `WHAT` stops accepting changes once it holds the `RT_IP`
' description. Navigation collections start as empty sets, so a newly constructed template never
' exposes a null collection.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common
Imports RnD.Common.MetaData

<Attributes.ObjectType(ObjectType.RequestTemplate, 46), HistoryTable(GetType(RndvRtHs)), HistoryDetails(GetType(RndvRtHsDetails))>
Partial Public Class RndvRt
    Inherits BaseEntity
    Implements Common.Interfaces.IEntityWithAccessRights, Common.Interfaces.IHasLanguageEntity,
    Common.Interfaces.IHasDescriptions, Common.Interfaces.IEntityWithLifecycle, RnD.Common.History.IAuditable,
    Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IEntityWithAttributes,
    IConfigurationalEntityWithVersioning, Common.Interfaces.IDeactivatableEntity, Common.Interfaces.ITransferableEntityWithVersioning,
    Common.Interfaces.IHasSequence, Common.Interfaces.IPlannableEntity, Common.Interfaces.IEntityWithEffectiveDates,
    Common.Interfaces.IConfEntityWithNumericId, Common.Interfaces.IStatusChangingEntity,
    Common.Interfaces.IStatusChangingConfigurationEntity, Common.Interfaces.IAssignableToWorkspace, Common.Interfaces.IEntityWithLastComment

    ''' <summary>
    ''' Implements the interface member privately by forwarding to `AR`. A read or write therefore
    ''' passes through the text stored in `AR_STR` and the enum conversion there, and never holds a
    ''' separate value.
    ''' </summary>
    Private Property AccessRight() As AccessRight Implements Common.Interfaces.IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property
    Private ReadOnly Property AccessRights() As IEnumerable(Of IAccessRightEntity) Implements Common.Interfaces.IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list from `RndvRtAc` on each call. Adding to or removing from the
            ' returned list leaves the template's own access-right collection unchanged.
            Return RndvRtAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Returns `SHORT_DESC_COMPUTED` while a language delegate is set, and `SHORT_DESC_MAIN`
    ''' otherwise. The chosen source can change whenever the delegate is assigned or cleared.
    ''' </summary>
    Public Property SHORT_DESC As String Implements Common.Interfaces.IHasDescriptions.SHORT_DESC
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Normalizes null, empty and whitespace-only input to `Nothing`, so `"   "` is stored
            ' as `Nothing` in every backing field.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Hands the value to the delegate together with the `SHORT_DESC`
                ' localizable-property metadata for `RndvRt`. `Single` throws if that metadata
                ' list has no entry with this name, or has more than one.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRt").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' Updates the computed value on both branches, so reading straight after a write in
            ' delegate mode returns the value just written. The main value stays untouched in that
            ' mode.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same delegate-dependent read and write path as `SHORT_DESC`, but uses the
    ''' `DESCRIPTION` metadata entry and the `DESCRIPTION_*` backing fields.
    ''' </summary>
    Public Property DESCRIPTION As String Implements Common.Interfaces.IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only text becomes `Nothing` before either storage path runs.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRt").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' This public property and `UpdateLanguageInstanceDelegate` share the backing field
    ''' `_AddLanguageInstanceDelegate`. Assigning either one switches both description properties
    ''' into delegate mode.
    ''' </summary>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' Only this private interface alias is marked to be skipped during serialization; the public
    ''' property above carries no such attribute.
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list built from `RndvRtLang` on each call, so changes to the returned
    ''' collection do not reach the entity.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            Return RndvRtLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' A null argument is ignored. Any other argument is added to `RndvRtLang`, which holds only
    ''' `RndvRtLang` items, so an `ILanguageEntity` of another type fails the conversion at run
    ''' time.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Exit Sub
        RndvRtLang.Add(aLangEntity)
    End Sub

#Region "class properties section"
    ''' <summary>
    ''' `ID` reads and writes this property's backing field `_RT`, so `RT` and `ID` always hold the
    ''' same number. Setting `ID = 7` makes `RT = 7`.
    ''' </summary>
    Public Property RT As Decimal
    ''' <summary>
    ''' Marked as key part 1 and implemented for the numeric-id interface. The value lives in `RT`'s
    ''' storage.
    ''' </summary>
    <Attributes.EntityKey(1)> Public Property ID() As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _RT
        End Get
        Set(value As Decimal)
            _RT = value
        End Set
    End Property

    Public Property VERSION As Decimal Implements IConfEntityWithNumericId.VERSION
    <Attributes.Filterable> Public Property RT_CL() As String
    ''' <summary>
    ''' Defines the starting date in UTC  <seealso cref="EFFECTIVE_TILL"/>
    ''' </summary>
    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM

    ''' <summary>
    ''' Defines the ending date in UTC for latest version
    ''' </summary>
    ''' <remarks>The effectivity entities themself may have valid effectiveness after that date. This needs to be verified at the start of the corresond lifecycle with the effective date of the entity and the starttime of that lifecycle</remarks>
    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL
    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' Has a protected setter; the value is written through the `DESCRIPTION` setter, which stores
    ''' every normalized input here.
    ''' </summary>
    <Obsolete> Public Property DESCRIPTION_COMPUTED() As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    ''' <summary>
    ''' Holds the description used when no language delegate is set, and is written only by the
    ''' `DESCRIPTION` setter in that mode.
    ''' </summary>
    <Obsolete> Public Property DESCRIPTION_MAIN() As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    Public Property DESCR_DOC() As String
    Public Property DESCR_DOC_VERSION() As Decimal?
    Private _IS_TEMPLATE_STR As String
    <Obsolete> Public Property IS_TEMPLATE_STR() As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Holds no state of its own: reads convert `IS_TEMPLATE_STR` with `ConvertNullableBool`, and
    ''' writes store the enum's `GetDescription` text. The string property is what persists, and the
    ''' other typed flags below work the same way.
    ''' </summary>
    Public Property IS_TEMPLATE() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.IS_TEMPLATE_STR)
        End Get
        Set(value As NullableBool)
            Me.IS_TEMPLATE_STR = value.GetDescription
        End Set
    End Property

    Public Property CONFIRM_USERID() As String
    Public Property NR_PLANNED_RQ() As Decimal?
    Private _FREQ_TP_STR As String
    <Obsolete> Public Property FREQ_TP_STR() As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Converts `FREQ_TP_STR` to a `FrequencyType` on each read and stores the enum's description
    ''' text on write. It is the planning interface's frequency type.
    ''' </summary>
    Public Property FREQ_TP() As FrequencyType Implements Common.Interfaces.IPlannableEntity.FREQ_TP
        Get
            Return EdmFunctions.ConvertFrequencyType(Me.FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            Me.FREQ_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property FREQ_VAL() As Decimal
    Public Property FREQ_UNIT() As String Implements Common.Interfaces.IPlannableEntity.FREQ_UNIT
    Private _INVERT_FREQ_STR As String
    <Obsolete> Public Property INVERT_FREQ_STR() As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text-backed nullable-bool conversion as `IS_TEMPLATE`, with `INVERT_FREQ_STR`
    ''' as storage.
    ''' </summary>
    Public Property INVERT_FREQ() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            Me.INVERT_FREQ_STR = value.GetDescription
        End Set
    End Property

    Public Property LAST_SCHED() As DateTimeOffset? Implements Common.Interfaces.IPlannableEntity.LAST_SCHED
    Public Property LAST_CNT() As Decimal
    Public Property LAST_VAL() As String
    <Attributes.Filterable> Public Property PRIORITY() As Decimal?
    <Attributes.Filterable> Public Property LABEL_FORMAT() As String
    Public Property ALLOW_ANY_ST() As String
    Private _ALLOW_ANY_IP_STR As String
    <Obsolete> Public Property ALLOW_ANY_IP_STR() As String
        Get
            Return _ALLOW_ANY_IP_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_IP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Stores its value as description text in `ALLOW_ANY_IP_STR` and converts that text back on
    ''' each read.
    ''' </summary>
    Public Property ALLOW_ANY_IP() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.ALLOW_ANY_IP_STR)
        End Get
        Set(value As NullableBool)
            Me.ALLOW_ANY_IP_STR = value.GetDescription
        End Set
    End Property

    Private _HAS_FORMULAWORKBENCH_STR As String
    <Obsolete> Public Property HAS_FORMULAWORKBENCH_STR() As String
        Get
            Return _HAS_FORMULAWORKBENCH_STR
        End Get
        Protected Set(value As String)
            _HAS_FORMULAWORKBENCH_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Text-backed nullable-bool flag stored in `HAS_FORMULAWORKBENCH_STR`.
    ''' </summary>
    Public Property HAS_FORMULAWORKBENCH() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.HAS_FORMULAWORKBENCH_STR)
        End Get
        Set(value As NullableBool)
            Me.HAS_FORMULAWORKBENCH_STR = value.GetDescription
        End Set
    End Property

    Public Property ALLOW_NEW_SC() As String
    Private _ADD_STPP_STR As String
    <Obsolete> Public Property ADD_STPP_STR() As String
        Get
            Return _ADD_STPP_STR
        End Get
        Protected Set(value As String)
            _ADD_STPP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Addition in Rntx_Rq (Monitor), whether a new Monitor will be created, or just a status be assigned
    ''' </summary>
    ''' <remarks>True means a new monitor will be created from a template, used to define flow of further stati</remarks>
    Public Property ADD_STPP() As ThreeState
        Get
            ' Converts the stored text to a `ThreeState` on every read; the setter writes the
            ' enum's description text back.
            Return EdmFunctions.ConvertThreeState(Me.ADD_STPP_STR)
        End Get
        Set(value As ThreeState)
            Me.ADD_STPP_STR = value.GetDescription
        End Set
    End Property

    <Attributes.Filterable> Public Property PLANNED_RESPONSIBLE As Decimal?
    Public Property SC_UC() As String
    Public Property RQ_UC() As String
    Public Property RQ_LC() As Decimal?
    Public Property RQ_LC_VERSION() As Decimal?
    Private _INHERIT_AU_STR As String
    <Obsolete> Public Property INHERIT_AU_STR() As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    ''' <summary>
    ''' `ThreeState` wrapper over `INHERIT_AU_STR`, exposed through the attributes interface.
    ''' </summary>
    Public Property INHERIT_AU() As ThreeState Implements Common.Interfaces.IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(Me.INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            Me.INHERIT_AU_STR = value.GetDescription
        End Set
    End Property

    Public Property INHERIT_GK() As String
    Public Property LAST_COMMENT() As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT
    <Attributes.Filterable> Public Property RT_CLASS() As String
    Public Property LC() As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC
    Public Property LC_VERSION() As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION
    <Attributes.Filterable> Public Property CONTEXT() As Decimal?
    Public Property SS As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.SS

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' Receives every normalized short description, including in delegate mode, and is what
    ''' `SHORT_DESC` returns while a delegate is set.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_COMPUTED() As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Written by the `SHORT_DESC` setter only when no language delegate is set.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_MAIN() As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _LOG_HS_STR As String
    <Obsolete> Public Property LOG_HS_STR() As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps `LOG_HS_STR` with the same nullable-bool text conversion as the other flags.
    ''' </summary>
    Public Property LOG_HS() As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete> Public Property ALLOW_MODIFY_STR() As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Converts `ALLOW_MODIFY_STR` with `ConvertAllowModify`. It is the lifecycle interface's
    ''' modify setting.
    ''' </summary>
    Public Property ALLOW_MODIFY() As AllowModify Implements Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete> Public Property ACTIVE_STR() As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Text-backed active flag, exposed through the deactivatable-entity interface.
    ''' </summary>
    Public Property ACTIVE() As NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Private _AR_STR As String
    <Obsolete> Public Property AR_STR() As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The typed access right behind the private interface property `AccessRight`. It is stored as
    ''' description text in `AR_STR`.
    ''' </summary>
    Public Property AR() As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription
        End Set
    End Property

    Private _TRANSFERRED_STR As String
    <Obsolete> Public Property TRANSFERRED_STR() As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Text-backed transfer flag, exposed through the transferable-entity interface.
    ''' </summary>
    Public Property TRANSFERRED() As NullableBool Implements Common.Interfaces.ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(Me.TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            Me.TRANSFERRED_STR = value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID() As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    ''' <summary>
    ''' Created on first read, and the same list instance is returned after that. Entries appended
    ''' by callers therefore accumulate, because nothing in this class clears or replaces the list.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' The private storage behind `WHAT`, which controls whether later assignments are accepted.
    ''' </summary>
    Private Property mWHAT As String 'this property is readonly for clients such as windows or web

    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once `mWHAT` equals the `RT_IP` description, every later assignment is ignored. For
            ' example, setting `WHAT` to that description and then to another value leaves the
            ' `RT_IP` description in place. VB compares a `Nothing` string as empty text, so the
            ' first assignment goes through.
            If Me.mWHAT <> Common.Enums.What.RT_IP.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
    End Property
    <Obsolete> Public Property WHAT_DESCRIPTION() As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
#End Region

    ''' <summary>
    ''' LogicalType: Toggle property. When Hs will be enabled before update within Rnd services.<seealso cref="Common.History.IAuditable"/>
    ''' </summary>
    ''' <remarks>When EnableHistory true audit trail will be made. </remarks>
    Public Property EnableHistory As Boolean = True Implements RnD.Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the template itself, so audit code reads `WHAT`, `TR_SEQ`, `EV_SEQ` and
    ''' `EnableHistory` directly from this instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "navigation properties"
    Overridable Property RndvSs() As RndvSs

    Overridable Property RndvLc() As RndvLc

    ''' <summary>
    ''' Collection navigations are `Overridable` and start as empty `HashSet`s, so code can add to
    ''' them on a new instance without checking for null.
    ''' </summary>
    Overridable Property RndvRq() As ICollection(Of RndvRq) = New HashSet(Of RndvRq)

    Overridable Property RndvRtIp() As ICollection(Of RndvRtIp) = New HashSet(Of RndvRtIp)

    ''' <summary>
    ''' The collection marked as the access-right object, and the source that `AccessRights` copies
    ''' into its returned list.
    ''' </summary>
    <AccessRightObject()> Overridable Property RndvRtAc() As ICollection(Of RndvRtAc) = New HashSet(Of RndvRtAc)

    Overridable Property RndvRtCl() As RndvRtCl
    ''' <summary>
    ''' Parent and child links both use `RndvRtRt` rows: this collection holds the links where this
    ''' template is the child, and `ChildRequestTemplates` holds the opposite direction.
    ''' </summary>
    Overridable Property ParentRequestTemplates() As ICollection(Of RndvRtRt) = New HashSet(Of RndvRtRt)
    Overridable Property RndvContext() As RndvContext

    Overridable Property ChildRequestTemplates() As ICollection(Of RndvRtRt) = New HashSet(Of RndvRtRt)

    Overridable Property RndvRtStAu() As ICollection(Of RndvRtStAu) = New HashSet(Of RndvRtStAu)

    ''' <summary>
    ''' Marked as holding child associations, unlike the other collections here.
    ''' </summary>
    <ChildAssociationsObject> Overridable Property RndvRtSt() As ICollection(Of RndvRtSt) = New HashSet(Of RndvRtSt)

    Overridable Property RndvRtAu() As ICollection(Of RndvRtAu) = New HashSet(Of RndvRtAu)

    Overridable Property RndvRtLo() As ICollection(Of RndvRtLo) = New HashSet(Of RndvRtLo)

    Overridable Property RndvFtLy() As ICollection(Of RndvFtLy) = New HashSet(Of RndvFtLy)

    Overridable Property RndvFtFavorite() As ICollection(Of RndvFtFavorite) = New HashSet(Of RndvFtFavorite)

    ''' <summary>
    ''' The store that `AttachLanguageEntity` adds to and that `LanguageView` copies from.
    ''' </summary>
    Overridable Property RndvRtLang() As ICollection(Of RndvRtLang) = New HashSet(Of RndvRtLang)
#End Region

    ''' <summary>
    ''' Delegates text formatting to `RnDConnection.GetStringFunction`, so the result depends on
    ''' what that shared function returns for this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
