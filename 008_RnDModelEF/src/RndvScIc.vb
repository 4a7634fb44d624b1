' Maps one stored record, keyed by SC, IC and ICNODE, onto an entity that many interfaces can see.
' Explicit private interface members forward to the public properties, so every route reaches the
' same logic. Enum-typed flags are kept in string backing properties and converted on every read
' and write. The three localizable texts (short description, description and title) pick their
' storage based on whether a language delegate is attached. The localizable-property mapping pairs
' each text with the matching property of the parent RndvIp language type. Once WHAT holds the
' Removed description, later assignments to it are ignored.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Enums
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.Model.EF.Attributes
Imports System.Reflection
Imports CommonEnums = RnD.Common.Enums

''' <summary>
''' The attributes register the class under the SampleInfoCard object type and name RndvScIcHs and
''' RndvScIcHsDetails as the types used for its history table and history details.
''' </summary>
<Global.RnD.Model.EF.Attributes.ObjectType(CommonEnums.ObjectType.SampleInfoCard, 55)>
    <Global.RnD.Model.EF.Attributes.HistoryTable(GetType(Global.RnD.Model.EF.RndvScIcHs))>
    <Global.RnD.Model.EF.Attributes.HistoryDetails(GetType(Global.RnD.Model.EF.RndvScIcHsDetails))>
Public Class RndvScIc
    Inherits BaseEntity
    Implements IEventRules, IInfoCardEntity, IUiSynchronizable, IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IHasNodeNumber, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity, IAssignableToWorkspace, IEntityWithLastComment

#Region "IInfocard implementation"

    ''' <summary>
    ''' This private explicit implementation forwards to the public DESCRIPTION. Code that works
    ''' through IInfoCardEntity therefore gets the same whitespace normalization and delegate
    ''' routing as direct callers.
    ''' </summary>
    Private Property IInfoCardEntity_DESCRIPTION As String Implements IInfoCardEntity.DESCRIPTION
        Get
            Return DESCRIPTION
        End Get
        Set(value As String)
            DESCRIPTION = value
        End Set
    End Property

    Private Property IInfoCardEntity_DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
        Get
            Return DSP_TITLE
        End Get
        Set(value As String)
            DSP_TITLE = value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_SHORT_DESC As String Implements IInfoCardEntity.IC_SHORT_DESC
        Get
            Return IC_SHORT_DESC
        End Get
        Set(value As String)
            IC_SHORT_DESC = value
        End Set
    End Property

    ''' <summary>
    ''' The forwarded value reaches LOG_HS, which is stored as text in LOG_HS_STR and converted back
    ''' on each read.
    ''' </summary>
    Private Property IInfoCardEntity_LOG_HS As NullableBool Implements IInfoCardEntity.LOG_HS
        Get
            Return LOG_HS
        End Get
        Set(value As NullableBool)
            LOG_HS = value
        End Set
    End Property

    Private Property IInfoCardEntity_MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
        Get
            Return MANUALLY_ADDED
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED = value
        End Set
    End Property

    Private Property IInfoCardEntity_HIDDEN As ThreeState Implements IInfoCardEntity.HIDDEN
        Get
            Return HIDDEN
        End Get
        Set(value As ThreeState)
            HIDDEN = value
        End Set
    End Property

    Private Property IInfoCardEntity_IS_PROTECTED As ThreeState Implements IInfoCardEntity.IS_PROTECTED
        Get
            Return IS_PROTECTED
        End Get
        Set(value As ThreeState)
            IS_PROTECTED = value
        End Set
    End Property

    Private Property IInfoCardEntity_WINSIZE_Y As Decimal Implements IInfoCardEntity.WINSIZE_Y
        Get
            Return WINSIZE_Y
        End Get
        Set(value As Decimal)
            WINSIZE_Y = value
        End Set
    End Property

    Private Property IInfoCardEntity_WINSIZE_X As Decimal Implements IInfoCardEntity.WINSIZE_X
        Get
            Return WINSIZE_X
        End Get
        Set(value As Decimal)
            WINSIZE_X = value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_CLASS As String Implements IInfoCardEntity.IC_CLASS
        Get
            Return IC_CLASS
        End Get
        Set(value As String)
            IC_CLASS = value
        End Set
    End Property

    ''' <summary>
    ''' The entity keeps no execution start date. The getter always returns Nothing and the setter
    ''' discards its value, so a date assigned through IInfoCardEntity never reads back.
    ''' </summary>
    Private Property IInfoCardEntity_EXEC_START_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_START_DATE
        Get
            Return Nothing
        End Get
        Set(value As DateTimeOffset?)

        End Set
    End Property

    ''' <summary>
    ''' EXEC_END_DATE behaves the same way: reads return Nothing and writes are dropped.
    ''' </summary>
    Private Property IInfoCardEntity_EXEC_END_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_END_DATE
        Get
            Return Nothing
        End Get
        Set(value As DateTimeOffset?)

        End Set
    End Property


