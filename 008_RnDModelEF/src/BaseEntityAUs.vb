' Defines two entity classes: an attribute value on a BOM item and an attribute value on a
' workflow type. Each joins a composite key, a localizable VALUE, audit fields and navigation
' properties. When a language-update delegate is set, writes to VALUE go to that delegate and
' reads come from a temporary copy. When no delegate is set, reads and writes use VALUE_MAIN.
' Translations live in a collection created in the constructor, which AttachLanguageEntity fills
' and LanguageView copies out. Each class maps its translation VALUE to the attribute's
' DEFAULT_VALUE, cached under its type name, and WHAT stops changing once it holds the Created
' description.
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Extensions

''' <summary>
''' BOM item attribute value whose ParentView and Format both come from the RndvAu navigation
''' property, with translations held in RndvBomItemAuLang.
''' </summary>
<HistoryTable(GetType(RndvBomItemHs))>
<HistoryDetails(GetType(RndvBomItemAuHsDetails))>
Public Class RndvBomItemAu
    Inherits BaseEntity
    Implements IHasLocalizableValue
    Implements IAttributeEntity
    Implements IHasOverridableLanguageEntity
    Implements IHasParentLanguageEntity
    Implements IEntity, IAuditable
    Implements IHasAuditableEntity
    Implements IHasAttributeEntity(Of RndvAu)

    ''' <summary>
    ''' _SP backs both SP and ROOT_PARENT_ID, so writing either changes the other; setting
    ''' ROOT_PARENT_ID to 5 makes SP read 5.
    ''' </summary>
    Private _SP As Decimal
    Public Property SP As Decimal
        Get
            Return _SP
        End Get
        Set(value As Decimal)
            _SP = value
        End Set
    End Property
    Private _VALUE_MAIN As String
    Private _VALUE_COMPUTED As String

    Public Sub New()
        ' Runs before any loader or object initializer sets properties, so this copies Nothing;
        ' the VALUE_COMPUTED setter keeps the copy current after that.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        ' Creating the set here means AttachLanguageEntity and LanguageView never meet Nothing on
        ' a newly built entity.
        Me.RndvBomItemAuLang = New HashSet(Of RndvBomItemAuLang)()
    End Sub

    ''' <summary>
    ''' Returns Nothing until RndvAu is assigned or loaded.
    ''' </summary>
    Private ReadOnly Property ParentView() As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by runtime type name, so a derived type gets its own entry; the
            ' dictionary argument is built on every call, even when an entry already exists.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(
                Me.GetType().Name,
                New Dictionary(Of PropertyInfo, PropertyInfo) From {
                    {GetType(RndvBomItemAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                })
        End Get
    End Property

    ''' <summary>
    ''' A variable used to store the computed VALUE value, when in Translation Mode
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate set, a read returns the last value written through VALUE or loaded
            ' through VALUE_COMPUTED, not the stored VALUE_MAIN.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank and whitespace-only input is stored as Nothing, so "   " and Nothing end up
            ' the same.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one registered localizable property named VALUE
                ' exists; VALUE_MAIN is left untouched in this branch.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvBomItemAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Set in both branches, so a read in translation mode returns what was just written.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property EntityFormat() As String Implements IEntityWithFormat.Format
        Get
            ' Returns an empty string while the RndvAu navigation is not loaded.
            Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Cast and ToList build a new list, so adding to it leaves RndvBomItemAuLang
            ' unchanged; use AttachLanguageEntity to add.
            Return Me.RndvBomItemAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing entity is ignored. Any other ILanguageEntity type makes CType throw
        ' InvalidCastException, and while the collection is still the constructor's HashSet, a
        ' duplicate is ignored.
        If aLangEntity Is Nothing Then Return
        Me.RndvBomItemAuLang.Add(CType(aLangEntity, RndvBomItemAuLang))
    End Sub

    ''' <summary>
    ''' ROOT_PARENT_ID and the seven keys below form an eight-part key in the order the EntityKey
    ''' numbers give.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _SP
        End Get
        Set(value As Decimal)
            _SP = value
        End Set
    End Property

    <EntityKey(2)>
    Public Property SP_VERSION As Decimal

    <EntityKey(3)>
    Public Property LO As Decimal

    <EntityKey(4)>
    Public Property ALTERNATIVE As Decimal

    <EntityKey(5)>
    Public Property BOM_USAGE As Decimal

    <EntityKey(6)>
    Public Property ITEM_NUMBER As Decimal

    <EntityKey(7)>
    Public Property ICNODE As Decimal

    <EntityKey(8)>
    Public Property IINODE As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    ''' <summary>
    ''' The setter is Protected, so outside code writes through VALUE, which also applies the
    ''' blank-to-Nothing rule.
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

    ''' <summary>
    ''' Setting this also refreshes VALUE_COMPUTED_TEMP, so a loaded computed value is what VALUE
    ''' shows in translation mode.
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

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Created description, later assignments are dropped; setting
            ' Created and then another value leaves Created.
            If mWHAT <> RnD.Common.Enums.What.Created.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' The constructor turns this on for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own audit target.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvBomItem As RndvBomItem
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvBomItemAuLang As ICollection(Of RndvBomItemAuLang)

    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Workflow type attribute value with the same VALUE, language and audit rules as RndvBomItemAu.
