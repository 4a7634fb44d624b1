' Represents the link between a specification and an attribute, holding a localizable VALUE that
' is written either through a language-instance delegate or into the stored VALUE_MAIN column. A
' VALUE_COMPUTED_TEMP shadow copy keeps the last value, so the getter has something to return
' while a delegate is attached. The related RndvAu acts as parent language view, filter
' configuration entity and format source. The VALUE property is mapped to
' RndvAuLang.DEFAULT_VALUE. Audit fields come from IAuditable, and the entity serves as its own
' auditable entity.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports EntityKey = RnD.Model.EF.Attributes.EntityKey

<Attributes.ObjectType(ObjectType.SpecificationAttribute, 63)>
<HistoryDetails(GetType(RndvSpAuHsDetails))>
<HistoryTable(GetType(RndvSpHs))>
Partial Public Class RndvSpAu : Inherits BaseEntity : Implements IEventRules, IFilterableEntity, IUiSynchronizable, IHasLocalizableValue, IAttributeEntity, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IAuditable, IHasAuditableEntity, IHasAttributeEntity(Of RndvAu)

    ''' <summary>
    ''' Starts with history on and an empty language set, so AttachLanguageEntity and LanguageView
    ''' work without null checks.
    ''' </summary>
    Public Sub New()
        ' Seeds the shadow copy from the computed value, giving VALUE a starting result before any
        ' delegate-driven set.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvSpAuLang = New HashSet(Of RndvSpAuLang)
    End Sub

    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvAu
        End Get
    End Property

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvAu
        End Get
    End Property

#Region "IHasLocalizableValue"
    Private Property VALUE_COMPUTED_TEMP As String

    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' The interface property shares the backing field of AddLanguageInstanceDelegate, so assigning
    ''' either name sets the same delegate.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    <IgnoreSerialization>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    <IgnoreSerialization>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list on each read, so adding to the returned collection does not change
            ' RndvSpAuLang.
            Return RndvSpAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property


    ''' <summary>
    ''' Adds/Updates Attached Language Entity
    ''' </summary>
    ''' <param name="aLangEntity"></param>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A null entity is ignored rather than added.
        If aLangEntity Is Nothing Then
            Return
        End If
        RndvSpAuLang.Add(aLangEntity)
    End Sub

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The mapping is cached per runtime type name. Its only entry pairs RndvSpAuLang.VALUE
            ' with RndvAuLang.DEFAULT_VALUE.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                                                                             New Dictionary(Of PropertyInfo, PropertyInfo) From {
                                                                                {GetType(RndvSpAuLang).GetProperty(NameOf(Global.RnD.Model.EF.RndvSpAuLang.VALUE)), GetType(RndvAuLang).GetProperty(NameOf(RndvAuLang.DEFAULT_VALUE))}})
        End Get
    End Property

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate attached, the value is handed off elsewhere and VALUE_MAIN is not
            ' updated, so the shadow copy is returned instead.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalized, so "" or "   " is stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Dim addInstance As AddLanguageInstance = UpdateLanguageInstanceDelegate
                ' Single throws unless the cache holds exactly one property named VALUE for this
                ' entity.
                addInstance.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSpAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated in both branches, so a later read under a delegate returns the last value
            ' set.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns an empty format when no attribute is loaded.
            Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
        End Get
    End Property
#End Region

#Region "Base Entity Properties"

    Public Property SP As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID is an alias for SP. Together with SP_VERSION it forms the two-part key.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return SP
        End Get
        Set(value As Decimal)
            SP = value
        End Set
    End Property

    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_MAIN As String
    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Setting the computed value also refreshes the shadow copy, making it what VALUE
            ' returns while a delegate is attached.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            'What must never be assigned directly. Instead, is read-only property and corresponds to hidden mWhat property
            If mWHAT <> RnD.Common.Enums.What.UMA_V_PARENT_ATTRIBUTE.GetDescription Then
                ' Assignments take effect only while mWHAT differs from the UMA_V_PARENT_ATTRIBUTE
                ' description. Once it holds that marker, later sets are dropped and the marker
                ' sticks.
                mWHAT = value
            End If
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity audits itself, so history code receives this same instance.
            Return Me
        End Get
    End Property
#End Region

#Region "Base Entity Relation Properties"

    Public Overridable Property RndvSp As RndvSp

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvSpAuLang As ICollection(Of RndvSpAuLang)

#End Region

#Region "DotLiquid conversion methods"

    Public Overrides Function ToString() As String
        ' Text conversion is delegated entirely to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