#End Region

#Region "IEntityWithAccessRights implementation"

    ''' <summary>
    ''' The interface's AccessRight is the AR property, so writing it also rewrites AR_STR.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Each call builds a new list from the RndvScIcAc navigation collection. Adding to or removing
    ''' from the returned list does not change the entity's access-right rows.
    ''' </summary>
    Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvScIcAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' The linked RndvIp acts as the parent language view. Its language type supplies the
    ''' counterpart properties paired in LocalizablePropertyNameMapping.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity _
        Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvIp
        End Get
    End Property


#End Region

#Region "Localization"

    ''' <summary>
    ''' The mapping is cached under the type name "RndvScIc". Keys are RndvScIcLang properties and
    ''' values are RndvIpLang properties, and IC_SHORT_DESC pairs with SHORT_DESC despite the
    ''' different name. The argument dictionary is built on every call, even when a cached entry
    ''' already exists and is returned. If a renamed property makes GetProperty return Nothing, the
    ''' collection initializer throws on the null key.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(GetType(RndvScIc).Name,
                                                                New Dictionary(Of PropertyInfo, PropertyInfo) From {
                                                                    {GetType(RndvScIcLang).GetProperty(
                                                                    NameOf(RndvScIc.IC_SHORT_DESC)),
                                                                        GetType(RndvIpLang).GetProperty(NameOf(RndvIp.SHORT_DESC))},
                                                                    {GetType(RndvScIcLang).GetProperty(
                                                                    NameOf(RndvScIc.DESCRIPTION)),
                                                                        GetType(RndvIpLang).GetProperty(NameOf(RndvIp.DESCRIPTION))},
                                                                    {GetType(RndvScIcLang).GetProperty(
                                                                    NameOf(RndvScIc.DSP_TITLE)),
                                                                        GetType(RndvIpLang).GetProperty(NameOf(RndvIp.DSP_TITLE))}
                                                                          })
        End Get
    End Property
#Region "IC Short desc"

    ''' <summary>
    ''' This property is the SHORT_DESC of IHasDescriptions and is excluded from tracking by
    ''' IgnoreTrack. The _MAIN and _COMPUTED backing properties are the ones that hold the value.
    ''' </summary>
    <IgnoreTrack>
    Public Property IC_SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The delegate decides which column is read: COMPUTED when a delegate is attached,
            ' MAIN otherwise.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.IC_SHORT_DESC_COMPUTED
            Else
                Return Me.IC_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is stored as Nothing, so "   " and "" both clear the
            ' text.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the PropertyInfo found by name in LocalizableProperties.
                ' Single throws if that list has no "IC_SHORT_DESC" entry or has more than one. On
                ' this path IC_SHORT_DESC_MAIN is left untouched.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(GetType(RndvScIc).Name).Single(Function(x) x.Name = "IC_SHORT_DESC"), value, Me)
            Else
                Me.IC_SHORT_DESC_MAIN = value
            End If
            ' COMPUTED is written on both paths, so a read straight after a write returns the new
            ' value. With a delegate, setting "abc" calls the delegate, sets COMPUTED to "abc" and
            ' leaves MAIN unchanged. Without one, both MAIN and COMPUTED become "abc".
            Me.IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

#End Region

#Region "Description"

    ''' <summary>
    ''' DESCRIPTION
    ''' </summary>      
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' The source is selected the same way as for IC_SHORT_DESC: COMPUTED with a delegate
            ' attached, MAIN without.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DESCRIPTION_COMPUTED
            Else
                Return Me.DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only descriptions are normalized to Nothing before they are routed.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The lookup uses the literal "DESCRIPTION", which must match the name held in
                ' LocalizableProperties for this type.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(GetType(RndvScIc).Name).Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If
            ' Mirroring into COMPUTED keeps the getter consistent when a delegate is attached and
            ' MAIN was not written.
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property