''' Its language parent is InternalRndvAu, while Format still reads the RndvAu navigation.
''' </summary>
<HistoryTable(GetType(RndvWfTpHs))>
<HistoryDetails(GetType(RndvWfTpAuHsDetails))>
Public Class RndvWfTpAu
    Inherits BaseEntity
    Implements IHasLocalizableValue
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IHasParentLanguageEntity
    Implements IEntity, IAuditable
    Implements IHasAuditableEntity

    Private _WF_TP As Decimal
    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

    Public Sub New()
        ' As in RndvBomItemAu, this copies Nothing at construction, and the VALUE_COMPUTED setter
        ' updates it later.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvWfTpAuLang = New HashSet(Of RndvWfTpAuLang)()
    End Sub

    ''' <summary>
    ''' ParentView reads this private property, so the language parent can differ from the RndvAu
    ''' navigation.
    ''' </summary>
    Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu

    Private ReadOnly Property ParentView() As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' Returns Nothing until InternalRndvAu is assigned.
            Return InternalRndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Maps the RndvWfTpAuLang VALUE to the RndvAuLang DEFAULT_VALUE, cached under this
            ' class's type name.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(
                Me.GetType().Name,
                New Dictionary(Of PropertyInfo, PropertyInfo) From {
                    {GetType(RndvWfTpAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                })
        End Get
    End Property

    ''' <summary>
    ''' A variable used to store the computed VALUE value, when in Translation Mode
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate set, reads return the last value written through VALUE or loaded
            ' through VALUE_COMPUTED.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only input is stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The lookup key "RndvWfTpAu" must have exactly one localizable property named
                ' VALUE, or Single throws.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfTpAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated in both branches, so the next read in translation mode returns this value.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property EntityFormat() As String Implements IEntityWithFormat.Format
        Get
            ' Returns an empty string when RndvAu is Nothing.
            Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a copy, so changes to it do not reach RndvWfTpAuLang.
            Return Me.RndvWfTpAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored, and a language entity of another type makes CType throw.
        If aLangEntity Is Nothing Then Return
        Me.RndvWfTpAuLang.Add(CType(aLangEntity, RndvWfTpAuLang))
    End Sub

    ' The WF_TP key column; ROOT_PARENT_ID is the same value under the attribute interface name.
    Public Property WF_TP As Decimal
        Get
            Return ROOT_PARENT_ID
        End Get
        Set(value As Decimal)
            ROOT_PARENT_ID = value
        End Set
    End Property
    ''' <summary>
    ''' The first key part is _WF_TP, which WF_TP also reads and writes.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _WF_TP
        End Get
        Set(value As Decimal)
            _WF_TP = value
        End Set
    End Property

    ''' <summary>
    ''' Second key part, so one workflow type can carry attribute rows for several versions.
    ''' </summary>
    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' Keeping the temp copy in step here lets translation-mode reads show the loaded
            ' computed value.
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
            ' Only reachable from this class or derived classes; outside writes go through VALUE.
            _VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After the Created description is stored, WHAT keeps it and ignores later values.
            If mWHAT <> RnD.Common.Enums.What.Created.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Set to True in the constructor.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvWfTp As RndvWfTp
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    ''' <summary>
    ''' Holds the translations that AttachLanguageEntity adds and LanguageView copies.
    ''' </summary>
    Public Overridable Property RndvWfTpAuLang As ICollection(Of RndvWfTpAuLang)

    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
