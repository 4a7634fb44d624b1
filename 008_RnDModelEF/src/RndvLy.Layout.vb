Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Layout entity with lifecycle, versioning, workspace and transfer state. The attributes link
''' it to its history types, RndvLyHs and RndvLyHsDetails.
''' </summary>
<Attributes.ObjectType(RnD.Common.Enums.ObjectType.Layout, 28)>
<HistoryTable(GetType(RndvLyHs))>
<HistoryDetails(GetType(RndvLyHsDetails))>
Public Class RndvLy
    Inherits BaseEntity
    Implements IHasLanguageEntity,
           IHasDescriptions,
           IEntityWithLifecycle,
           IAuditable,
           IHasAuditableEntity,
           IConfigurationalEntityWithVersioning,
           IDeactivatableEntity,
           ITransferableEntityWithVersioning,
           IHasSequence,
           IEntityWithEffectiveDates,
           IConfEntityWithNumericId,
           IStatusChangingEntity,
           IStatusChangingConfigurationEntity,
           IAssignableToWorkspace

    ''' <summary>
    ''' Every collection starts empty, so a new layout can take details, BOM header details,
    ''' translations and links without null checks.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
    Public Sub New()
        Me.RndvLyDetails = New HashSet(Of RndvLyDetails)
        Me.RndvLyBomHeaderDetails = New HashSet(Of RndvLyBomHeaderDetails)
        Me.RndvLyLang = New HashSet(Of RndvLyLang)
        Me.RndvIePp = New HashSet(Of RndvIePp)
        Me.RndvIeLy = New HashSet(Of RndvIeLy)
    End Sub

#Region "Text Properties"


#Disable Warning BC42304
    <IgnoreTrack>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The source depends on whether a delegate is present: the computed value while a
            ' language delegate is attached, the main field otherwise.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only text becomes Nothing before either store is written.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            ' Delegate mode hands the value to the language layer and leaves SHORT_DESC_MAIN
            ' unchanged. Single throws unless the metadata cache has exactly one SHORT_DESC
            ' entry for RndvLy.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLy").Single(Function(x As PropertyInfo) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' This is written in both branches so the delegate-mode getter returns what was
            ' last set.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
#Enable Warning BC42304

#End Region

#Region "Language Instances"

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh list, so changes to it do not reach RndvLyLang.
            Return RndvLyLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored. Other arguments must be RndvLyLang instances, or the conversion on
    ''' Add fails at runtime.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvLyLang.Add(aLangEntity)
        End If
    End Sub

#End Region

#Region "Type Specifics"

    ''' <summary>
    ''' Raw stored text of the layout type. LY_TP is the typed view over it.
    ''' </summary>
    Private _LY_TP_STR As String

    <Obsolete()>
    Public Property LY_TP_STR As String
        Get
            Return _LY_TP_STR
        End Get
        Protected Set(value As String)
            _LY_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the enum's description and the getter parses it back. A LayoutType
    ''' round-trips only if ConvertLayoutType accepts every description that GetDescription
    ''' produces.
    ''' </summary>
    Public Property LY_TP As LayoutType
        Get
            Return EdmFunctions.ConvertLayoutType(LY_TP_STR)
        End Get
        Set(value As LayoutType)
            LY_TP_STR = value.GetDescription()
        End Set
    End Property

#End Region

#Region "Entity Key"

    Private _LY As Decimal
    Public Property LY As Decimal
        Get
            Return _LY
        End Get
        Set(value As Decimal)
            _LY = value
        End Set
    End Property

    ''' <summary>
    ''' This is key position 3 and the only key part declared on this class. The value is kept
    ''' in _LY.
    ''' </summary>
    <EntityKey(3)>
    Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _LY
        End Get
        Set(value As Decimal)
            _LY = value
        End Set
    End Property


#End Region

#Region "Text Properties Main"

#Disable Warning BC42304
    Private _SHORT_DESC_COMPUTED As String

    ''' <summary>
    ''' Obsolete turns direct use elsewhere into a compiler warning. SHORT_DESC decides whether
    ''' this field or SHORT_DESC_MAIN is current.
    ''' </summary>
    <Obsolete()>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String

    <Obsolete()>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
#Enable Warning BC42304
#End Region

#Region "Element Properties Main"

    ''' <summary>
    ''' Current element's version.
    ''' </summary>
    ''' <remarks>DB Implementation: DECIMAL(3,0) (Numeric)</remarks>
    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

    ''' <summary>
    ''' Current element's start date of validity period.
    ''' </summary>
    ''' <remarks>DB Implementation: TIMESTAMP</remarks>
    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    ''' <summary>
    ''' Current element's end date of validity period.
    ''' </summary>
    ''' <remarks>DB Implementation: TIMESTAMP</remarks>
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

