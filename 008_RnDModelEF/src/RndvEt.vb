Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnDLogger

<ObjectType(Global.RnD.Common.Enums.ObjectType.EventTemplate, 18)>
<HistoryTable(GetType(RndvEtHs))>
<HistoryDetails(GetType(RndvEtHsDetails))>
Public Class RndvEt
    Inherits BaseEntity
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IConfigurationalEntityWithVersioning
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithVersioning
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IConfEntityWithNumericId
    Implements IStatusChangingEntity
    Implements IStatusChangingConfigurationEntity
    Implements IAssignableToWorkspace

#Region "Constructor"
    ''' <summary>
    ''' The collections are created up front so that children can be added to a new entity before
    ''' anything is loaded. Add on a HashSet ignores an element equal to one already held.
    ''' </summary>
    Public Sub New()
        Me.RndvEtAc = New HashSet(Of RndvEtAc)()
        Me.RndvEtLang = New HashSet(Of RndvEtLang)()
        Me.RndvEtAu = New HashSet(Of RndvEtAu)()
        Me.RndvSchEv = New HashSet(Of RndvSchEv)()
    End Sub
#End Region

#Region "Access Rights"
    ''' <summary>
    ''' Gets or sets the effective access right for the current user.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Set(ByVal value As AccessRight)
            ' The interface member and AR share one store, AR_STR, so both always read the same
            ' value.
            AR = value
        End Set
        Get
            Return AR
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the access rights values for the users assigned to the security groups that entity belongs to.
    ''' </summary>
    ''' <remarks>Loaded on demand (lazy-loading).</remarks>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' This returns a snapshot copy. Changes to the returned list do not reach RndvEtAc.
            Return RndvEtAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property
#End Region

#Region "Localization & Descriptions"
    ''' <summary>
    ''' Gets or sets short description.
    ''' </summary>
    ''' <remarks>The localized string is automatically loaded based on the current UI language.</remarks>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The source of the value depends on whether a language delegate is attached. With a
            ' delegate the localized COMPUTED value is returned. Without one the MAIN value is
            ' returned.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Empty or whitespace-only input is stored as Nothing, so a blank string is never kept
            ' as a description.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the language metadata for this entity has no entry, or more
                ' than one entry, named SHORT_DESC. The value goes to the language instance only,
                ' and MAIN is left unchanged.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEt)).Single(Function(x) x.Name = NameOf(SHORT_DESC)),
                                               value,
                                               Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' COMPUTED is updated in both branches. This keeps the getter returning the last value
            ' written even if a delegate is attached or removed afterwards.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the entity description.
    ''' </summary>
    ''' <remarks>The description is automatically loaded if it is localizable, 
    ''' depending on the current UI language.</remarks>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank input becomes Nothing, as for SHORT_DESC.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one localizable property is named DESCRIPTION. MAIN
                ' is not touched when the delegate handles the value.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEt)).Single(Function(x) x.Name = NameOf(DESCRIPTION)),
                                               value,
                                               Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Kept in step in both branches, as for SHORT_DESC_COMPUTED.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

#Region " Language Entities"
    ''' <summary>
    ''' Delegate for updating language entity.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Gets the language entities child collection.
    ''' </summary>
    ''' <remarks>Used to set the language instances that are not loaded from the database.</remarks>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList returns a new list. Adding to or removing from the result does not change
            ' RndvEtLang, so use AttachLanguageEntity to add instances.
            Return RndvEtLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Attaches the specified language entity to the main entity.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        ' A Nothing entity is ignored rather than added to the collection.
        If aLangEntity Is Nothing Then
            Return
        End If
        ' The cast throws InvalidCastException for any ILanguageEntity that is not an RndvEtLang.
        RndvEtLang.Add(CType(aLangEntity, RndvEtLang))
    End Sub
    ''' <summary>
    ''' Attaches the specified language entity to the main entity.
    ''' </summary>
    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        AttachLanguageEntity(aLangEntity)
    End Sub

#End Region
#End Region

