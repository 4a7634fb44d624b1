' Defines an Entity Framework-style entity for an object typed as a specification, with its key
' columns, scalar fields, flag columns and navigation collections. It implements the shared
' language, audit, lifecycle, access-right and status interfaces over those same fields. Each
' enum-typed flag is a view over a string backing property: reads parse the string and writes
' store the enum's description text. DESCRIPTION switches between a plain column and a language
' delegate, depending on whether that delegate has been attached. The constructor pre-creates
' every collection navigation, so a new instance can take children before any loading happens.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

''' <summary>
''' The history attributes pair this entity with RndvSpHs and RndvSpHsDetails as its history record
''' types.
''' </summary>
<ObjectType(ObjectType.Specification, 62)>
<HistoryTable(GetType(RndvSpHs))>
<HistoryDetails(GetType(RndvSpHsDetails))>
Public Class RndvSp
    Inherits BaseEntity
    Implements IHasLanguageEntity

    Implements IEventRules
    Implements IUiSynchronizable
    Implements IEntityWithAccessRights

    Implements IHasAuditableEntity
    Implements RnD.Common.History.IAuditable

    Implements IHasDescriptions

    Implements IEntityWithLifecycle
    Implements IDeactivatableEntity
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IEntityWithLastComment
    Implements IHasLastStatusChange
    Implements IStatusChangingEntity
    Implements IAssignableToWorkspace

    ''' <summary>
    ''' All fourteen collection navigations start as empty HashSets, so code such as
    ''' AttachLanguageEntity can call Add on a new instance without a null check.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.RndvSpAc = New HashSet(Of RndvSpAc)()
        Me.RndvSpAu = New HashSet(Of RndvSpAu)()
        Me.RndvSpLang = New HashSet(Of RndvSpLang)()
        Me.RndvSpIcs = New HashSet(Of RndvSpIc)()
        Me.RndvSpApproval = New HashSet(Of RndvSpApproval)()
        Me.RndvSpSsApproval = New HashSet(Of RndvSpSsApproval)()
        Me.RndvEn = New HashSet(Of RndvEn)()
        Me.RndvSpIi = New HashSet(Of RndvSpIi)()
        ' ChildSpecs and ParentSpecs both hold RndvSpSp link rows, one collection for each
        ' direction of the link.
        Me.ChildSpecs = New HashSet(Of RndvSpSp)()
        Me.ParentSpecs = New HashSet(Of RndvSpSp)()
        Me.RndvSpIiComp = New HashSet(Of RndvSpIiComp)
        Me.RndvSpIiCompAu = New HashSet(Of RndvSpIiCompAu)
        Me.RndvSpIiPpsgRow = New HashSet(Of RndvSpIiPpsgRow)
        Me.RndvBomImplosion = New HashSet(Of RndvBomImplosion)
    End Sub

#Region "IEntityWithAccessRights"
    ''' <summary>
    ''' Goes through AR, so the value is kept in AR_STR as the access right's description string.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Me.AR
        End Get
        Set(value As AccessRight)
            Me.AR = value
        End Set
    End Property
    Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Returns a new list each call, so adding to or removing from the result leaves
            ' RndvSpAc unchanged.
            Return Me.RndvSpAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

#End Region

#Region "IHasLanguageEntity"

    ''' <summary>
    ''' Property containing the computed description to specific language
    ''' </summary>
    ''' <returns>A string representing the computed desicription</returns>
    ''' <remarks>Works in conjunction with <see cref="IHasLanguageEntity.UpdateLanguageInstanceDelegate"/> delegate. <see cref="EdmEntity.AddLanguageInstance"/></remarks>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' When a language delegate is attached, the value last assigned through the setter is
            ' returned instead of the DESCRIPTION_MAIN column.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DESCRIPTION_COMPUTED
            Else
                Return Me.DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalized, so "" and "   " are both passed on and stored as Nothing
            ' rather than as whitespace.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the metadata entry named DESCRIPTION among RndvSp's localizable
                ' properties; Single throws if no entry or more than one entry matches. The
                ' delegate receives that entry, the value and this entity.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvSp)).Single(Function(x) x.Name = NameOf(Me.DESCRIPTION)), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If
            ' Runs in both branches, so the getter returns the new value immediately whichever
            ' storage path was taken.
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from serialization; while it is Nothing, DESCRIPTION behaves as a plain column over
    ''' DESCRIPTION_MAIN.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' This method will attach a language entity to Language View. Used while entities are being loaded by IRD
    ''' </summary>
    ''' <param name="aLangEntity"></param>
    ''' <remarks></remarks>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        ' A null entity is silently ignored instead of being added.
        If aLangEntity Is Nothing Then
            Return
        End If
        ' DirectCast throws InvalidCastException for any other ILanguageEntity type; adding the
        ' same instance twice leaves the HashSet with a single copy.
        Me.RndvSpLang.Add(DirectCast(aLangEntity, RndvSpLang))
    End Sub

    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        Me.AttachLanguageEntity(aLangEntity)
    End Sub

    ''' <summary>
    ''' Like the access-rights view, this returns a copied list, so changes to it do not reach
    ''' RndvSpLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvSpLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

#End Region

#Region "System attributes"

    ''' <summary>
    ''' SP and SP_VERSION carry EntityKey orders 1 and 3.
    ''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal
    <Filterable>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC


    Public Property SP_VALUE As String
    <EntityKey(3)>
    <Filterable>
    Public Property SP_VERSION As Decimal

    ''' <summary>
    ''' The setter is Protected, so outside derived types only the DESCRIPTION setter writes this
    ''' value.
    ''' </summary>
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

    <Filterable>
    Public Property LAST_STATUS_CHANGE As DateTimeOffset? Implements IHasLastStatusChange.LAST_STATUS_CHANGE

    <Filterable>
    Public Property CREATED_BY As Decimal?
    <Filterable>
    Public Property CREATED_ON As DateTimeOffset?

    Public Property FR As Decimal
    Public Property FR_VERSION As Decimal
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

    <Filterable>
    Public Property STYPE As Decimal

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
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' No enum state is kept; each read parses ALLOW_MODIFY_STR through ConvertAllowModify, and
    ''' each write replaces the string with the value's description.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set
            ALLOW_MODIFY_STR = Value.GetDescription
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
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Same string-backed pattern: ACTIVE_STR holds the NullableBool's description and is converted
    ''' back on every read.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IEntityWithLifecycle.ACTIVE
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set
            ACTIVE_STR = Value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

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
    ''' AR is also the target of the explicit IEntityWithAccessRights.AccessRight property, so both
    ''' names read and write AR_STR.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set
            AR_STR = Value.GetDescription
        End Set
    End Property
    <Filterable>
    Public Property CONTEXT As Decimal?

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
    ''' LOG_HS uses the same NullableBool-over-string pattern as ACTIVE.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set
            LOG_HS_STR = Value.GetDescription
        End Set
    End Property
    Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    Private _ALLOW_ANY_IP_STR As String
    <Obsolete>
    Public Property ALLOW_ANY_IP_STR As String
        Get
            Return _ALLOW_ANY_IP_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_IP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' ALLOW_ANY_IP uses the same NullableBool-over-string pattern, backed by ALLOW_ANY_IP_STR.
    ''' </summary>
    Public Property ALLOW_ANY_IP As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
        End Get
        Set
            ALLOW_ANY_IP_STR = Value.GetDescription
        End Set
    End Property

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Private _HAS_ADHOC_APPROVAL_STR As String
    <Obsolete>
    Public Property HAS_ADHOC_APPROVAL_STR As String
        Get
            Return _HAS_ADHOC_APPROVAL_STR
        End Get
        Protected Set(value As String)
            _HAS_ADHOC_APPROVAL_STR = value
        End Set
    End Property
    ''' <summary>
    ''' HAS_ADHOC_APPROVAL uses the same pattern, backed by HAS_ADHOC_APPROVAL_STR.
    ''' </summary>
    Public Property HAS_ADHOC_APPROVAL As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(HAS_ADHOC_APPROVAL_STR)
        End Get
        Set
            HAS_ADHOC_APPROVAL_STR = Value.GetDescription
        End Set
    End Property

    Public Property MA As Decimal

    'Computed from Lifecycle class when linked to the entity
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IStatusChangingEntity.LifeCycleEvaluationPath
        Get
            ' Created lazily, so the property never returns Nothing; because there is no setter,
            ' callers fill the returned list in place.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <summary>
    ''' WHAT is kept in the private mWHAT so the setter can guard changes to it.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the ObjectCreated description, later assignments are ignored. For
            ' example, setting ObjectCreated and then another value leaves ObjectCreated in place.
            ' The initial Nothing compares as an empty string in Visual Basic, so the first
            ' assignment goes through.
            If mWHAT <> Common.Enums.What.ObjectCreated.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Property containing the EnableHistory flag to this specific _specification
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>When EnableHistory flag is set to true automatically history is created after saveChanges method. <see cref="EdmEntity.OnSavingChanges"/></remarks>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is itself the auditable object, so this returns the same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As RnD.Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Descript Navigations"

    ''' <summary>
    ''' Marked as the access-rights collection; it is also the source for
    ''' IEntityWithAccessRights.AccessRights.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvSpAc As ICollection(Of RndvSpAc)
    Public Overridable Property RndvSpAu As ICollection(Of RndvSpAu)
    Public Overridable Property RndvSpLang As ICollection(Of RndvSpLang)
    Public Overridable Property RndvSpIcs As ICollection(Of RndvSpIc)
    Public Overridable Property RndvStype As RndvStype
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvSs As RndvSs
    <ConfigurationalObject>
    Public Overridable Property RndvFr As RndvFr
    Public Overridable Property RndvContext As RndvContext
    Public Overridable Property RndvSpContext As RndvSpContext
    Public Overridable Property RndvSpApproval As ICollection(Of RndvSpApproval)
    Public Overridable Property RndvSpSsApproval As ICollection(Of RndvSpSsApproval)

    Public Overridable Property RndvEn As ICollection(Of RndvEn)
    Public Overridable Property RndvSpIi As ICollection(Of RndvSpIi)
    Public Overridable Property ChildSpecs As ICollection(Of RndvSpSp)
    Public Overridable Property ParentSpecs As ICollection(Of RndvSpSp)
    Public Overridable Property RndvSpIiComp As ICollection(Of RndvSpIiComp)
    Public Overridable Property RndvSpIiCompAu As ICollection(Of RndvSpIiCompAu)
    Public Overridable Property RndvSpIiPpsgRow As ICollection(Of RndvSpIiPpsgRow)
    Public Overridable Property RndvBomImplosion As ICollection(Of RndvBomImplosion)
    Public Overridable Property RndvUs As RndvUs
    Public Overridable Property RndvMaterial As RndvMaterial
#End Region

    ''' <summary>
    ''' Delegates text formatting to RnDConnection.GetStringFunction, passing this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