#End Region

#Region "Element Properties Level 2"
#Disable Warning BC42304
    Private _LOG_HS_STR As String

    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as the description text of a NullableBool and converted back on
    ''' every read. ALLOW_MODIFY, ACTIVE and TRANSFERRED below follow the same pattern.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    <Obsolete()>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Flag to determine if an entity of a workspace can be changed or not
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' Nothing is cached, so the result always reflects the current ALLOW_MODIFY_STR,
            ' whoever assigned it.
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String

    <Obsolete()>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Flag to store whether this element is active or inactive.
    ''' </summary>
    ''' <remarks>DB Implementation: INT (Numeric) (0/1)</remarks>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Current element's lifecycle state.
    ''' </summary>
    ''' <remarks>DB Implementation: INT (Numeric)</remarks>
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

    ''' <summary>
    ''' Current element's lifecycle version.
    ''' </summary>
    ''' <remarks>DB Implementation: NUMERIC(3,0)</remarks>
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

    ''' <summary>
    ''' Current element's status.
    ''' </summary>
    ''' <remarks>DB Implementation: INT (Numeric)</remarks>
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    Private _TRANSFERRED_STR As String

    <Obsolete()>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Flag that keeps the status if the element was transferred from integration environment into main environment
    ''' </summary>
    ''' <remarks>DB Implementation: INT (Numeric) (0/1)</remarks>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

#Enable Warning BC42304
#End Region

#Region "Element Properties Level 3"


    ''' <summary>
    ''' Unique element identifier.
    ''' </summary>
    ''' <remarks>DB Implementation: TIMESTAMP</remarks>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    ''' <summary>
    ''' String storing evaluated lifecycle states path.
    ''' </summary>
    ''' <remarks>DB Implementation: NVARCHAR(1000)</remarks>
    <IgnoreSerializationAttribute()>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first read, so callers never see Nothing and can add to
            ' it directly.
            If (Me.mLifeCycleEvaluationPath Is Nothing) Then
                Me.mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))
            End If
            Return Me.mLifeCycleEvaluationPath
        End Get
    End Property
    ''' <summary>
    ''' This field is excluded from serialization. After deserialization the path starts empty
    ''' again on first access.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) = Nothing

    ''' <summary>
    ''' Current element's type (general, feature, interface, ...).
    ''' </summary>
    ''' <remarks>DB Implementation: INT (Numeric)</remarks>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Node description it is locked, and later assignments,
            ' including Nothing, are ignored. While it holds anything else, any value can be
            ' set, Node included.
            If (Not (mWHAT = RnD.Common.Enums.What.Node.GetDescription())) Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    <IgnoreTrack()>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION


    ''' <summary>
    ''' Current element's transfer sequence.
    ''' </summary>
    ''' <remarks>DB Implementation: TIMESTAMP</remarks>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' Current element's LC evaluated sequence.
    ''' </summary>
    ''' <remarks>DB Implementation: NUMERIC(17,0)</remarks>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region

#Region "History: Auditable Element"

    ''' <summary>
    ''' This starts True on every new instance, so only an explicit assignment turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The layout is its own auditable entity, so code reaching it through
            ' IHasAuditableEntity sees this same instance's EnableHistory.
            Return Me
        End Get
    End Property

#End Region

#Disable Warning BC42304

#Region "Relationships"

    ''' <summary>
    ''' Access to children of type 'RndvLyDetails' of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvLyDetails As ICollection(Of RndvLyDetails)

    ''' <summary>
    ''' Access to children of type 'RndvLyBomHeaderDetails' of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvLyBomHeaderDetails As ICollection(Of RndvLyBomHeaderDetails)

    ''' <summary>
    ''' Access to the parent 'RndvSs'  of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvSs As RndvSs

    ''' <summary>
    ''' Access to parents of type 'RndvIeLy' of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvIeLy As ICollection(Of RndvIeLy)

    ''' <summary>
    ''' Access to the parent 'RndvLc'  of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' Access to some translatable text properties via 'Language' to the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvLyLang As ICollection(Of RndvLyLang)

    ''' <summary>
    ''' Access to the parent 'RndvLyTypes'  of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvLyTypes As RndvLyTypes

    ''' <summary>
    ''' Access to parents of type 'RndvIePp' of the current 'RndvLy' element.
    ''' </summary>
    Public Overridable Property RndvIePp As ICollection(Of RndvIePp)

#End Region

#Enable Warning BC42304

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
