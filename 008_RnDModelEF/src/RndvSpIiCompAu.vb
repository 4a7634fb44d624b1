' Holds one attribute value of a component, with the audit fields and history attributes that an
' auditable entity carries. VALUE has two modes. With no language delegate it reads and writes
' VALUE_MAIN. With a delegate, each assignment is first passed to the delegate, and reads return
' the last assigned value or the stored VALUE_COMPUTED. The linked RndvAu acts as the filtering
' and language parent and supplies the format. ParentEntity falls back to the component's RndvSpIi
' unless one is assigned.
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIiHsDetails))>
Partial Public Class RndvSpIiCompAu
    Inherits BaseEntity
    Implements IEventRules, IFilterableEntity, IComplexAuditableEntity, IHasLocalizableValue, IAttributeEntity, IHasOverridableLanguageEntity, IHasParentLanguageEntity
    Implements IHasAttributeEntity(Of RndvAu)

    Implements IHasAuditableEntity

    Public Sub New()
        ' While a language delegate is set, VALUE returns the stored VALUE_COMPUTED until VALUE is
        ' assigned.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        ' A new instance gets an empty set, so AttachLanguageEntity and LanguageView work before
        ' any language rows are loaded.
        Me.RndvSpIiCompAuLang = New HashSet(Of RndvSpIiCompAuLang)
    End Sub

    Private ReadOnly Property IFilterableEntity_ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property

    Private aParent As IAuditable
    Public Property ParentEntity As IAuditable Implements IComplexAuditableEntity.ParentEntity
        Get
            ' Assigning Nothing restores this fallback. The fallback needs RndvSpIiComp to be
            ' loaded, or reading it throws.
            If aParent Is Nothing Then Return Me.RndvSpIiComp.RndvSpIi
            Return aParent
        End Get
        Set(value As IAuditable)
            aParent = value
        End Set
    End Property

    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The map is cached per runtime type name, and the factory runs only when that name is
            ' missing. It pairs this entity's language VALUE with the attribute's
            ' RndvAuLang.DEFAULT_VALUE.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name,
                Function(o) New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                           {{GetType(RndvSpIiCompAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property

    ''' <summary>
    ''' Together with mVALUE_SET, this keeps the last assigned VALUE so reads in delegate mode
    ''' return it instead of the stored VALUE_COMPUTED.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String
    Private mVALUE_SET As Boolean

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' The order of checks decides the result: no delegate gives VALUE_MAIN, then an
            ' assignment gives the temp value, otherwise VALUE_COMPUTED.
            If UpdateLanguageInstanceDelegate Is Nothing Then Return VALUE_MAIN
            If mVALUE_SET Then Return VALUE_COMPUTED_TEMP
            Return VALUE_COMPUTED
        End Get
        Set(value As String)
            ' Blank input such as "  " is stored as Nothing in both fields.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' The delegate receives the cached property info for VALUE before the fields change.
            ' Single throws if that cache lists VALUE zero times or twice.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpIiCompAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            VALUE_MAIN = value
            VALUE_COMPUTED_TEMP = value
            mVALUE_SET = True
        End Set
    End Property

    ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If Me.RndvAu IsNot Nothing Then
                Return Me.RndvAu.FORMAT
            End If
            ' Without a linked attribute, the format is an empty string rather than Nothing.
            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList returns a new list, so adding to it does not change the entity's collection.
            Return Me.RndvSpIiCompAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        ' The item is narrowed to RndvSpIiCompAuLang on Add, so any other ILanguageEntity type
        ' fails the conversion.
        Me.RndvSpIiCompAuLang.Add(aLangEntity)
    End Sub

    Public Property UNIQUE_ID As Decimal
    ''' <summary>
    ''' The key is an alias over UNIQUE_ID, so both names read and write the same value.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return UNIQUE_ID
        End Get
        Set(value As Decimal)
            UNIQUE_ID = value
        End Set
    End Property

    Public Property AU As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

    <Obsolete>
    Public Overridable Property VALUE_COMPUTED As String
    <Obsolete>
    Public Overridable Property VALUE_MAIN As String
    Public Property SP As Decimal
    Public Property SP_VERSION As Decimal
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the ANONYMOUS description, later assignments are dropped. IsNot
            ' compares string references, so an equal but distinct string still passes the first
            ' test.
            If value IsNot mWHAT AndAlso mWHAT <> RnD.Common.Enums.What.ANONYMOUS.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Private Property mWHAT As String
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvSpIiComp As RndvSpIiComp
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvSpIiCompAuLang As ICollection(Of RndvSpIiCompAuLang)
    <Obsolete>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
