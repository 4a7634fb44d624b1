' RndvDc is a data entity for a versioned document record, keyed by DC and VERSION, that exposes
' its stored columns through the platform's access-right, language, lifecycle, audit and transfer
' interfaces. Flag-like columns are kept as text in Protected-set *_STR properties and exposed as
' enum values that convert on every read and write. DESCRIPTION switches between a main and a
' computed value depending on whether a language delegate has been set, and language rows are
' reached through RndvDcLang. The constructor fills every collection navigation property with an
' empty HashSet, so the members that read those collections can use them straight away.
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums

<Attributes.ObjectType(ObjectType.Document, 10)>
<Attributes.HistoryTable(GetType(RndvDcHs))>
<Attributes.HistoryDetails(GetType(RndvDcHsDetails))>
    Partial Public Class RndvDc
        Inherits BaseEntity
        Implements IEntityWithAccessRights
        Implements IHasLanguageEntity
        Implements IHasDescriptions
        Implements IEntityWithLifecycle
        Implements IAuditable
        Implements IHasAuditableEntity
        Implements IDeactivatableEntity
        Implements ITransferableEntityWithoutVersioning
        Implements IHasSequence
        Implements IEntityWithEffectiveDates
        Implements IStatusChangingEntity
        Implements IEntityWithLastComment
        Implements ISupportsOperationalDeactivating
        Public Sub New()
            MyBase.New

            ' Each collection gets an empty set here, so AccessRights, LanguageView and
            ' AttachLanguageEntity can call Cast or Add on a new entity without a null check.
            Me.RndvDcAc = New HashSet(Of RndvDcAc)
            Me.RndvScPaDc = New HashSet(Of RndvScPaDc)
            Me.RndvDcLang = New HashSet(Of RndvDcLang)
            Me.RndvStDc = New HashSet(Of RndvStDc)
            Me.RndvEqDc = New HashSet(Of RndvEqDc)
            Me.RndvMtDc = New HashSet(Of RndvMtDc)
            Me.RndvCmDc = New HashSet(Of RndvCmDc)
            Me.RndvDcAu = New HashSet(Of RndvDcAu)
            Me.RndvScIiDc = New HashSet(Of RndvScIiDc)
            Me.RndvScMeCellDc = New HashSet(Of RndvScMeCellDc)
            Me.RndvPlIiDc = New HashSet(Of RndvPlIiDc)
            Me.RndvRqIiDc = New HashSet(Of RndvRqIiDc)
            Me.RndvSchEvIiDc = New HashSet(Of RndvSchEvIiDc)
            Me.RndvWfIiDc = New HashSet(Of RndvWfIiDc)
            Me.RndvWsIiDc = New HashSet(Of RndvWsIiDc)
            Me.RndvSpIiDc = New HashSet(Of RndvSpIiDc)
            Me.RndvIpIeDc = New HashSet(Of RndvIpIeDc)
            Me.RndvMtCellDc = New HashSet(Of RndvMtCellDc)
        End Sub


