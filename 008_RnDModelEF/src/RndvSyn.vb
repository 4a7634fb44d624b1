' Holds one entity row whose short description and description can be localized through an
' attached delegate, alongside string-backed flags, effective dates and audit fields. When
' UpdateLanguageInstanceDelegate is set, the description setters pass each value to it together
' with that property's metadata from LanguageMetadataCache, and the getters read the COMPUTED
' copy. With no delegate, the same properties read and write the MAIN fields directly. Each
' enum-typed flag is a view over a string property, converted on every get and set, and the
' constructor creates the three related collections empty.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<Attributes.ObjectType(RnD.Common.Enums.ObjectType.Synonym, 69)>
<HistoryTable(GetType(RndvSynHs))>
<HistoryDetails(GetType(RndvSynHsDetails))>
Public Class RndvSyn
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, Common.History.IAuditable, IHasAuditableEntity, IDeactivatableEntity, ITransferableEntityWithoutVersioning, IHasSequence, IEntityWithEffectiveDates, IStatusChangingEntity, IAssignableToWorkspace

    ''' <summary>
    ''' Whitespace-only input is stored as Nothing. The setter always refreshes SHORT_DESC_COMPUTED
    ''' but writes SHORT_DESC_MAIN only when no delegate is attached, and the getter reads from the
    ''' side the setter used. Example: with a delegate set, assigning "Abc" invokes it with the
    ''' SHORT_DESC metadata and "Abc", leaves SHORT_DESC_MAIN unchanged, and a later read returns
    ''' "Abc" from SHORT_DESC_COMPUTED.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless LanguageMetadataCache lists exactly one localizable
                ' property named SHORT_DESC for RndvSyn, so renaming this property needs matching
                ' metadata.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSyn").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as SHORT_DESC: blank input becomes Nothing, the delegate decides whether
    ''' DESCRIPTION_MAIN is written, and DESCRIPTION_COMPUTED always holds the last assigned value.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSyn").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this switches SHORT_DESC and DESCRIPTION from direct MAIN storage to delegate-driven
    ''' updates. It is private, so outside code reaches it only through IHasLanguageEntity.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Builds a new list on every read, so adding to or removing from the result leaves RndvSynLang
    ''' unchanged; AttachLanguageEntity is the way to add rows.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvSynLang.Cast(Of ILanguageEntity)().ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any other entity is added to RndvSynLang, which the
    ''' constructor sets to a HashSet.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvSynLang.Add(aLangEntity)
        End If
    End Sub

    <EntityKey(1)>
    Public Property SY As Decimal

    ''' <summary>
    ''' Returned by SHORT_DESC while a delegate is attached. The protected setter means outside code
    ''' changes it only through SHORT_DESC.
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
    ''' <summary>
    ''' Used by SHORT_DESC when no delegate is attached; a delegate-driven set leaves it untouched.
    ''' </summary>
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
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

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
    ''' A typed view over ACTIVE_STR. Reads convert the stored string through EdmFunctions, and
    ''' writes store the value's GetDescription text, so the string is the only state kept.
    ''' </summary>
    <IgnoreSerialization>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = value.GetDescription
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
    ''' Uses the same string-backed conversion as ACTIVE, with the AllowModify converter.
    ''' </summary>
    <IgnoreSerialization>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
    Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset) Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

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
    ''' Uses the same string-backed NullableBool conversion as ACTIVE, stored in TRANSFERRED_STR.
    ''' </summary>
    <IgnoreSerialization>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property

    Public Overridable Property RndvSynLang As ICollection(Of RndvSynLang)
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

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
    ''' Converted from and to LOG_HS_STR on each access, like ACTIVE.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' Created on first read, so callers never receive Nothing. Every later read returns the same
    ''' list, which keeps entries added by earlier callers on this instance.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    ''' <summary>
    ''' Once WHAT holds the Delete description, later assignments are ignored, so a delete mark
    ''' cannot be replaced by another action.
    ''' </summary>
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Delete.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Overridable Property RndvRegSyn As ICollection(Of RndvRegSyn)
    Public Overridable Property RndvCompSyn As ICollection(Of RndvCompSyn)

    ''' <summary>
    ''' Defaults to True for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' The entity acts as its own audit record, so audit fields are read from and written to this
    ''' same object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Creates the navigation collections empty, so AttachLanguageEntity and LanguageView work on a
    ''' new instance without a null check.
    ''' </summary>
    Public Sub New()
        RndvSynLang = New HashSet(Of RndvSynLang)
        RndvRegSyn = New HashSet(Of RndvRegSyn)
        RndvCompSyn = New HashSet(Of RndvCompSyn)
    End Sub

    ''' <summary>
    ''' The text form comes from the shared RnDConnection function rather than from this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