#End Region

#Region "Localisable entity title"

    ''' <summary>
    ''' This property holds an alternative parent view for the title, which the CanBeOverriden
    ''' attribute on DSP_TITLE refers to.
    ''' </summary>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' The attribute marks the title as overridable under the name of IInfoCardEntity.DSP_TITLE.
    ''' </summary>
    <CanBeOverriden(NameOf(IInfoCardEntity.DSP_TITLE))>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' NameOf resolves to "DSP_TITLE", so this lookup matches the same name as a
                ' literal would, but it follows a rename of the interface member.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(GetType(RndvScIc).Name).Single(Function(x) x.Name = NameOf(IInfoCardEntity.DSP_TITLE)), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' This single field backs UpdateLanguageInstanceDelegate. Whether it is Nothing switches all
    ''' three localized properties between delegate routing and direct MAIN storage.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' IgnoreSerialization keeps the delegate out of serialized output, so a deserialized copy
    ''' starts without one and reads the MAIN columns.
    ''' </summary>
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
    ''' Like the access rights, this returns a fresh list each time. New language rows must go
    ''' through AttachLanguageEntity to reach RndvScIcLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvScIcLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Otherwise the argument is converted to RndvScIcLang as it is
    ''' added, so an ILanguageEntity of another type fails with a cast error.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvScIcLang.Add(aLangEntity)
        End If
    End Sub

#End Region

#Region "NodeNumber"

    ''' <summary>
    ''' NodeNumber is an alias for ICNODE, which is the third key part, so setting it changes the
    ''' entity's key.
    ''' </summary>
    Public Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
        Get
            Return ICNODE
        End Get
        Set(value As Decimal)
            ICNODE = value
        End Set
    End Property

#End Region

#Region "DB Fields"

    ''' <summary>
    ''' SC, IC and ICNODE form the composite key, in the order given by the EntityKey arguments 1, 2
    ''' and 3.
    ''' </summary>
    <EntityKey(1)>
    Public Property SC As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    Public Property IP_VERSION As Nullable(Of Decimal)

    ''' <summary>
    ''' DESCRIPTION
    ''' </summary>     
    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' The COMPUTED and MAIN pair are public for mapping but have protected setters. Outside code
    ''' can change them only through DESCRIPTION.
    ''' </summary>
    <Obsolete> Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete> Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    Public Property WINSIZE_X As Decimal
    Public Property WINSIZE_Y As Decimal
    Public Property NEXT_II As Nullable(Of Decimal)
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
    Public Property IC_CLASS As String
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
    ''' <summary>
    ''' IC_SHORT_DESC
    ''' </summary>
    ''' <remarks> same property name generated by language</remarks>
    Private _IC_SHORT_DESC_COMPUTED As String
    <Obsolete> Public Property IC_SHORT_DESC_COMPUTED As String
        Get
            Return _IC_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _IC_SHORT_DESC_MAIN As String
    <Obsolete> Public Property IC_SHORT_DESC_MAIN As String
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
    End Property
    ''' <summary>
    ''' IS_PROTECTED
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    ''' <summary>
    ''' IS_PROTECTED_STR holds the stored text that IS_PROTECTED converts to and from ThreeState.
    ''' </summary>
    <Obsolete> Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' No enum value is cached. Each read calls ConvertThreeState on the current text, and each
    ''' write replaces the text with value.GetDescription.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' HIDDEN
    ''' </summary>
    Private _HIDDEN_STR As String
    <Obsolete> Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' HIDDEN uses the same text-backed ThreeState conversion, with HIDDEN_STR as its stored
    ''' column.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' MANUALLY_ADDED
    ''' </summary>
    Private _MANUALLY_ADDED_STR As String
    <Obsolete> Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' MANUALLY_ADDED is stored as NullableBool text and converted by ConvertNullableBool on read.
    ''' </summary>
    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' LOG_HS
    ''' </summary>
    Private _LOG_HS_STR As String
    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' ALLOW_MODIFY
    ''' </summary>
    Private _ALLOW_MODIFY_STR As String
    <Obsolete> Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' This is the ALLOW_MODIFY of IEntityWithLifecycle. It is stored as text and converted by
    ''' ConvertAllowModify.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' ACTIVE
    ''' </summary>
    Private _ACTIVE_STR As String
    <Obsolete> Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' ACTIVE is the deactivation flag of IDeactivatableEntity, converted from ACTIVE_STR on every
    ''' read.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' AR
    ''' </summary>
    Private _AR_STR As String
    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' AR is stored as AR_STR text and converted by ConvertAccessRight on every read.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    Public Property IMG_LINK As String
    Private _DSP_TITLE_COMPUTED As String
    ''' <summary>
    ''' The title's COMPUTED and MAIN pair follows the same rule as the descriptions: outside code
    ''' writes them only through DSP_TITLE.
    ''' </summary>
    <Obsolete> Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    Private _DSP_TITLE_MAIN As String
    <Obsolete> Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property
    ''' <summary>
    ''' FREQ_TP
    ''' </summary>
    Private _FREQ_TP_STR As String
    <Obsolete> Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' FREQ_TP converts FREQ_TP_STR with ConvertFrequencyType, and writes store the text from
    ''' GetDescription.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property

