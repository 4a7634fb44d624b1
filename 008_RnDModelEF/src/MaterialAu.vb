' Defines two entity classes, one for a material and one for an Fr record, that each hold a single
' attribute value tied to an RndvAu definition and to a set of per-language rows. In both, VALUE
' works in two modes: with no AddLanguageInstanceDelegate assigned, reads and writes go straight
' to VALUE_MAIN. Once the delegate is assigned, writes are handed to it along with the cached
' PropertyInfo for VALUE, and reads return the private VALUE_COMPUTED_TEMP copy. So the delegate
' must be in place before a write for that write to reach a language instance.
' LocalizablePropertyNameMapping pairs each language row's VALUE with RndvAuLang.DEFAULT_VALUE on
' the parent definition's language rows. Both classes also carry audit fields and start with
' history enabled.
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

#End Region

<HistoryTable(GetType(RndvMaterialHs))>
<HistoryDetails(GetType(RndvMaterialAuHsDetails))>
Partial Public Class RndvMaterialAu
    Inherits BaseEntity
    Implements IFilterableEntity,
               IHasLocalizableValue,
               IAttributeEntity,
               IHasOverridableLanguageEntity,
               IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity
    Implements IHasAttributeEntity(Of RndvAu)

#Region "Constructors"

    Public Sub New()
        ' Seeds the language-mode read value from the computed column, so a getter called before
        ' any write in delegate mode returns VALUE_COMPUTED rather than Nothing.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        ' Gives the navigation collection a non-null start, so AttachLanguageEntity and
        ' LanguageView work on an entity that was never loaded.
        Me.RndvMaterialAuLang = New HashSet(Of RndvMaterialAuLang)
    End Sub

#End Region

#Region "Implementations"

    ''' <summary>
    ''' Filtering is resolved through the linked attribute definition; this returns Nothing while
    ''' RndvAu is not loaded.
    ''' </summary>
    Private ReadOnly Property IFilterableEntity_ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property

    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvAu
        End Get
    End Property

    ''' <summary>
    ''' Key is the runtime type name, so each distinct entity type gets its own cached entry. The
    ''' dictionary argument is built on every call, but only the entry already stored under that
    ''' name is returned.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) _
        Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Maps the language row's VALUE to DEFAULT_VALUE on RndvAuLang, pairing each localized
            ' value with the definition's default for the same language.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                                                                              New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                                               {GetType(RndvMaterialAuLang).GetProperty(NameOf(VALUE)), GetType(RndvAuLang).GetProperty(NameOf(RndvAuLang.DEFAULT_VALUE))}}
                )
        End Get
    End Property

    ''' <summary>
    ''' Holds the value seen by the getter in delegate mode. It is kept in step by the constructor,
    ''' the VALUE setter and the VALUE_COMPUTED setter.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' Example: with no delegate, setting "  " stores Nothing in VALUE_MAIN and the getter returns
    ''' Nothing. With a delegate, setting "A" calls the delegate, and the getter returns "A" from
    ''' VALUE_COMPUTED_TEMP.
    ''' </summary>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            Return If(AddLanguageInstanceDelegate Is Nothing, VALUE_MAIN, VALUE_COMPUTED_TEMP)
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only input is stored as Nothing, so an empty value is never
            ' persisted as an empty string.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate Is Nothing Then
                VALUE_MAIN = value
            Else
                ' Single throws unless the cache lists exactly one localizable property named
                ' VALUE for this class name.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvMaterialAu)).Single(Function(x) x.Name = NameOf(VALUE)), value, Me)
            End If
            ' Runs in both modes, so the delegate-mode getter reflects the last write even though
            ' VALUE_MAIN is untouched in that mode.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string, not Nothing, when no attribute definition is linked.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            Return If(RndvAu Is Nothing, String.Empty, RndvAu.FORMAT)
        End Get
    End Property

    ''' <summary>
    ''' Excluded from serialization. When it is Nothing, VALUE reads and writes VALUE_MAIN directly.
    ''' </summary>
    <IgnoreSerialization>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a new list each call, so adding to the result does not change RndvMaterialAuLang;
    ''' use AttachLanguageEntity instead.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvMaterialAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored.
        If aLangEntity Is Nothing Then Return
        ' Narrowed to RndvMaterialAuLang at run time, so any other ILanguageEntity type fails the
        ' conversion here.
        Me.RndvMaterialAuLang.Add(aLangEntity)
    End Sub


#End Region

