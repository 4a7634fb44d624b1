' Defines an Entity Framework entity whose localizable descriptions, flag values and audit marker
' go through wrapper properties rather than being stored directly. SHORT_DESC and DESCRIPTION
' switch between a main property and a computed copy depending on whether a language-instance
' delegate is assigned, and they pass writes to that delegate along with the matching
' PropertyInfo. Flag properties such as ACTIVE or LOG_HS are kept as description strings in
' protected-set _STR properties and converted back to enums on each read. The constructor turns
' history on and creates empty child collections, and the class attributes link it to its history
' types.
Option Strict On

Imports System.Reflection
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
'''** Toolkit
'''اطلاعات و نسخه های تولیدی جعبه ابزار
'''</summary>
<ObjectType(ObjectType.Task, 70)>
<HistoryTable(GetType(RndvTkHs))>
<HistoryDetails(GetType(RndvTkHsDetails))>
Public Partial Class RndvTk
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable, IHasAuditableEntity,
        IConfigurationalEntityWithVersioning, IDeactivatableEntity, ITransferableEntityWithVersioning, IHasSequence, IEntityWithEffectiveDates,
        IConfEntityWithNumericId, IStatusChangingEntity, IStatusChangingConfigurationEntity, IAssignableToWorkspace, IEntityWithLastComment

    ''' <summary>
    ''' Starts with history enabled and empty child collections, so language rows or details can be
    ''' added to a new instance before anything is loaded.
    ''' </summary>
    Public Sub New()  ' Constructor
        ' The field is cleared here, and LifeCycleEvaluationPath creates the list on first read.
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True
        Me.RndvTkDetails = New HashSet(Of RndvTkDetails)()
        Me.RndvTkLang = New HashSet(Of RndvTkLang)()
    End Sub

    ''' <summary>
    ''' Private, yet settable through IHasLanguageEntity.UpdateLanguageInstanceDelegate, and
    ''' excluded from serialization by its attribute; whether it holds a value decides which backing
    ''' property SHORT_DESC and DESCRIPTION read and write.
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' When a delegate is assigned, the value last set on this instance comes from the
            ' computed copy instead of the main property.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set
            ' Blank or whitespace input such as "  " is stored as Nothing, so empty descriptions
            ' are never kept as strings.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the one PropertyInfo named SHORT_DESC from the cached
                ' localizable properties of RndvTk; Single throws if that list has none or more
                ' than one with this name.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvTk").Single(Function(x As PropertyInfo) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' This runs in both branches, so the computed copy always holds the last assigned
            ' value, even when no delegate exists.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same routing as SHORT_DESC, applied to the DESCRIPTION pair of backing properties.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvTk").Single(Function(x As PropertyInfo) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Cast and ToList build a new list, so adding to or removing from the returned
            ' collection does not change RndvTkLang.
            Return Me.RndvTkLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored, and any object other than an RndvTkLang makes CType throw
        ' InvalidCastException.
        If aLangEntity IsNot Nothing Then Me.RndvTkLang.Add(CType(aLangEntity, RndvTkLang))
    End Sub

    Public Property TK_TP As String

    Public Property TK As Decimal
    ''' <summary>
    ''' ID reads and writes _TK, the backing field the compiler generates for the auto-property TK,
    ''' so ID and TK always hold the same number; setting ID to 5 makes TK 5.
    ''' </summary>
    <EntityKey(2)>
    Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _TK
        End Get
        Set(ByVal value As Decimal)
            _TK = value
        End Set
    End Property

    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    Private _DESCRIPTION_COMPUTED As String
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

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    Private _LOG_HS_STR As String
    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The value is stored as the enum's description text in LOG_HS_STR and converted back by
    ''' EdmFunctions on every read; ALLOW_MODIFY, ACTIVE and TRANSFERRED use the same string-backed
    ''' pattern.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set
            LOG_HS_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete> Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Follows the LOG_HS pattern but converts through ConvertAllowModify, and it is also the value
    ''' exposed to lifecycle code through IEntityWithLifecycle.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set
            ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete> Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' Holds the value SHORT_DESC returns while a language delegate is assigned; the protected
    ''' setter means outside code changes it only through SHORT_DESC.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Holds the value SHORT_DESC reads and writes when no language delegate is assigned.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    Private _TRANSFERRED_STR As String
    <Obsolete> Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(ByVal value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set
            TRANSFERRED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
    Public Property SQLTEXT As String
    Public Property US As Nullable(Of Decimal)

    ''' <summary>
    ''' The list is created lazily so callers never receive Nothing, even though the constructor
    ''' clears the field.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Backing value for WHAT, which the setter's guard compares against before overwriting.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Set
            ' Once WHAT holds the description of What.Delete, every later assignment is
            ' ignored, so that marker cannot be overwritten on this instance.
            If mWHAT = EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.Delete) Then Exit Property
            mWHAT = Value
        End Set
        Get
            Return mWHAT
        End Get
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own auditable record, so audit code that reaches it through
    ''' IHasAuditableEntity works on this same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The navigation properties are Overridable so Entity Framework can use proxy types that
    ''' override them, for example for lazy loading.
    ''' </summary>
    Public Overridable Property RndvTkDetails As ICollection(Of RndvTkDetails)
    Public Overridable Property RndvTkLang As ICollection(Of RndvTkLang)
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvTkTypes As RndvTkTypes

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction rather than from the fields of
        ' this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