#Region "Lifecycle"
    ''' <summary>
    ''' The list is created lazily on first access through LifeCycleEvaluationPath. Callers always
    ''' get the same instance and can append to it.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

#End Region

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Removed description, every later assignment is ignored. For
            ' example, setting Removed and then another value leaves Removed in place. A first
            ' assignment goes through because Nothing does not equal that text.
            If mWHAT <> CommonEnums.What.Removed.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Navigation properties"

#Region "Any Table"
    ''' <summary>
    ''' History is enabled by default for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own auditable entity, so callers of IHasAuditableEntity get this same
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Navigation collections start as empty HashSets, so new instances can have items added before
    ''' anything is loaded.
    ''' </summary>
    Public Overridable Property RndvScIis As ICollection(Of RndvScIi) = New HashSet(Of RndvScIi)

    Public Overridable Property RndvScIcAus As ICollection(Of RndvScIcAu) = New HashSet(Of RndvScIcAu)

    ''' <summary>
    ''' The ConfigurationalObject attribute marks the RndvIp link, and RndvIp also serves as
    ''' ParentView for localization.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIp As RndvIp
    Public Overridable Property RndvSc As RndvSc

    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' The AccessRightObject attribute marks this collection, which also backs the AccessRights
    ''' interface property.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvScIcAc As ICollection(Of RndvScIcAc) = New HashSet(Of RndvScIcAc)

    Public Overridable Property RndvScIcLang As ICollection(Of RndvScIcLang) = New HashSet(Of RndvScIcLang)

#End Region

#Region "Business Methods"


    ''' <summary>
    ''' The text representation comes entirely from RnDConnection.GetStringFunction, which is passed
    ''' this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)

    End Function

#End Region

End Class