#Region "Simple properties"
    ''' <summary>
    ''' Gets or sets the Entity TYPE ID
    ''' </summary>
    ' The ET column; ID is the same value under the name the interfaces use.
    Public Property ET As Decimal
        Get
            Return ID
        End Get
        Set(value As Decimal)
            ID = value
        End Set
    End Property
    <EntityKey(1)>
    Public Property ID As Decimal Implements IConfEntityWithNumericId.ID

    ''' <summary>
    ''' Gets or sets the Version Number
    ''' </summary>
    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

    ''' <summary>
    ''' This is the backing value returned by SHORT_DESC while a language delegate is attached.
    ''' </summary>
    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' Gets or sets Computed Short Description
    ''' </summary>
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' This is the backing value returned by SHORT_DESC when no language delegate is attached.
    ''' </summary>
    Private _SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Gets or sets Main short description.
    ''' </summary>
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' This is the backing value returned by DESCRIPTION while a language delegate is attached.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' Gets or sets Computed Long Name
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

    ''' <summary>
    ''' This is the backing value returned by DESCRIPTION when no language delegate is attached.
    ''' </summary>
    Private _DESCRIPTION_MAIN As String
    ''' <summary>
    ''' Gets or sets Main long name.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets Effective From
    ''' </summary>
    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    ''' <summary>
    ''' Gets or sets Effective Till
    ''' </summary>
    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    ''' <summary>
    ''' Gets or sets the Effective IP Entity
    ''' </summary>
    Public Property EV_IP As Decimal

    ''' <summary>
    ''' Gets or sets the Effective IP Entity Version
    ''' </summary>
    Public Property EV_IP_VERSION As Decimal

    ''' <summary>
    ''' Gets or sets the Lifecycle Entity Numeric ID
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    ''' <summary>
    ''' Gets or sets the Lifecycle Entity Version
    ''' </summary>
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    ''' <summary>
    ''' Gets or sets the Status Set Numeric ID
    ''' </summary>
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    ''' <summary>
    ''' This string is the stored form of ACTIVE. The protected setter leaves writes to this class
    ''' and subclasses, and other code goes through the typed ACTIVE property.
    ''' </summary>
    Private _ACTIVE_STR As String
    ''' <summary>
    ''' Gets or sets ACTIVE
    ''' </summary>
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
    ''' Gets or sets ACTIVE
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' The value is converted from the stored string on every read, so it always reflects
            ' ACTIVE_STR.
            Return ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ' The enum is written back as its description string, which is the form
            ' ConvertNullableBool reads.
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' This string is the stored form of ALLOW_MODIFY.
    ''' </summary>
    Private _ALLOW_MODIFY_STR As String
    ''' <summary>
    ''' Gets or sets if the entity TYPE can be modified
    ''' D -> Only data for operation
    ''' R -> Only relations
    ''' DR -> Data and Relations
    ''' </summary>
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
    ''' Gets or sets if the entity TYPE can be modified
    ''' D -> Only data for operation
    ''' R -> Only relations
    ''' DR -> Data and Relations
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' This reads the stored string, which holds the description of an AllowModify value,
            ' such as D, R or DR per the summary.
            Return ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ' The enum is stored as its description, which is the same text ConvertAllowModify
            ' expects on read.
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' This string is the stored form of LOG_HS.
    ''' </summary>
    Private _LOG_HS_STR As String
    ''' <summary>
    ''' Gets or sets LOG_HS
    ''' </summary>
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
    ''' Gets or sets LOG_HS
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            ' This is stored as the description string, matching what ConvertNullableBool reads in
            ' the getter.
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Lifecycle Entity Numeric ID
    ''' </summary>
    Public Property SCHEV_LC As Decimal?

    ''' <summary>
    ''' Gets or sets the Lifecycle Entity Version
    ''' </summary>
    Public Property SCHEV_LC_VERSION As Decimal?

    ''' <summary>
    ''' Gets or sets the object color.
    ''' </summary>
    Public Property COLOR As String

    ''' <summary>
    ''' Gets or sets the numeric key of entity, which is unique across all versions.
    ''' </summary>
    <EntityKey(2)>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    ''' <summary>
    ''' This string is the stored form of TRANSFERRED.
    ''' </summary>
    Private _TRANSFERRED_STR As String
    ''' <summary>
    ''' Gets or sets if the entity TYPE has been transferred
    ''' </summary>
    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(ByVal value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets if the entity TYPE has been transferred
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            ' This is stored as the description string and read back through ConvertNullableBool.
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' This string is the stored form of AR, and it is shared with the
    ''' IEntityWithAccessRights.AccessRight member.
    ''' </summary>
    Private _AR_STR As String
    ''' <summary>
    ''' Gets or sets the AR of the entity.
    ''' </summary>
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
    ''' Gets or sets the AR of the entity.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            ' This is converted from AR_STR on every read, and the setter stores the enum
            ' description.
            Return ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

#Region "Lifecycle Status and Versioning Properties"
    ''' <summary>
    ''' This stays Nothing until LifeCycleEvaluationPath is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    ''' <summary>
    ''' Gets evaluation path
    ''' </summary>
    ''' <remarks>Evaluation path contains IDs of Relation that should be evaluated in order to find the path leading to reference implementation point.</remarks>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first read and the same instance is returned afterwards.
            ' Callers therefore never get Nothing, and they all change one shared list.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the type of related context entity.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once the stored value equals the ENTITY_STRUCTURE description, later assignments are
            ' ignored, so that context type cannot be overwritten. A Nothing value compares as an
            ' empty string here, so the first assignment on a new instance always goes through.
            If mWHAT <> Global.RnD.Common.Enums.What.ENTITY_STRUCTURE.GetDescription Then mWHAT = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets value that stores the WHAT column value in relations view.
    ''' </summary>
    ''' <value>The what description.</value>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' Gets or sets the status change sequence of transition.
    ''' </summary>
    ''' <value>The transition sequence value.</value>
    ''' <remarks>Sequence of transition event number. Lower value mean earlier transition.</remarks>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' Gets or sets the status change sequence of event.
    ''' </summary>
    ''' <value>The event sequence value.</value>
    ''' <remarks>Sequence of transition event number. Lower value mean earlier event.</remarks>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region

#End Region

#Region "Auditing"

    ''' <summary>
    ''' Flag that indicates whether the entity history is enabled or not.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Gets the underlying auditable entity.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity audits itself, so history settings such as EnableHistory are read from
            ' this same instance.
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation properties"
    <AccessRightObject, ConfigurationalAccessRightObject>
    Public Overridable Property RndvEtAc As ICollection(Of RndvEtAc)

    Public Overridable Property RndvEtLang As ICollection(Of RndvEtLang)

    Public Overridable Property RndvEtAu As ICollection(Of RndvEtAu)

    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvSchEv As ICollection(Of RndvSchEv)
#End Region

#Region "Miscellaneous properties and methods"
    ''' <summary>
    ''' Overrides default "ToString()" implementation using <see cref="RnDConnection.GetStringFunction(Object)"/> function.
    ''' </summary>
    ''' <returns>The string representing the object.</returns>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class
