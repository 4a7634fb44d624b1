' Models one attribute value row of a view, identified by a seven-part composite key and linked to
' its attribute definition RndvAu, the parent RndvScMe and its per-language rows. VALUE works in
' two modes. While a language-update delegate is attached, writes go to that delegate and reads
' come from a private cached copy; otherwise both use VALUE_MAIN. Filtering scope, language
' fallback and format all come from the RndvAu parent, so those members return Nothing or an empty
' format until RndvAu is set. Audit state is kept in WHAT, TR_SEQ, EV_SEQ and EnableHistory, and
' the entity acts as its own auditable record.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

'''<summary>
''' No DB Table, this class and DB View are mapped together to simulate Entity-Table relationship
'''</summary>
''' <remarks>
''' Instances of this class define metadata and are used to construct the DbSets defined in the DataModelContext
''' </remarks>
<ObjectType(ObjectType.MethodAttribute, 58)>
<HistoryTable(GetType(RndvScMeHs))>
<HistoryDetails(GetType(RndvScMeAuHsDetails))>
Partial Public Class RndvScMeAu
  Inherits BaseEntity
  Implements IHasAttributeEntity(Of RndvAu)
  Implements IEntityWithComment
  Implements IEventRules
  Implements IFilterableEntity
  Implements IUiSynchronizable
  Implements IHasLocalizableValue
  Implements IAttributeEntity
  Implements IHasOverridableLanguageEntity
  Implements IHasParentLanguageEntity
  Implements IEntity
  Implements IAuditable
  Implements IHasAuditableEntity
#Region "Constructors"
  ''' <summary>
  ''' Create an uninitialized instance
  ''' </summary>
  Public Sub New()
    ' Seeds the cached value from VALUE_COMPUTED, whose setter keeps the two in step on every
    ' later assignment. History is on by default, and the language rows start as an empty HashSet
    ' so AttachLanguageEntity can add to them straight away.
    VALUE_COMPUTED_TEMP = VALUE_COMPUTED
    EnableHistory = True
    RndvScMeAuLang = new HashSet(Of RndvScMeAuLang)
  End Sub
#End Region

#Region "Custom Properties"
Property WHY As String Implements IEntityWithComment.WHY
#End Region
#Region "Custom Properties"
#Region "Implements IFilterableEntity (scoping)"
  ''' <summary>
  ''' Scoping filters use the attribute definition as the configurational parent, so this is Nothing
  ''' while RndvAu is not loaded.
  ''' </summary>
  Private ReadOnly Property ParentOfFilterableEntityView As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
    Get
      Return RndvAu
    End Get
  End Property
#End Region
#Region "Implements IHasParentLanguageEntity"
  ''' <summary>
  ''' Language lookups fall back to the RndvAu parent's language entities.
  ''' </summary>
  Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
    Get
      Return RndvAu
    End Get
  End Property
