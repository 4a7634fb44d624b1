' Two Entity Framework entity classes each hold one attribute value row for a PP record: RndvPpAu
' is keyed by PP and VERSION, and RndvPpPrAu adds PR and SEQ to that key. VALUE switches between
' two storage paths. When a language delegate has been set, writes go through it and reads return
' a cached copy. Otherwise reads and writes use VALUE_MAIN. Language child rows live in a
' collection created in the constructor, and audit state such as WHAT is kept on the entity
' itself. The two classes are structurally parallel, so a change to one usually has to be mirrored
' in the other.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.MetaData

Imports System.Linq.Expressions
Imports RnD.Common.Interfaces
Imports RnD.Common.History

''' <summary>
''' History rows go to RndvPpHs, and the details type is specific to this class.
''' </summary>
<HistoryTable(GetType(RndvPpHs)), HistoryDetails(GetType(RndvPpAuHsDetails))>
Public Class RndvPpAu
  Inherits BaseEntity
  Implements IHasInternalAttributeEntity(Of RndvAu)
  Implements IHasLocalizableValue, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity, IConfigurationalEntityWithContext

  ''' <summary>
  ''' At construction the VALUE_COMPUTED backing field is still Nothing, so the temp copy starts as
  ''' Nothing. The language collection is created here so that AttachLanguageEntity and LanguageView
  ''' have a collection to work on.
  ''' </summary>
  Public Sub New()
    VALUE_COMPUTED_TEMP = VALUE_COMPUTED

    EnableHistory = True

    Me.RndvPpAuLang = New HashSet(Of RndvPpAuLang)()
  End Sub

  ''' <summary>
  ''' Backs InternalRndvAu, which is separate from the RndvAu navigation property. ParentView reads
  ''' this field, not the navigation property.
  ''' </summary>
  Private _RndvAuInternal As RndvAu
  Private _AddLanguageInstanceDelegate As AddLanguageInstance
  Private _PP As Decimal
  Private _VALUE_COMPUTED As String
  Private _VALUE_MAIN As String

  Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
    Get
      Return _RndvAuInternal
    End Get
    Set(value As RndvAu)
      _RndvAuInternal = value
    End Set
  End Property

  ''' <summary>
  ''' Returns Nothing until InternalRndvAu has been assigned.
  ''' </summary>
  Private ReadOnly Property _ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
    Get
      Return InternalRndvAu
    End Get
  End Property

  Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
    Get

      ' The cache is keyed by runtime type name, so the first call stores the mapping and later
      ' calls get the stored entry. The mapping pairs the child row's VALUE with
      ' RndvAuLang.DEFAULT_VALUE.
      Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
        {GetType(RndvPpAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
        })
    End Get
  End Property
  ''' <summary>
  ''' formatted value in the requested language
  ''' </summary>
  Private Property VALUE_COMPUTED_TEMP As String

  ''' <summary>
  ''' With a delegate set, this returns the last value written through VALUE or loaded into
  ''' VALUE_COMPUTED. Without one, it returns VALUE_MAIN.
  ''' </summary>
  Public Overloads Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      If (UpdateLanguageInstanceDelegate IsNot Nothing) Then
        Return VALUE_COMPUTED_TEMP
      End If
      Return VALUE_MAIN
    End Get
    Set(value As String)
      ' Blank input is normalised, so "  " is stored as Nothing rather than as spaces.
      If (String.IsNullOrWhiteSpace(value)) Then
        value = Nothing
      End If

      ' The PropertyInfo for VALUE is looked up under this class's name. Single throws unless
      ' exactly one cached property is named VALUE. In this branch VALUE_MAIN is left unchanged.
      If (UpdateLanguageInstanceDelegate IsNot Nothing) Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item("RndvPpAu").Single(Function(x) x.Name = "VALUE"), value, Me)
      Else
        VALUE_MAIN = value
      End If

      'VALUE_COMPUTED is updated by infrastructure
      VALUE_COMPUTED_TEMP = value
    End Set
  End Property

  ''' <summary>
  ''' Format comes from the related attribute definition and is empty when that navigation property
  ''' is not loaded.
  ''' </summary>
  Private ReadOnly Property _Format() As String Implements IEntityWithFormat.Format
    Get
      If Me.RndvAu IsNot Nothing Then
        Return Me.RndvAu.FORMAT
      End If
      Return String.Empty
    End Get
  End Property


  ''' <summary>
  ''' The delegate is runtime wiring and is excluded from serialization.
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
  ''' Returns a new list each time, so adding to the result does not change RndvPpAuLang. Use
  ''' AttachLanguageEntity instead.
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get

      Return RndvPpAuLang.Cast(Of ILanguageEntity).ToList()
    End Get

  End Property
  ''' <summary>
  ''' A Nothing argument is ignored. Any other argument is converted to RndvPpAuLang for the Add, so
  ''' a different ILanguageEntity type fails at that conversion.
  ''' </summary>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If (aLangEntity IsNot Nothing) Then
      RndvPpAuLang.Add(aLangEntity)
    End If

  End Sub
  ' The PP key column; ROOT_PARENT_ID is the same value under the attribute interface name.
  Public Property PP As Decimal
      Get
          Return ROOT_PARENT_ID
      End Get
      Set(value As Decimal)
          ROOT_PARENT_ID = value
      End Set
  End Property
  ''' <summary>
  ''' First key part. PP and ROOT_PARENT_ID both read and write _PP.
  ''' </summary>
  <EntityKey(1)>
  Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    Get
      Return _PP
    End Get
    Set(value As Decimal)
      _PP = value
    End Set
  End Property

  ''' <summary>
  ''' Second key part, so several versions can exist for one PP.
  ''' </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Context number plus five free string keys that qualify the configuration row.
  ''' </summary>
  Public Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT
  Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
  Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
  Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
  Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
  Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

  ''' <summary>
  ''' Identifies the attribute definition, its version and its sequence for this value.
  ''' </summary>
  Public Property AU As Decimal Implements IAttributeEntityBase.AU
  Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
  Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

  ''' <summary>
  ''' The protected setter also refreshes the temp copy, so a loaded computed value is what VALUE
  ''' returns while a delegate is set.
  ''' </summary>
  <Obsolete>
  Public Property VALUE_COMPUTED As String
    Get
      Return _VALUE_COMPUTED
    End Get
    Protected Set(value As String)
      _VALUE_COMPUTED = value

      VALUE_COMPUTED_TEMP = value
    End Set
  End Property

  ''' <summary>
  ''' Holds the value that VALUE reads and writes when no language delegate is set.
  ''' </summary>
  <Obsolete>
  Public Property VALUE_MAIN As String
    Get
      Return _VALUE_MAIN
    End Get
    Protected Set(value As String)
      _VALUE_MAIN = value
    End Set
  End Property

  Private Property mWHAT As String

  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once WHAT holds the DeInsert description, later assignments are dropped. For example,
      ' DeInsert followed by another action still reads back as DeInsert.
      If (mWHAT <> (Global.RnD.Common.Enums.What.DeInsert.GetDescription())) Then mWHAT = value

    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  <IgnoreSerialization>
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

  ''' <summary>
  ''' The entity acts as its own audit record.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' Overridable navigation properties allow Entity Framework proxies to substitute loading
  ''' behaviour.
  ''' </summary>
  Public Overridable Property RndvPp As RndvPp

  Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

  Public Overridable Property RndvPpAuLang As ICollection(Of RndvPpAuLang)

  Public Overrides Function ToString() As String
    ' The text form is produced by RnDConnection.GetStringFunction rather than here.
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' Same history table as RndvPpAu, but with its own details type.
''' </summary>
<HistoryTable(GetType(RndvPpHs)), HistoryDetails(GetType(RndvPpPrAuHsDetails))>
Public Class RndvPpPrAu
  Inherits BaseEntity
  Implements IHasInternalAttributeEntity(Of RndvAu)
  Implements IHasLocalizableValue, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity, IConfigurationalEntityWithContext

  ''' <summary>
  ''' The temp copy starts from the still-empty VALUE_COMPUTED, and the language collection is
  ''' created before any attach.
  ''' </summary>
  Public Sub New()
    VALUE_COMPUTED_TEMP = VALUE_COMPUTED

    EnableHistory = True

    Me.RndvPpPrAuLang = New HashSet(Of RndvPpPrAuLang)()
  End Sub

  ''' <summary>
  ''' Backs InternalRndvAu, which ParentView returns instead of the RndvAu navigation property.
  ''' </summary>
  Private _RndvAuInternal As RndvAu
  Private _AddLanguageInstanceDelegate As AddLanguageInstance
  Private _PP As Decimal
  Private _VALUE_COMPUTED As String
  Private _VALUE_MAIN As String

  Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
    Get
      Return _RndvAuInternal
    End Get
    Set(value As RndvAu)
      _RndvAuInternal = value
    End Set
  End Property

  Private ReadOnly Property _ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
    Get
      Return InternalRndvAu
    End Get
  End Property

  Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
    Get

      ' The mapping is cached under this type's name, and the child VALUE maps to
      ' RndvAuLang.DEFAULT_VALUE.
      Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
        {GetType(RndvPpPrAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
        })
    End Get
  End Property
  ''' <summary>
  ''' formatted value in the requested language
  ''' </summary>
  Private Property VALUE_COMPUTED_TEMP As String

  ''' <summary>
  ''' Reads the temp copy while a delegate is set, and VALUE_MAIN otherwise.
  ''' </summary>
  Public Overloads Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      If (UpdateLanguageInstanceDelegate IsNot Nothing) Then
        Return VALUE_COMPUTED_TEMP
      End If
      Return VALUE_MAIN
    End Get
    Set(value As String)
      ' Whitespace-only input is stored as Nothing.
      If (String.IsNullOrWhiteSpace(value)) Then
        value = Nothing
      End If

      If (UpdateLanguageInstanceDelegate IsNot Nothing) Then
        ' The cache is looked up under "RndvPpPrAu". Renaming the class without updating this key
        ' breaks the lookup.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item("RndvPpPrAu").Single(Function(x) x.Name = "VALUE"), value, Me)
      Else
        VALUE_MAIN = value
      End If

      'VALUE_COMPUTED is updated by infrastructure
      VALUE_COMPUTED_TEMP = value
    End Set
  End Property

  ''' <summary>
  ''' Returns an empty string when RndvAu is not loaded.
  ''' </summary>
  Private ReadOnly Property _Format() As String Implements IEntityWithFormat.Format
    Get
      If Me.RndvAu IsNot Nothing Then
        Return Me.RndvAu.FORMAT
      End If
      Return String.Empty
    End Get
  End Property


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
  ''' A fresh list is returned, so changes to it are not saved to RndvPpPrAuLang.
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get

      Return RndvPpPrAuLang.Cast(Of ILanguageEntity).ToList()
    End Get

  End Property
  ''' <summary>
  ''' Nothing is skipped. Other entity types fail the conversion to RndvPpPrAuLang.
  ''' </summary>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If (aLangEntity IsNot Nothing) Then
      RndvPpPrAuLang.Add(aLangEntity)
    End If

  End Sub
  ' The PP key column; ROOT_PARENT_ID is the same value under the attribute interface name.
  Public Property PP As Decimal
      Get
          Return ROOT_PARENT_ID
      End Get
      Set(value As Decimal)
          ROOT_PARENT_ID = value
      End Set
  End Property
  ''' <summary>
  ''' PP and ROOT_PARENT_ID share _PP as the first key part.
  ''' </summary>
  <EntityKey(1)>
  Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    Get
      Return _PP
    End Get
    Set(value As Decimal)
      _PP = value
    End Set
  End Property

  <EntityKey(2)>
  Public Property VERSION As Decimal

  Public Property CONTEXT As Decimal Implements IConfigurationalEntityWithContext.CONTEXT
  Public Property CONTEXT_KEY1 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
  Public Property CONTEXT_KEY2 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
  Public Property CONTEXT_KEY3 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
  Public Property CONTEXT_KEY4 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
  Public Property CONTEXT_KEY5 As String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

  ''' <summary>
  ''' PR is a key part here, which lets one PP and VERSION hold values for several PR records.
  ''' </summary>
  <EntityKey(9)>
  Public Property PR As Decimal

  ''' <summary>
  ''' Stored with the row but not part of the key.
  ''' </summary>
  Public Property PR_VERSION As Decimal

  ''' <summary>
  ''' Key part that separates several rows for the same PP, VERSION and PR.
  ''' </summary>
  <EntityKey(11)>
  Public Property SEQ As Decimal

  Public Property AU As Decimal Implements IAttributeEntityBase.AU
  Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
  Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

  ''' <summary>
  ''' Setting this also updates the temp copy that VALUE returns while a delegate is present.
  ''' </summary>
  <Obsolete>
  Public Property VALUE_COMPUTED As String
    Get
      Return _VALUE_COMPUTED
    End Get
    Protected Set(value As String)
      _VALUE_COMPUTED = value

      VALUE_COMPUTED_TEMP = value
    End Set
  End Property

  <Obsolete>
  Public Property VALUE_MAIN As String
    Get
      Return _VALUE_MAIN
    End Get
    Protected Set(value As String)
      _VALUE_MAIN = value
    End Set
  End Property

  Private Property mWHAT As String

  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' After DeInsert is recorded, later WHAT values are ignored.
      If (mWHAT <> (Global.RnD.Common.Enums.What.DeInsert.GetDescription())) Then mWHAT = value

    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

  <IgnoreSerialization>
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

  ''' <summary>
  ''' Returns the entity itself as the auditable record.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' This class navigates to RndvPr, while RndvPpAu navigates to RndvPp.
  ''' </summary>
  Public Overridable Property RndvPr As RndvPr

  Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

  Public Overridable Property RndvPpPrAuLang As ICollection(Of RndvPpPrAuLang)

  Public Overrides Function ToString() As String
    ' String conversion is handled by RnDConnection.GetStringFunction.
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