#Region "Keys"

    ''' <summary>
    ''' ROOT_PARENT_ID below reads and writes this property's backing field, so both always hold the
    ''' same value.
    ''' </summary>
    Public Property MA As [Decimal]
    <EntityKey(1)>
    Property ROOT_PARENT_ID As [Decimal] Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _MA
        End Get
        Set(ByVal value As [Decimal])
            _MA = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' Identifies the attribute definition and its version that this value belongs to.
    ''' </summary>
    Property AU As Decimal Implements IAttributeEntityBase.AU
    Property AU_VERSION As [Decimal] Implements IAttributeEntityBase.AU_VERSION
    Property AUSEQ As [Decimal] Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_MAIN As String

    ''' <summary>
    ''' Setter is protected, so outside code changes the stored value only through VALUE.
    ''' </summary>
    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(ByVal value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private _VALUE_COMPUTED As String

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _VALUE_COMPUTED = value
            ' Keeps the delegate-mode read value in step whenever the computed column is assigned,
            ' for example when the entity is loaded.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the description of What.Description, later assignments are ignored.
            ' Example: after it is set to that text, setting it to any other value leaves it
            ' unchanged.
            If Not mWHAT = RnD.Common.Enums.What.Description.GetDescription() Then mWHAT = value
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Property TR_SEQ As [Decimal] Implements IAuditable.TR_SEQ
    Property EV_SEQ As [Decimal] Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Set to True by the constructor, so new instances record history unless switched off
    ''' afterward.
    ''' </summary>
    Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity audits itself rather than delegating to a related object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Relations"

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvMaterial As RndvMaterial
    ''' <summary>
    ''' Language rows for this value, added through AttachLanguageEntity and exposed as
    ''' ILanguageEntity through LanguageView.
    ''' </summary>
    Public Overridable Property RndvMaterialAuLang As ICollection(Of RndvMaterialAuLang)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Text form comes from the shared GetStringFunction helper, applied to this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function

#End Region
End Class


<HistoryTable(GetType(RndvFrHs))>
<HistoryDetails(GetType(RndvFrAuHsDetails))>
Partial Public Class RndvFrAu
    Inherits BaseEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IFilterableEntity,
               IHasLocalizableValue,
               IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

#Region "Constructors"

    ''' <summary>
    ''' Same setup as the material class: seeds the language-mode value, enables history and creates
    ''' an empty language-row collection.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvFrAuLang = New HashSet(Of RndvFrAuLang)
    End Sub

#End Region

#Region "Implementations"

    ''' <summary>
    ''' Unlike ParentView below, which uses RndvAuInternal, filtering goes through the public RndvAu
    ''' relation.
    ''' </summary>
    Private ReadOnly Property IFilterableEntity_ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property

    ''' <summary>
    ''' Separate private slot for the definition, used only as the parent for language fallback. It
    ''' can differ from RndvAu when the two are assigned apart.
    ''' </summary>
    Private Property RndvAuInternal As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu

    ''' <summary>
    ''' Returns Nothing until RndvAuInternal has been assigned through the internal interface.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvAuInternal
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) _
        Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Same fallback pairing as the material class, keyed by this class's runtime type
            ' name.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                                                                              New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                                               {GetType(RndvFrAuLang).GetProperty(NameOf(VALUE)), GetType(RndvAuLang).GetProperty(NameOf(RndvAuLang.DEFAULT_VALUE))}}
                )
        End Get
    End Property

    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Same two-mode behavior as the material VALUE. Here the delegate is private, so it can only
    ''' be assigned through the UpdateLanguageInstanceDelegate interface member.
    ''' </summary>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            Return If(AddLanguageInstanceDelegate Is Nothing, VALUE_MAIN, VALUE_COMPUTED_TEMP)
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate Is Nothing Then
                VALUE_MAIN = value
            Else
                ' Looks up the VALUE PropertyInfo under this class's name, so the cache must hold
                ' an entry for RndvFrAu.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvFrAu)).Single(Function(x) x.Name = NameOf(VALUE)), value, Me)
            End If
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Empty string when RndvAu is Nothing.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            Return If(RndvAu Is Nothing, String.Empty, RndvAu.FORMAT)
        End Get
    End Property

    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a fresh copy each call; mutate RndvFrAuLang only through AttachLanguageEntity.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvFrAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Ignores Nothing. The argument must be an RndvFrAuLang at run time.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        Me.RndvFrAuLang.Add(aLangEntity)
    End Sub

#End Region

#Region "Keys"

    ''' <summary>
    ''' ROOT_PARENT_ID shares this backing field.
    ''' </summary>
    Public Property FR As [Decimal]
    <EntityKey(1)>
    Property ROOT_PARENT_ID As [Decimal] Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _FR
        End Get
        Set(ByVal value As [Decimal])
            _FR = value
        End Set
    End Property

    ''' <summary>
    ''' Together with ROOT_PARENT_ID and CONTEXT, forms the three-part entity key, in the order set
    ''' by the attribute arguments.
    ''' </summary>
    <EntityKey(2)>
    Property FR_VERSION As [Decimal]

    <EntityKey(3)>
    Property CONTEXT As [Decimal]

#End Region

#Region "Properties"

    Property AU As Decimal Implements IAttributeEntityBase.AU
    Property AU_VERSION As [Decimal] Implements IAttributeEntityBase.AU_VERSION
    Property AUSEQ As [Decimal] Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _VALUE_COMPUTED = value
            ' Assigning the computed column also refreshes the value returned by VALUE in delegate
            ' mode.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String

    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(ByVal value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Same sticky rule as the material class: the What.Description text, once stored, is
            ' never overwritten.
            If Not mWHAT = RnD.Common.Enums.What.Description.GetDescription() Then mWHAT = value
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Property TR_SEQ As [Decimal] Implements IAuditable.TR_SEQ
    Property EV_SEQ As [Decimal] Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Defaults to True from the constructor.
    ''' </summary>
    Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Relations"

    Public Overridable Property RndvFr As RndvFr
    ''' <summary>
    ''' Used for filtering and Format. Language fallback uses RndvAuInternal instead.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvFrAuLang As ICollection(Of RndvFrAuLang)

#End Region

#Region "Methods"

    ''' <summary>
    ''' Text form comes from the shared GetStringFunction helper, applied to this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function

#End Region
End Class
