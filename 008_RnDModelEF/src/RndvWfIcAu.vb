' Entity for one attribute value, keyed by WF (also exposed as ROOT_PARENT_ID), IC and ICNODE,
' with a localizable VALUE, audit fields and navigation to its RndvAu definition, its
' RndvWfIcAuLang rows and its RndvWfIc parent. VALUE reads and writes VALUE_MAIN directly until a
' language delegate is assigned. After that, writes go through the delegate and reads come from a
' temporary copy. The language members expose RndvAu as the parent view and map this type's
' language VALUE onto RndvAuLang.DEFAULT_VALUE.
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
Imports RnD.Common
Imports RnD.Common.History
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Reflection
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData

<HistoryTable(GetType(RndvWfIcHs)), HistoryDetails(GetType(RndvWfIcAuHsDetails))>
Partial Public Class RndvWfIcAu
  Inherits BaseEntity
  Implements IHasAttributeEntity(Of RndvAu)
  Implements IEventRules
  Implements IHasLocalizableValue
  Implements IAttributeEntity
  Implements IHasOverridableLanguageEntity
  Implements IHasParentLanguageEntity
  Implements IEntity, IAuditable, IHasAuditableEntity

  Sub New()
    ' Seeds the temporary copy from VALUE_COMPUTED so the delegated VALUE getter starts from the
    ' computed value rather than from the user-set one.
    VALUE_COMPUTED_TEMP = VALUE_COMPUTED
    _EnableHistory = True
    Me.RndvWfIcAuLang = New HashSet(Of RndvWfIcAuLang)
  End Sub

#Region "IHasParentLanguageEntity"
  Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
    Get
      Return RndvAu
    End Get
  End Property
#End Region

#Region "IHasLocalizableValue"
  Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
    Get
      ' The cache is keyed by runtime type name, so every instance shares the first dictionary
      ' stored under that name; the dictionary argument is still built on each call and dropped
      ' when the key already exists.
      Return LanguageMetadataCache.LocalizablePropertyMappings.
        GetOrAdd(Me.GetType().Name,
                 New Dictionary(Of PropertyInfo, PropertyInfo) From
                 {
                   {GetType(RndvWfIcAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                 })
    End Get
  End Property

  'Temp storage for computed value between AcceptChanges() and Save()
  Private Property VALUE_COMPUTED_TEMP As String

  Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView
  Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      Dim result As String
      ' With a delegate present, VALUE_MAIN is bypassed entirely and the last value set or
      ' computed is returned instead.
      If (Not Me.UpdateLanguageInstanceDelegate Is Nothing) Then
        result = VALUE_COMPUTED_TEMP
      Else
        result = VALUE_MAIN
      End If
      Return result
    End Get
    Set(value As String)
      Dim trimmedValue As String = value
      ' Empty or whitespace input is normalised to Nothing, so setting "  " stores Nothing and the
      ' getter then returns Nothing.
      If (String.IsNullOrWhiteSpace(value)) Then trimmedValue = Nothing
      If (Not Me.UpdateLanguageInstanceDelegate Is Nothing) Then
        ' Single throws unless the cached property list for "RndvWfIcAu" holds exactly one
        ' property named VALUE.
        Me.UpdateLanguageInstanceDelegate.Invoke(
          LanguageMetadataCache.LocalizableProperties("RndvWfIcAu").
            Single(Function(x) x.Name = "VALUE"), trimmedValue, Me)
      Else
        VALUE_MAIN = trimmedValue
      End If
      ' Updated on both paths so an immediate read after a delegated write sees the new value.
      VALUE_COMPUTED_TEMP = trimmedValue
    End Set
  End Property

  Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
    Get
      If Me.RndvAu IsNot Nothing Then
        ' Falls back to String.Empty, not Nothing, when the definition is not loaded.
        Return Me.RndvAu.FORMAT
      Else
        Return String.Empty
      End If
    End Get
  End Property

  Public Property AddLanguageInstanceDelegate As AddLanguageInstance
  ''' <summary>
  ''' Shares the backing field of AddLanguageInstanceDelegate, so assigning either name switches
  ''' VALUE into delegated mode.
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
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Returns a new list each call, so adding to it does not change RndvWfIcAuLang; use
      ' AttachLanguageEntity instead.
      Return RndvWfIcAuLang.Cast(Of ILanguageEntity)().ToList()
    End Get
  End Property
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      ' Nothing is ignored, while any other ILanguageEntity type fails the cast with an exception.
      RndvWfIcAuLang.Add(CType(aLangEntity, RndvWfIcAuLang))
    End If
  End Sub
#End Region

#Region "IAttributeEntity"
  Public Property WF As Decimal
  ''' <summary>
  ''' Reads and writes the same backing field as WF, so both names always hold the same first key
  ''' part.
  ''' </summary>
  <EntityKey(1)> Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    Get
      Return _WF
    End Get
    Set(value As Decimal)
      _WF = value
    End Set
  End Property
  <EntityKey(2)> Public Property IC As Decimal
  <EntityKey(3)> Public Property ICNODE As Decimal
#End Region

  Public Property AU As Decimal Implements IAttributeEntityBase.AU
  Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
  Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

  Private _VALUE_COMPUTED As String
  <Obsolete>
  Public Property VALUE_COMPUTED As String
    Protected Set(value As String)
      ' Also refreshes VALUE_COMPUTED_TEMP, keeping the delegated getter in step when the computed
      ' value is loaded.
      _VALUE_COMPUTED = value
      VALUE_COMPUTED_TEMP = value 'implicit AcceptChanges()
    End Set
    Get
      Return _VALUE_COMPUTED
    End Get
  End Property
  Private _VALUE_MAIN As String
  <Obsolete>
  Public Property VALUE_MAIN As String
    Protected Set(value As String)
      _VALUE_MAIN = value
    End Set
    Get
      Return _VALUE_MAIN
    End Get
  End Property

  Private Property mWHAT As String
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once WHAT holds the Delete description, later assignments are ignored.
      If Me.mWHAT <> Global.RnD.Common.Enums.What.Delete.GetDescription() Then
        ' On a new entity mWHAT is Nothing, which VB compares as an empty string, so the first
        ' assignment always succeeds.
        Me.mWHAT = value
      End If
    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' The entity audits itself rather than delegating to a related record.
      Return Me
    End Get
  End Property

  Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
  Public Overridable Property RndvWfIcAuLang As ICollection(Of RndvWfIcAuLang)
  Public Overridable Property RndvWfIc As RndvWfIc

#Region "Custom attributes"
#End Region

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
