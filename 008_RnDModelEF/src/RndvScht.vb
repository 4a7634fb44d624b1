' Entity for a scheduler template that carries a numeric key aliased as ID, a version, localizable
' descriptions, lifecycle and audit fields, and child collections. Each flag is stored in a string
' column, and a typed property converts it both ways: enum to text through GetDescription, and
' text back to enum through EdmFunctions. Reads and writes of the descriptions follow
' UpdateLanguageInstanceDelegate. When the delegate is set, values go through the language
' machinery and are cached in the COMPUTED fields. When it is not set, they go to the MAIN fields.
' Once the audit WHAT value equals the Deleted description, later writes to it are ignored.
Option Strict On

Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<ObjectType(ObjectType.SchedulerTemplate, 54)>
<HistoryTable(GetType(RndvSchtHs))>
<HistoryDetails(GetType(RndvSchtHsDetails))>
Partial Public Class RndvScht
    Inherits BaseEntity
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntityWithLifecycle, IAuditable, IHasAuditableEntity
    Implements IEntityWithAttributes
    Implements IConfigurationalEntityWithVersioning
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithVersioning
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IConfEntityWithNumericId
    Implements IStatusChangingEntity, IStatusChangingConfigurationEntity
    Implements IAssignableToWorkspace

    ''' <summary>
    ''' Starts every child collection as an empty HashSet, so a new instance can be enumerated or
    ''' added to without a null check, and turns history on by default.
    ''' </summary>
    Public Sub New()
        ' Leaves the path unset so LifeCycleEvaluationPath creates it lazily on first read.
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True

        Me.RndvSchtAc = New HashSet(Of RndvSchtAc)
        Me.RndvSchtLang = New HashSet(Of RndvSchtLang)
        Me.RndvSchtEt = New HashSet(Of RndvSchtEt)
        Me.RndvSchtAu = New HashSet(Of RndvSchtAu)
        Me.RndvSch = New HashSet(Of RndvSch)
    End Sub

    ''' <summary>
    ''' Explicit interface mapping onto AR, so a value written through the interface lands in AR_STR
    ''' as text.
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
    ''' ToList returns a new list each call, so adding to or removing from the result does not
    ''' change RndvSchtAc.
    ''' </summary>
    Private ReadOnly Property AccessRightEntities As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvSchtAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    ''' <summary>
    ''' Returns a copy of RndvSchtLang, so use AttachLanguageEntity to add language rows.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvSchtLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any other argument must be an RndvSchtLang, or CType throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvSchtLang.Add(CType(aLangEntity, RndvSchtLang))
        End If
    End Sub

    Public Property SCHT As Decimal
    ''' <summary>
    ''' ID reads and writes SCHT directly, so the two properties always hold the same key value.
    ''' </summary>
    <EntityKey(1)> Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return SCHT
        End Get
        Set(value As Decimal)
            SCHT = value
        End Set
    End Property

    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

    ''' <summary>
    ''' The backing fields of the obsolete string properties can only be written from inside this
    ''' class or a derived one, through their Protected setters.
    ''' </summary>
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

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' The getter picks its source by delegate presence. With a delegate it returns the cached
    ''' COMPUTED value, and without one it returns MAIN.
    ''' </summary>
    Public Overloads Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            End If

            Return SHORT_DESC_MAIN
        End Get
        Set(value As String)
            ' Normalizes blank input, so "" or "   " is stored as Nothing rather than as
            ' whitespace.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the metadata for "RndvScht" has no "SHORT_DESC" entry, or more
                ' than one. In this branch SHORT_DESC_MAIN is left unchanged.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScht").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If

            ' Runs in both branches, so a getter in delegate mode returns the value just set,
            ' without re-reading language rows.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Same routing as SHORT_DESC: blank becomes Nothing, and the value goes through the delegate
    ''' or into MAIN. COMPUTED is always refreshed.
    ''' </summary>
    Public Overloads Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            End If

            Return DESCRIPTION_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the "DESCRIPTION" metadata entry, and Single throws unless exactly one
                ' matches.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScht").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If

            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    ''' <summary>
    ''' SCH_TK is a plain stored value with no logic attached in this class.
    ''' </summary>
    Public Property SCH_TK As Decimal
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Overloads Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Round trip through text. The setter stores value.GetDescription(), and the getter parses
    ''' ACTIVE_STR back with ConvertNullableBool, so the stored text must be one that the converter
    ''' recognizes.
    ''' </summary>
    Public Overloads Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Overloads Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Same string-backed pattern, using the AllowModify converter. It satisfies
    ''' IEntityWithLifecycle.ALLOW_MODIFY.
    ''' </summary>
    Public Overloads Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Overloads Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same NullableBool conversion as ACTIVE, but implements no interface member.
    ''' </summary>
    Public Overloads Property LOG_HS As NullableBool
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _INHERIT_AU_STR As String
    <Obsolete>
    Public Overloads Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Stores the ThreeState through its description text, and ConvertThreeState parses it back.
    ''' </summary>
    Public Overloads Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property

    Private _AR_STR As String
    <Obsolete>
    Public Overloads Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Backs the explicit IEntityWithAccessRights.AccessRight mapping above, so both routes share
    ''' AR_STR.
    ''' </summary>
    Public Overloads Property AR As AccessRight
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' These lifecycle values are separate from LC and LC_VERSION, and nothing in this class links
    ''' them.
    ''' </summary>
    Public Overloads Property SCH_LC As Decimal?
    Public Overloads Property SCH_LC_VERSION As Decimal?

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private _TRANSFERRED_STR As String
    <Obsolete>
    Public Overloads Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The TRANSFERRED flag for ITransferableEntity, stored as text like the other NullableBool
    ''' properties.
    ''' </summary>
    Public Overloads Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?)
    ''' <summary>
    ''' Created on first access and then reused, so callers always get a non-null list that they can
    ''' append to in place.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If

            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Makes Deleted sticky. After WHAT holds the Deleted description, any later
            ' assignment, including one to another status, leaves it unchanged.
            If mWHAT = RnD.Common.Enums.What.Deleted.GetDescription() Then Exit Property
            mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Set to True in the constructor. Its effect is outside this class, which only stores it.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own audit record, so this returns Me.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Access right rows for the template. AccessRightEntities exposes a copy of them through
    ''' IEntityWithAccessRights.
    ''' </summary>
    <AccessRightObject>
    <ConfigurationalAccessRightObject>
    Public Overridable Property RndvSchtAc As ICollection(Of RndvSchtAc)
    ''' <summary>
    ''' Language rows for the template. LanguageView copies them, and AttachLanguageEntity adds to
    ''' them.
    ''' </summary>
    Public Overridable Property RndvSchtLang As ICollection(Of RndvSchtLang)
    Public Overridable Property RndvSchtEt As ICollection(Of RndvSchtEt)
    Public Overridable Property RndvSchtAu As ICollection(Of RndvSchtAu)
    Public Overridable Property RndvSch As ICollection(Of RndvSch)

    ''' <summary>
    ''' Single-valued navigations. The constructor does not initialize them, so they are Nothing
    ''' until set or loaded.
    ''' </summary>
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' The display text comes from RnDConnection.GetStringFunction rather than from any field of
    ''' this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