#Region "FIELDS"
        ''' <summary>
        ''' This is a pass-through to AR, so the value is actually held as text in AR_STR and
        ''' converted on each access.
        ''' </summary>
        Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
            Get
                Return AR
            End Get
            Set(value As AccessRight)
                AR = value
            End Set
        End Property

        ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
            Get
                ' ToList builds a new list on each call, so adding to or removing from the result
                ' does not change RndvDcAc.
                Return Me.RndvDcAc.Cast(Of IAccessRightEntity).ToList
            End Get
        End Property

        Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
            Get
                ' Once a language delegate is set, reads come from DESCRIPTION_COMPUTED, which the
                ' setter below keeps in step with the last value written; without a delegate, the
                ' stored main column is returned.
                If UpdateLanguageInstanceDelegate IsNot Nothing Then
                    Return DESCRIPTION_COMPUTED
                Else
                    Return DESCRIPTION_MAIN
                End If
            End Get
            Set(value As String)
                ' Blank input is normalised, so an empty or whitespace-only description is stored
                ' as Nothing rather than as blank text.
                If String.IsNullOrWhiteSpace(value) Then value = Nothing
                If UpdateLanguageInstanceDelegate IsNot Nothing Then
                    ' Single throws unless the language cache lists exactly one localizable
                    ' "RndvDc" property named DESCRIPTION. The delegate receives that metadata,
                    ' the value and this entity, and DESCRIPTION_MAIN is left untouched on this
                    ' path.
                    UpdateLanguageInstanceDelegate.Invoke((From b In Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvDc") Where b.Name = NameOf(DESCRIPTION)).Single(), value, Me)
                Else
                    DESCRIPTION_MAIN = value
                End If
                ' This runs on both branches, so a later read through the delegate path returns
                ' exactly what was just set.
                DESCRIPTION_COMPUTED = value
            End Set
        End Property

        ''' <summary>
        ''' Because the property is Private but implements the interface member, it can only be set
        ''' or read through an IHasLanguageEntity reference.
        ''' </summary>
        <Attributes.IgnoreSerialization()>
        Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

        ''' <summary>
        ''' The result is a fresh list, so adding to it attaches nothing; new language rows must go
        ''' through AttachLanguageEntity.
        ''' </summary>
        Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
            Get
                Return Me.RndvDcLang.Cast(Of ILanguageEntity).ToList()
            End Get
        End Property

        Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
            ' A Nothing argument is ignored rather than added to the collection.
            If aLangEntity Is Nothing Then Return
            ' The argument is converted to RndvDcLang on Add, so the entity passed in must
            ' actually be an RndvDcLang instance.
            Me.RndvDcLang.Add(aLangEntity)
        End Sub
#End Region
#Region "SCALAR PROPERTIES"
        ''' <summary>
        ''' The ordinals in the EntityKey attributes order the composite key: DC first, then
        ''' VERSION.
        ''' </summary>
        <Attributes.EntityKey(1)>
        Public Property DC As Decimal

        <Attributes.EntityKey(2), Attributes.Filterable()>
        Public Property VERSION As Decimal

        Public Property DC_VALUE As String

        Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

        Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

        Private _DESCRIPTION_COMPUTED As String
        ''' <summary>
        ''' The Obsolete mark and Protected setter steer callers to DESCRIPTION, which decides which
        ''' of the two backing values is read or written.
        ''' </summary>
        <Obsolete()>
        Public Property DESCRIPTION_COMPUTED As String
            Get
                Return _DESCRIPTION_COMPUTED
            End Get
            Protected Set(value As String)
                _DESCRIPTION_COMPUTED = value
            End Set
        End Property

        Private _DESCRIPTION_MAIN As String
        <Obsolete()>
        Public Property DESCRIPTION_MAIN As String
            Get
                Return _DESCRIPTION_MAIN
            End Get
            Protected Set(value As String)
                _DESCRIPTION_MAIN = value
            End Set
        End Property


        <Attributes.Filterable()>
        Public Property CREATION_DATE As Nullable(Of DateTimeOffset)

        <Attributes.Filterable()>
        Public Property CREATED_BY As Nullable(Of Decimal)

        Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset) Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

        Public Property TOOLTIP As String

        <Attributes.Filterable()>
        Public Property URL As String

        Public Property DATA As Byte()

        Public Property LAST_CHECKOUT_BY As Nullable(Of Decimal)

        Public Property LAST_CHECKOUT_URL As String

        Public Property CHECKED_OUT As String

        Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

        Public Property DC_CLASS As String

        Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

        Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

        Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

        <Attributes.Filterable()>
        Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC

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
        ''' The text column is converted to a NullableBool on every read, and writes store the
        ''' enum's description text. A round trip therefore depends on ConvertNullableBool accepting
        ''' what GetDescription produces.
        ''' </summary>
        Property LOG_HS As NullableBool
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
            End Get
            Set(value As NullableBool)
                LOG_HS_STR = value.GetDescription
            End Set
        End Property

        Private _ALLOW_MODIFY_STR As String
        <Obsolete()> Property ALLOW_MODIFY_STR As String
            Get
                Return _ALLOW_MODIFY_STR
            End Get
            Protected Set(value As String)
                _ALLOW_MODIFY_STR = value
            End Set
        End Property
        ''' <summary>
        ''' This follows the same text-backed pattern, converted through ConvertAllowModify, and it
        ''' also serves as the lifecycle interface's ALLOW_MODIFY.
        ''' </summary>
        Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
            Get
                Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
            End Get
            Set(value As AllowModify)
                ALLOW_MODIFY_STR = value.GetDescription
            End Set
        End Property

        Private _ACTIVE_STR As String
        <Obsolete()> Property ACTIVE_STR As String
            Get
                Return _ACTIVE_STR
            End Get
            Protected Set(value As String)
                _ACTIVE_STR = value
            End Set
        End Property
        ''' <summary>
        ''' The deactivation interface's ACTIVE flag is stored as text in ACTIVE_STR, converted the
        ''' same way as LOG_HS.
        ''' </summary>
        Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
            End Get
            Set(value As NullableBool)
                ACTIVE_STR = value.GetDescription
            End Set
        End Property

        Private _AR_STR As String
        <Obsolete()> Property AR_STR As String
            Get
                Return _AR_STR
            End Get
            Protected Set(value As String)
                _AR_STR = value
            End Set
        End Property
        ''' <summary>
        ''' This is the single store behind the AccessRight interface property above. It is
        ''' converted through ConvertAccessRight and written back as the enum's description text.
        ''' </summary>
        Property AR As AccessRight
            Get
                Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
            End Get
            Set(value As AccessRight)
                AR_STR = value.GetDescription
            End Set
        End Property

        <Attributes.Filterable()>
        Property DC_TP As Decimal

        <Attributes.Filterable()>
        Property FL_TP As Decimal

        Property DATA_HASH As String

        Property UNIQUE_ID As Decimal

        ''' <summary>
        ''' Unlike the other text-backed columns, this one is a Protected auto-property with no
        ''' separate backing field.
        ''' </summary>
        <Obsolete()>
        Protected Property TRANSFERRED_STR As String

        ''' <summary>
        ''' The transfer interface reads and writes this flag through TRANSFERRED_STR, using the
        ''' same NullableBool conversion as ACTIVE.
        ''' </summary>
        Property TRANSFERRED As NullableBool Implements ITransferableEntityWithoutVersioning.TRANSFERRED
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
            End Get
            Set(value As NullableBool)
                TRANSFERRED_STR = value.GetDescription
            End Set
        End Property

        <Attributes.Filterable()>
        Property NAME As String

        Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

        Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
            Get
                ' The list is created lazily on first access and the same instance is returned
                ' afterwards, so callers build up the evaluation path by mutating this list; it is
                ' never Nothing to a reader.
                If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
                Return mLifeCycleEvaluationPath
            End Get
        End Property

        Dim mWHAT As String
        Property WHAT As String Implements IAuditable.WHAT
            Get
                Return mWHAT
            End Get
            Set(value As String)
                ' After WHAT holds the Deleted description, every later assignment is ignored. For
                ' example, setting Deleted and then a modified value leaves WHAT as Deleted.
                If mWHAT <> Global.RnD.Common.Enums.What.Deleted.GetDescription Then mWHAT = value
            End Set
        End Property

        Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

        Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

        Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region
#Region "NAVIGATION PROPERTIES"
        Public Overridable Property RndvSs As RndvSs

        <Attributes.AccessRightObject()>
        Public Overridable Property RndvDcAc As ICollection(Of RndvDcAc)

        Public Overridable Property RndvDcTp As RndvDcTp

        Public Overridable Property RndvFlTp As RndvFlTp

        Public Overridable Property RndvScPaDc As ICollection(Of RndvScPaDc)

        Public Overridable Property RndvDcLang As ICollection(Of RndvDcLang)

        Public Overridable Property RndvStDc As ICollection(Of RndvStDc)

        Public Overridable Property RndvEqDc As ICollection(Of RndvEqDc)

        Public Overridable Property RndvMtDc As ICollection(Of RndvMtDc)

        Public Overridable Property RndvUs As RndvUs

        Public Overridable Property RndvLc As RndvLc

        Public Overridable Property RndvCmDc As ICollection(Of RndvCmDc)

        Public Overridable Property RndvDcAu As ICollection(Of RndvDcAu)

        Public Overridable Property RndvScIiDc As ICollection(Of RndvScIiDc)

        Public Overridable Property RndvScMeCellDc As ICollection(Of RndvScMeCellDc)

        Public Overridable Property RndvPlIiDc As ICollection(Of RndvPlIiDc)

        Public Overridable Property RndvRqIiDc As ICollection(Of RndvRqIiDc)

        Public Overridable Property RndvSchEvIiDc As ICollection(Of RndvSchEvIiDc)

        Public Overridable Property RndvWfIiDc As ICollection(Of RndvWfIiDc)

        Public Overridable Property RndvWsIiDc As ICollection(Of RndvWsIiDc)

        Public Overridable Property RndvSpIiDc As ICollection(Of RndvSpIiDc)

        Public Overridable Property RndvIpIeDc As ICollection(Of RndvIpIeDc)

        Public Overridable Property RndvMtCellDc As ICollection(Of RndvMtCellDc)


#End Region
        ''' <summary>
        ''' History recording is on by default for each new instance and must be switched off
        ''' explicitly.
        ''' </summary>
        Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

        ''' <summary>
        ''' The entity is its own auditable object, so code working through IHasAuditableEntity sees
        ''' the same WHAT, TR_SEQ and EV_SEQ values held here.
        ''' </summary>
        ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
            Get
                Return Me
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' The display text is produced by the shared RnDConnection function rather than from
            ' fields chosen in this class.
            Return RnDConnection.GetStringFunction(Me)
        End Function
    End Class