#End Region
#Region "Implements IHasLocalizableValue"
  ''' <summary>
  ''' Cached per runtime type name. The first dictionary stored under that name is returned on every
  ''' later call, and the one built here is discarded once the key exists. It pairs this entity's
  ''' language VALUE with DEFAULT_VALUE on RndvAuLang, which relates a localized value to the
  ''' attribute's default text.
  ''' </summary>
  Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
    Get
      Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(RndvScMeAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
    End Get
  End Property

  ''' <summary>
  ''' Holds the last value written through VALUE or VALUE_COMPUTED; VALUE reads it only while a
  ''' language-update delegate is attached.
  ''' </summary>
  Private Property VALUE_COMPUTED_TEMP As String

#Region "Implements IHasOverridableLanguageEntity"
  ''' <summary>
  ''' A plain settable link that nothing in this class assigns.
  ''' </summary>
  Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView
#End Region

  ''' <summary>
  ''' Example: with no delegate, setting "  " stores Nothing in VALUE_MAIN and the getter returns
  ''' Nothing. With a delegate attached, setting "abc" passes the VALUE property info, "abc" and
  ''' this entity to the delegate and leaves VALUE_MAIN unchanged; the getter then returns "abc"
  ''' from the cached copy.
  ''' </summary>
  Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALUE_COMPUTED_TEMP
      Else
        Return VALUE_MAIN
      End If
    End Get
    Set(value As String)
      ' Blank or whitespace input is stored as Nothing, so empty text never reaches the delegate
      ' or VALUE_MAIN.
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws unless the metadata for this class lists exactly one property named VALUE;
        ' the lookup key is the literal class name, not the runtime type.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvScMeAu").Single(Function(x) x.Name = NameOf(VALUE)), value, Me)
      Else
        VALUE_MAIN = value
      End If
      ' Updated in both branches so that attaching a delegate later still reads back the last
      ' assigned value.
      VALUE_COMPUTED_TEMP = value
    End Set

  End Property
#End Region
#End Region

#Region "Implements IEntityWithFormat"
  ''' <summary>
  ''' Gives String.Empty rather than Nothing when the attribute definition is not loaded.
  ''' </summary>
  Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
    Get
      Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
    End Get
  End Property
#End Region
#Region "Implements IHasOverridableLanguageEntity"

  ''' <summary>
  ''' Its backing field is shared with UpdateLanguageInstanceDelegate, so assigning either one sets
  ''' both and switches VALUE into delegate mode.
  ''' </summary>
  Public Property AddLanguageInstanceDelegate As AddLanguageInstance
  ''' <summary>
  ''' Excluded from serialization; it only aliases AddLanguageInstanceDelegate's backing field.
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

  ''' <summary>
  ''' Get the List of language entities attached to the parent entity
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Returns a new list on each call, so adding to the result leaves RndvScMeAuLang unchanged;
      ' use AttachLanguageEntity to add rows.
      Return RndvScMeAuLang.Cast(Of ILanguageEntity).ToList()
    End Get
  End Property

  ''' <summary>
  ''' Attach a Language Entity to the collection of ILanguageEntity linked to a parent Entity
  ''' </summary>
  ''' <param name="aLangEntity">language entity to be attached</param>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' Nothing is ignored, and any type other than RndvScMeAuLang makes CType throw. With the
    ' HashSet from the constructor, an entity already present is not added again.
    If (aLangEntity IsNot Nothing) Then
      RndvScMeAuLang.Add(CType(aLangEntity, RndvScMeAuLang))
    End If
  End Sub

#End Region
#Region "Custom Properties"
''' <summary>
''' ROOT_PARENT_ID also reads and writes this property's backing field, so SC and ROOT_PARENT_ID are
''' one value under two names.
''' </summary>
Public Property SC As Decimal
''' <summary>
''' First of seven EntityKey parts, numbered 1 to 7 across ROOT_PARENT_ID (the SC value), PG,
''' PGNODE, PA, PANODE, ME and MENODE; together they identify one row.
''' </summary>
<EntityKey(1)>
Public Property ROOT_PARENT_ID As Decimal  Implements IAttributeEntity.ROOT_PARENT_ID
  Get
    Return _SC
  End Get
  Set(ByVal value As Decimal)
    _SC = value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _PG As Decimal
<EntityKey(2)>
Public Property PG As Decimal
  Get
    Return _PG
  End Get
  Set
    _PG = Value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _PGNODE As Decimal
<EntityKey(3)>
Public Property PGNODE As Decimal
  Get
    Return _PGNODE
  End Get
  Set
    _PGNODE = Value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _PA As Decimal
<EntityKey(4)>
Public Property PA As Decimal
  Get
    Return _PA
  End Get
  Set
    _PA = Value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _PANODE As Decimal
<EntityKey(5)>
Public Property PANODE As Decimal
  Get
    Return _PANODE
  End Get
  Set
    _PANODE = Value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _ME As Decimal
''' <summary>
''' Brackets are required because ME is a Visual Basic keyword.
''' </summary>
<EntityKey(6)>
Public Property [ME] As Decimal
  Get
    Return _ME
  End Get
  Set
    _ME = Value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _MENODE As Decimal
<EntityKey(7)>
Public Property MENODE As Decimal
  Get
    Return _MENODE
  End Get
  Set
    _MENODE = Value
  End Set
End Property
#End Region
#Region "Custom Properties"
Property AU As Decimal Implements IAttributeEntityBase.AU
#End Region
#Region "Custom Properties"
Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
#End Region
#Region "Custom Properties"
Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
#End Region
#Region "Custom Properties"
Private _VALUE_COMPUTED As String
<Obsolete>
Public Property VALUE_COMPUTED As String
  Get
    Return _VALUE_COMPUTED
  End Get
  Protected Set(ByVal value As String)
    _VALUE_COMPUTED = value
    ' Keeps the cached VALUE in step whenever the computed value is assigned.
    VALUE_COMPUTED_TEMP = value
  End Set
End Property
#End Region
#Region "Custom Properties"
Private _VALUE_MAIN As String
''' <summary>
''' The setter is protected, so outside the class hierarchy VALUE is the only way to change it, and
''' only while no delegate is attached.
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
#End Region
#Region "Custom Properties"
Private Property mWHAT As String
#End Region
#Region "Custom Properties"
Public Property WHAT As String Implements IAuditable.WHAT
  Get
    Return mWHAT
  End Get
  Set
    ' Get Description of WHAT Enum
    Dim aBypassSetCode As String = EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.Bypass)
    ' Once WHAT holds the Bypass description it can no longer change, so a bypass marker survives
    ' later audit assignments.
    If (mWHAT <> aBypassSetCode) Then
      mWHAT = Value
    End If
  End Set
End Property
#End Region
#Region "Custom Properties"
Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
#End Region
#Region "Custom Properties"
Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
#End Region
#Region "Custom Properties"
Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region
#Region "Custom Properties"
Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

''' <summary>
''' The entity carries its own audit fields, so IHasAuditableEntity callers get this same instance.
''' </summary>
Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
  Get
    Return Me
  End Get
End Property

#End Region
#Region " ParentRelation "
#Region "Custom Properties"
''' <summary>
''' Overridable navigation to the parent row; unlike RndvAu it backs no interface member.
''' </summary>
Public Overridable Property RndvScMe As RndvScMe

#End Region
#Region "Custom Properties"
Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
#End Region
#Region "Custom Properties"
Public Overridable Property RndvScMeAuLang As ICollection(Of RndvScMeAuLang)
#End Region
#End Region

#Region " Behaviors "
  Public Overrides Function ToString() As String
    ' The text comes from RnDConnection's shared formatter, not from fields in this class.
    Return RnDConnection.GetStringFunction(Me)
  End Function
#End Region
End Class
