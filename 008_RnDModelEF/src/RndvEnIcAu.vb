' Represents one attribute value stored under a root parent, an IC and an ICNODE, identified by
' the three EntityKey properties. VALUE is the public entry point for the main value and stores
' blank input as Nothing. The audit properties carry change information for the history types
' named in the attributes. Language rows live in a collection created in the constructor, which
' the language callbacks read as a copy and extend one entity at a time.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Interfaces

<HistoryTable(GetType(RndvEnIcHs))>
<HistoryDetails(GetType(RndvEnIcAuHsDetails))>
Public Class RndvEnIcAu : Inherits BaseEntity
  Implements IEventRules
  Implements Common.Interfaces.IHasLocalizableValue
  Implements Common.Interfaces.IAttributeEntity
  Implements Common.IEntity
  Implements Common.History.IAuditable
  Implements Common.Interfaces.IHasAuditableEntity

#Region "    Fields"

  ''' <summary>
  ''' Backing store for ROOT_PARENT_ID, which reads and writes this field directly.
  ''' </summary>
  Private _EN As Decimal
  Private _VALUE_COMPUTED As String
  Private _VALUE_MAIN As String

#End Region

#Region "    Constructors"

  Public Sub New()
    MyBase.New()
    ' Both sides are still Nothing here, since no setter has run yet, so the temp copy starts
    ' empty.
    VALUE_COMPUTED_TEMP = VALUE_COMPUTED
    EnableHistory = True
    ' Gives a new instance a collection, so AttachLanguageEntity and LanguageView work before
    ' anything is loaded.
    Me.RndvEnIcAuLang = New HashSet(Of RndvEnIcAuLang)()
  End Sub

#End Region

#Region "    Properties"

  Private Property VALUE_COMPUTED_TEMP As String

  <NotMapped>
  Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      Return VALUE_MAIN
    End Get
    Set(value As String)
      ' Input that is empty or only whitespace, such as "   ", is stored as Nothing, so VALUE
      ' reads back Nothing rather than the spaces.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      VALUE_MAIN = value
    End Set
  End Property

  <NotMapped>
  Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
    Get
      ' Gives String.Empty instead of failing when no RndvAu is linked.
      Return If(Me.RndvAu IsNot Nothing, Me.RndvAu.FORMAT, String.Empty)
    End Get
  End Property

  ''' <summary>
  ''' Key order: ROOT_PARENT_ID is 1, IC is 2 and ICNODE is 3.
  ''' </summary>
  <EntityKey(1)>
  Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
    Get
      Return _EN
    End Get
    Set(value As Decimal)
      _EN = value
    End Set
  End Property

  <EntityKey(2)>
  Public Property IC As Decimal

  <EntityKey(3)>
  Public Property ICNODE As Decimal

  Public Property AU As Decimal Implements Common.Interfaces.IAttributeEntity.AU

  Public Property AU_VERSION As Decimal Implements Common.Interfaces.IAttributeEntity.AU_VERSION

  Public Property AUSEQ As Decimal Implements Common.Interfaces.IAttributeEntity.AUSEQ

  <Obsolete>
  Public Property VALUE_COMPUTED As String
    Get
      Return _VALUE_COMPUTED
    End Get
    Protected Set(value As String)
      _VALUE_COMPUTED = value
      ' Keeps VALUE_COMPUTED_TEMP in step with each assignment made through this setter.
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

#Region "   Audit"

  Private Property mWHAT As String

  Public Property WHAT As String Implements Common.History.IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once WHAT holds the ObjectCreated description, later assignments are ignored, so an entity
      ' marked as created keeps that marker.
      If mWHAT <> Common.Enums.What.ObjectCreated.GetDescription() Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

  Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

  Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

  Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

#End Region

#Region "   Others"

  <NotMapped>
  <IgnoreSerialization>
  Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

  'Call back function to return the language
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' ToList builds a new list on each call, so adding to the result leaves the entity's
      ' collection unchanged; use AttachLanguageEntity to add a row.
      Return Me.RndvEnIcAuLang.Cast(Of ILanguageEntity)().ToList()
    End Get
  End Property

  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' A Nothing argument is skipped, and any other type than RndvEnIcAuLang makes CType throw.
    If aLangEntity Is Nothing Then Exit Sub
    Me.RndvEnIcAuLang.Add(CType(aLangEntity, RndvEnIcAuLang))
  End Sub
#End Region

#Region "   Navigation"

  Public Overridable Property RndvEnIcAuLang As ICollection(Of RndvEnIcAuLang)

  Public Overridable Property RndvAu As RndvAu

  Public Overridable Property RndvEnIc As RndvEnIc

#End Region

#End Region

#Region "    Methods"

  Public Overrides Function ToString() As String
    ' The text form comes from RnDConnection.GetStringFunction, not from this class.
    Return RnDConnection.GetStringFunction(Me)
  End Function
#End Region

End Class
