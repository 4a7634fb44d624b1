' Maps one stored definition row onto a typed object. Most flag and code columns are held as
' strings in obsolete-marked backing properties and exposed as enum-typed properties that convert
' on every read and write. The three localizable texts (VALUE, DSP_TITLE, SHORT_DESC) share one
' state switch, AddLanguageInstanceDelegate: when it is set, writes go through it and reads return
' the computed copy, otherwise they use the main copy. Interface members are mostly private or
' friend wrappers over these columns, so code reached through an interface sees the same
' conversions and routing. The delegate must be attached before a localizable property is written
' for that write to reach the language path.
Imports System.Collections.Generic
Imports RnD.Common.DTO.History
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.History

''' <summary>
''' The attributes tie the class to an object type and to RndvIeHs and RndvIeHsDetails as the types
''' that hold its history; the numeric argument is passed as given.
''' </summary>
<ObjectType(RnD.Common.Enums.ObjectType.InfoFieldDefinition, 22)>
<HistoryTable(GetType(RndvIeHs))>
<HistoryDetails(GetType(RndvIeHsDetails))>
Public Class RndvIe
    Inherits BaseEntity

    Implements IParentOfFilterableEntity
    Implements IEntityWithAccessRights
    Implements IHasLocalizableValue
    Implements IHasDescriptions
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithAttributes
    Implements IConfigurationalEntityWithVersioning
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithVersioning
    Implements IHasSequence
    Implements IHasSqlEntity(Of RndvIeSql)
    Implements IEntityWithEffectiveDates
    Implements IConfEntityWithNumericId
    Implements IStatusChangingEntity
    Implements IStatusChangingConfigurationEntity
    Implements IAssignableToWorkspace
    Implements IEntityWithLastComment

#Region "Interface implementations"

    ''' <summary>
    ''' The numeric key IE is also exposed through interface members.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
    ''' <summary>
    ''' Returns IE, so the key read through this interface always matches the EntityKey column and
    ''' IConfEntityWithNumericId.ID.
    ''' </summary>
    Friend ReadOnly Property ID As Decimal Implements IParentOfFilterableEntity.ID
        Get
            Return Me.IE
        End Get
    End Property

    ''' <summary>
    ''' Reads ACTIVE, which parses ACTIVE_STR on each call, so a change written through either name
    ''' is seen at once here.
    ''' </summary>
    Private ReadOnly Property ParentACTIVE As NullableBool Implements IParentOfFilterableEntity.ACTIVE
        Get
            Return Me.ACTIVE
        End Get
    End Property

    ''' <summary>
    ''' Returns DSP_TITLE, so the title shown depends on whether a language delegate is attached
    ''' when this is read.
    ''' </summary>
    Private ReadOnly Property DisplayTitle As String Implements IParentOfFilterableEntity.DisplayTitle
        Get
            Return Me.DSP_TITLE
        End Get
    End Property


    ''' <summary>
    ''' Both accessors go through AR, which converts to and from AR_STR; setting this through the
    ''' interface therefore rewrites the string column.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new list from RndvIeAc, so adding to or removing from the returned list
    ''' does not change the navigation collection.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return Me.RndvIeAc.AsEnumerable().Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Exposes FORMAT read-only through the interface; writes must use FORMAT directly.
    ''' </summary>
    Private ReadOnly Property EntityFormat As String Implements IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property

#End Region

#Region "Columns"

    ''' <summary>
    ''' IE is the entity key. It is also reachable through IConfEntityWithNumericId.ID and
    ''' IParentOfFilterableEntity.ID.
    ''' </summary>
    <EntityKey(1)>
    Public Property IE As Decimal Implements IConfEntityWithNumericId.ID

    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION


    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM


    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL


    Public Property FORMAT As String


    Public Property VALID_CF As String


    Public Property DEF_AU_LEVEL As String

    ''' <summary>
    ''' Holds the text last written through VALUE, whether or not a delegate was attached; VALUE
    ''' returns it only while a delegate is attached.
    ''' </summary>
    Private _IEVALUE_COMPUTED As String
    ''' <summary>
    ''' The obsolete mark and the protected setter push outside code to use VALUE, which keeps the
    ''' main and computed copies in step.
    ''' </summary>
    <Obsolete>
    Public Property IEVALUE_COMPUTED As String
        Get
            Return _IEVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IEVALUE_COMPUTED = value
        End Set
    End Property


    ''' <summary>
    ''' Holds the text that VALUE reads and writes while no language delegate is attached; a write
    ''' made with a delegate attached leaves it unchanged.
    ''' </summary>
    Private _IEVALUE_MAIN As String
    <Obsolete>
    Public Property IEVALUE_MAIN As String
        Get
            Return _IEVALUE_MAIN
        End Get
        Protected Set(value As String)
            _IEVALUE_MAIN = value
        End Set
    End Property

    ' The IEVALUE column under its own name; VALUE reads and writes it.
    Public Property IEVALUE As String
        Get
            ' Both accessors forward to VALUE, so whitespace normalization and delegate routing
            ' apply equally under this name.
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' VALUE is excluded from tracking; its stored state lives in the backing properties it writes.
    ''' </summary>
    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            ' The getter picks its source by the delegate: with one attached it returns the
            ' computed copy, without one it returns the main copy.
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.IEVALUE_COMPUTED
            Else
                Return Me.IEVALUE_MAIN
            End If
        End Get
        Set(aValue As String)
            ' Blank input is stored as Nothing, so "" and "   " both end up as Nothing rather than
            ' as empty strings.
            If String.IsNullOrWhiteSpace(aValue) Then aValue = Nothing
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup runs on every set; Single throws if the "RndvIe" list has no
                ' "IEVALUE" entry or more than one.
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIe").Single(Function(x) x.Name = "IEVALUE"), aValue, Me)
            Else
                Me.IEVALUE_MAIN = aValue
            End If
            ' The computed copy is updated on both paths, so a read with the delegate attached
            ' returns the new value at once, while the main copy keeps its older value after a
            ' delegated write.
            Me.IEVALUE_COMPUTED = aValue
        End Set
    End Property

    Public Property ALIGN As String

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property


    Private _DSP_TITLE_MAIN As String
    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same routing as VALUE, keyed by the "DSP_TITLE" metadata entry and backed by
    ''' DSP_TITLE_MAIN and DSP_TITLE_COMPUTED.
    ''' </summary>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank titles become Nothing before routing, matching VALUE.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIe").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If
            ' Updating the computed copy on both paths keeps DisplayTitle current right after a
            ' set.
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Public Property DSP_LEN As Decimal

    Public Property DSP_ROWS As Decimal

    ''' <summary>
    ''' String column behind IS_TEMPLATE; code should write it through IS_TEMPLATE so the stored
    ''' text matches what the converter expects.
    ''' </summary>
    Private _IS_TEMPLATE_STR As String
    <Obsolete>
    Public Property IS_TEMPLATE_STR As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property


    ''' <summary>
    ''' Reads parse the stored string with EdmFunctions.ConvertNullableBool and writes store the
    ''' enum's description, so a round trip relies on the two mapping to each other.
    ''' </summary>
    Public Property IS_TEMPLATE As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
        Set(value As NullableBool)
            IS_TEMPLATE_STR = value.GetDescription
        End Set
    End Property


    Public Property MULTI_SELECT As String

    Public Property SC_LC As Nullable(Of Decimal)

    Public Property SC_LC_VERSION As Nullable(Of Decimal)

    Private _INHERIT_AU_STR As String
    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property


    ''' <summary>
    ''' ThreeState view of INHERIT_AU_STR, converted on each access; it is also the member that
    ''' IEntityWithAttributes reads.
    ''' </summary>
    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription
        End Set
    End Property


    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT


    Public Property IE_CLASS As String

    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS


    Public Property POSTACTION_CF As String

    Public Property IEVALUEF As Nullable(Of Double)

    Public Property RADIO_BUTTON_GROUP As String

    Private _SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property


    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Same routing as VALUE, keyed by the "SHORT_DESC" metadata entry; it also serves
    ''' IHasDescriptions.SHORT_DESC.
    ''' </summary>
    <IgnoreTrack>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                Return Me.SHORT_DESC_COMPUTED
            Else
                Return Me.SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank descriptions are stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIe").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                Me.SHORT_DESC_MAIN = value
            End If
            ' The computed copy always takes the new value, and the main copy changes only when no
            ' delegate is attached.
            Me.SHORT_DESC_COMPUTED = value
        End Set
    End Property


    Private _IS_PROTECTED_STR As String
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property


    ''' <summary>
    ''' Like the other ThreeState columns below, this converts IS_PROTECTED_STR on every read and
    ''' stores the enum description on every write.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription
        End Set
    End Property


    Private _MANDATORY_STR As String
    <Obsolete>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property


    ''' <summary>
    ''' ThreeState view over MANDATORY_STR with the same conversion rules.
    ''' </summary>
    Public Property MANDATORY As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription
        End Set
    End Property


    Private _HIDDEN_STR As String
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property


    ''' <summary>
    ''' ThreeState view over HIDDEN_STR with the same conversion rules.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property


    Private _DATA_TP_STR As String
    <Obsolete>
    Public Property DATA_TP_STR As String
        Get
            Return _DATA_TP_STR
        End Get
        Protected Set(value As String)
            _DATA_TP_STR = value
        End Set
    End Property


    ''' <summary>
    ''' DataType view over DATA_TP_STR; an unrecognized stored string yields whatever
    ''' EdmFunctions.ConvertDataType returns for it.
    ''' </summary>
    Public Property DATA_TP As DataType
        Get
            Return EdmFunctions.ConvertDataType(DATA_TP_STR)
        End Get
        Set(value As DataType)
            DATA_TP_STR = value.GetDescription
        End Set
    End Property


    Private _DEF_VAL_TP_STR As String
    <Obsolete>
    Public Property DEF_VAL_TP_STR As String
        Get
            Return _DEF_VAL_TP_STR
        End Get
        Protected Set(value As String)
            _DEF_VAL_TP_STR = value
        End Set
    End Property


    ''' <summary>
    ''' DefaultValueType view over DEF_VAL_TP_STR, converted on each access.
    ''' </summary>
    Public Property DEF_VAL_TP As DefaultValueType
        Get
            Return EdmFunctions.ConvertDefaultValueType(DEF_VAL_TP_STR)
        End Get
        Set(value As DefaultValueType)
            DEF_VAL_TP_STR = value.GetDescription
        End Set
    End Property

    Private _DSP_TP_STR As String
    <Obsolete>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property


    ''' <summary>
    ''' DisplayType view over DSP_TP_STR, converted on each access.
    ''' </summary>
    Public Property DSP_TP As DisplayType
        Get
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription
        End Set
    End Property


    Private _LOOK_UP_PTR_IE_STR As String
    <Obsolete>
    Public Property LOOK_UP_PTR_IE_STR As String
        Get
            Return _LOOK_UP_PTR_IE_STR
        End Get
        Protected Set(value As String)
            _LOOK_UP_PTR_IE_STR = value
        End Set
    End Property


    ''' <summary>
    ''' LookUpPtrIE view over LOOK_UP_PTR_IE_STR, converted on each access.
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE
        Get
            Return EdmFunctions.ConvertLookUpPtrIE(LOOK_UP_PTR_IE_STR)
        End Get
        Set(value As LookUpPtrIE)
            LOOK_UP_PTR_IE_STR = value.GetDescription
        End Set
    End Property


    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property


    ''' <summary>
    ''' NullableBool view over LOG_HS_STR, converted on each access.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property


    ''' <summary>
    ''' AllowModify view over ALLOW_MODIFY_STR; it is also the value IEntityWithLifecycle reads.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property


    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property


    ''' <summary>
    ''' NullableBool view over ACTIVE_STR; ParentACTIVE reads through this property too.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property


    ''' <summary>
    ''' AccessRight view over AR_STR; the private AccessRight interface member wraps this property.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property


    Private _TRANSFERRED_STR As String
    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property


    ''' <summary>
    ''' NullableBool view over TRANSFERRED_STR, exposed to ITransferableEntity.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private _COMMENT_REQUIRED_STR As String
    <Obsolete>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property


    ''' <summary>
    ''' NullableBool view over COMMENT_REQUIRED_STR, converted on each access.
    ''' </summary>
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription
        End Set
    End Property

#End Region

#Region "Lifecycle"

    ''' <summary>
    ''' Stays Nothing until the first read of LifeCycleEvaluationPath.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) = Nothing
    ''' <summary>
    ''' The list is created on first read and the same instance is returned afterwards, so callers
    ''' never get Nothing and their changes persist on the entity.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)

            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the ExecuteWorkflow description, later sets are ignored: setting it
            ' to that description and then to "X" leaves the description in place.
            If mWHAT = RnD.Common.Enums.What.ExecuteWorkflow.GetDescription() Then Return
            mWHAT = value
        End Set
    End Property


    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION


    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ


    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


    ''' <summary>
    ''' History is on by default; callers turn it off per instance through this flag.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity acts as its own auditable entity, so audit fields are read from and written to
    ''' this object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Navigation"

    ''' <summary>
    ''' Navigation collections start as empty HashSets, so a new instance can be added to before any
    ''' loading, and duplicates of the same object are ignored.
    ''' </summary>
    Public Overridable Property RndvRqIi As ICollection(Of RndvRqIi) = New HashSet(Of RndvRqIi)
    Public Overridable Property RndvScIi As ICollection(Of RndvScIi) = New HashSet(Of RndvScIi)

    ''' <summary>
    ''' Marked as the access-right source; AccessRights reads this collection.
    ''' </summary>
    <AccessRightObject> Public Overridable Property RndvIeAc As ICollection(Of RndvIeAc) = New HashSet(Of RndvIeAc)



    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvWsIi As ICollection(Of RndvWsIi) = New HashSet(Of RndvWsIi)
    Public Overridable Property RndvPlIi As ICollection(Of RndvPlIi) = New HashSet(Of RndvPlIi)
    Public Overridable Property SqlNavigationProperty As RndvIeSql Implements IHasSqlEntity(Of RndvIeSql).SqlNavigationProperty
    ' The SQL row under its navigation name; SqlNavigationProperty holds it.
    Public Property RndvIeSql As RndvIeSql
        Get
            ' Both accessors forward to SqlNavigationProperty, so the row set under either name is
            ' the same object.
            Return SqlNavigationProperty
        End Get
        Set(value As RndvIeSql)
            SqlNavigationProperty = value
        End Set
    End Property
    Public Overridable Property RndvIeAu As ICollection(Of RndvIeAu) = New HashSet(Of RndvIeAu)

    Public Overridable Property RndvIeLang As ICollection(Of RndvIeLang) = New HashSet(Of RndvIeLang)
    Public Overridable Property RndvIePp As RndvIePp

    Public Overridable Property RndvIeLy As ICollection(Of RndvIeLy) = New HashSet(Of RndvIeLy)


    Public Overridable Property RndvIeReference As RndvIeReference

    Public Overridable Property RndvEnIi As ICollection(Of RndvEnIi) = New HashSet(Of RndvEnIi)
    Public Overridable Property RndvContactIi As ICollection(Of RndvContactIi) = New HashSet(Of RndvContactIi)
    Public Overridable Property RndvSchEvIi As ICollection(Of RndvSchEvIi) = New HashSet(Of RndvSchEvIi)

#End Region

#Region "Functions"
    ''' <summary>
    ''' The text form is built by RnDConnection.GetStringFunction from this instance rather than
    ''' from its fields here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Excluded from serialization and private; its presence decides whether the localizable
    ''' properties use the main or computed copies and whether their writes go through the delegate.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Each read returns a new list cast from RndvIeLang, so changes to the list do not reach the
    ''' collection; use AttachLanguageEntity to add.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvIeLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored; any other argument that is not an RndvIeLang makes
        ' DirectCast throw InvalidCastException.
        If aLangEntity Is Nothing Then Return
        Me.RndvIeLang.Add(DirectCast(aLangEntity, RndvIeLang))
    End Sub

#End Region

End Class
