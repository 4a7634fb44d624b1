' Defines three entity classes whose one text column can be held either in a main column or in
' per-language child rows. Each class has a language delegate, normally empty. When the delegate
' is set, writing the localizable property sends the value and its cached property metadata to the
' delegate, and reading returns a computed copy. When it is not set, writes go to the main column.
' RndvPrMtAu also carries audit fields and history attributes, and links its language VALUE to the
' parent attribute's DEFAULT_VALUE.
Option Explicit On
Option Strict On

Imports LorriVio.Logger

Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports System.Linq.Expressions
Imports System.Reflection
Imports Z.EntityFramework.Extensions
Imports System.Data.Entity


''' <summary>
''' History rows for this entity go to the RndvPrHs table, with detail records of type
''' RndvPrMtAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvPrHs))>
<HistoryDetails(GetType(RndvPrMtAuHsDetails))>
Public Class RndvPrMtAu
    Inherits BaseEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IEntity
    Implements IHasLocalizableValue
    Implements IAuditable
    Implements IHasParentLanguageEntity
    Implements IHasAuditableEntity

    ''' <summary>
    ''' PR and ROOT_PARENT_ID both read and write this one field, so setting either one changes the
    ''' other.
    ''' </summary>
    Private _PR As Decimal
    Public Property PR As Decimal
        Get
            Return _PR
        End Get
        Set(value As Decimal)
            _PR = value
        End Set
    End Property
    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

#Region "Interface implementations and local helpers"
#Region "---------- IHasInternalAttributeEntity<RndvAu> ----------"
    ''' <summary>
    ''' The attribute this entity belongs to, returned by ParentView as its language parent.
    ''' </summary>
    Private Property RndvAuInternal As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvAuInternal
        End Get
    End Property


#End Region


#Region "---------- IHasLanguageEntity ----------"

    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate ' Delegate to add language instance to entitiy

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list on each call, so adding to the result does not change
            ' RndvPrMtAuLang; use AttachLanguageEntity instead.
            Return Me.RndvPrMtAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' A Nothing argument is ignored, and an entity of any other language type makes CType
            ' throw InvalidCastException.
            Me.RndvPrMtAuLang.Add(CType(aLangEntity, RndvPrMtAuLang))
        End If
    End Sub
    Friend ReadOnly Property LocalizablePropertyNameMapping As System.Collections.Generic.Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by the runtime type name. The mapping dictionary passed as the
            ' argument is built on every call, before the lookup runs.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.[GetType]().Name, New System.Collections.Generic.Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo)() From {
                                    {GetType(RndvPrMtAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                                })
        End Get
    End Property

    ''' <summary>
    ''' Starts as whatever VALUE_COMPUTED holds when the object is built. After that, the
    ''' VALUE_COMPUTED setter and the VALUE setter keep it up to date.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

#End Region

#Region "---------- IEntityWithFormat ----------"
    ''' <summary>
    ''' Returns String.Empty rather than Nothing when no RndvAu is attached.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            Return If(Me.RndvAu IsNot Nothing,
                Me.RndvAu.FORMAT,
                String.Empty)
        End Get
    End Property
#End Region

#End Region

#Region "---------- Columns ----------"

    ''' <summary>
    ''' An alias for PR that stores nothing of its own; it is the first part of the composite key.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _PR
        End Get
        Set(value As Decimal)
            _PR = value
        End Set
    End Property

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property MT As Decimal

    Public Property MT_VERSION As Decimal

    ''' <summary>
    ''' Together with ROOT_PARENT_ID, VERSION and MT, this forms the composite entity key;
    ''' MT_VERSION and the AU columns are not part of it.
    ''' </summary>
    <EntityKey(5)>
    Public Property SEQ As Decimal

    Public Property AU As Decimal Implements IAttributeEntityBase.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' Also copies the value into VALUE_COMPUTED_TEMP, so a value loaded into this column
            ' is what VALUE returns while the delegate is set.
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

#End Region

#Region "---------- Historisation and special loading functions ----------"

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.ObjectCreated, later assignments are
            ' ignored. Example: Nothing, then ObjectCreated, then any other value leaves
            ' ObjectCreated. The first assignment always passes, because Nothing compares as an
            ' empty string.
            If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.ObjectCreated) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity audits itself, so this returns the same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "---------- Navigation ----------"

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvPrMtAuLang As ICollection(Of RndvPrMtAuLang)

#End Region

#Region "Custom Code"

    ''' <summary>
    ''' Sets EnableHistory to True by default and starts with an empty set of language rows, so the
    ''' navigation collection is never Nothing for a new object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.EnableHistory = True
        Me.RndvPrMtAuLang = New HashSet(Of RndvPrMtAuLang)()
    End Sub

#Region "Localization Field Property Accessor"

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With the delegate set, this reads the temp copy that the setter keeps; without it,
            ' it reads VALUE_MAIN.
            Return If(Me.AddLanguageInstanceDelegate IsNot Nothing, Me.VALUE_COMPUTED_TEMP, Me.VALUE_MAIN)
        End Get
        Set(value As String)
            ' Empty or whitespace input such as "  " is stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the cached property list for "RndvPrMtAu" has no entry named
                ' VALUE, or more than one.
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPrMtAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                Me.VALUE_MAIN = value
            End If
            ' Runs in both branches, so a read right after a write returns the value just written,
            ' whichever branch stored it.
            Me.VALUE_COMPUTED_TEMP = value
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Text formatting is delegated to the shared GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' A label text stored per LABEL and LANGUAGE. Its TEXT uses the same main-or-delegate pattern, but
''' with no audit fields.
''' </summary>
Public Class RndvRpLabel
    Inherits BaseEntity
    Implements IEntity
    Implements IHasLanguageEntity

    Private _TEXT_COMPUTED As String
    Private _TEXT_MAIN As String

    Public Sub New()
        MyBase.New()
        Me.RndvRpLabelLang = New HashSet(Of RndvRpLabelLang)()
    End Sub

#Region "---------- IHasLanguageEntity ----------"

    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate ' Delegate to add language instance to entitiy

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a copy; adding to it leaves RndvRpLabelLang unchanged.
            Return Me.RndvRpLabelLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is ignored; an object that is not RndvRpLabelLang makes the cast throw.
            Me.RndvRpLabelLang.Add(CType(aLangEntity, RndvRpLabelLang))
        End If
    End Sub

#End Region

#Region "---------- Columns ----------"

    ''' <summary>
    ''' LABEL and LANGUAGE together form the entity key.
    ''' </summary>
    <EntityKey(1)>
    Public Property LABEL As String

    <EntityKey(2)>
    Public Property LANGUAGE As Decimal

    <Obsolete>
    Public Property TEXT_COMPUTED As String
        Get
            Return _TEXT_COMPUTED
        End Get
        Protected Set(value As String)
            _TEXT_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property TEXT_MAIN As String
        Get
            Return _TEXT_MAIN
        End Get
        Protected Set(value As String)
            _TEXT_MAIN = value
        End Set
    End Property

    Public Overridable Property RndvRpLabelLang As ICollection(Of RndvRpLabelLang)

#End Region

#Region "Localization Field Property Accessor"

    ''' <summary>
    ''' Field mapping (3) to 'RndvRpLabelLang.TEXT' in table 'RND_RP_LABEL' (Localized)
    ''' </summary>
    <IgnoreTrack>
    Public Property TEXT As String
        Get
            ' Unlike RndvPrMtAu, this reads TEXT_COMPUTED directly, because the setter writes that
            ' column itself.
            Return If(Me.AddLanguageInstanceDelegate IsNot Nothing, Me.TEXT_COMPUTED, Me.TEXT_MAIN)
        End Get
        Set(value As String)
            ' Whitespace-only text is turned into Nothing before it is stored.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one cached localizable property of "RndvRpLabel" is
                ' named TEXT.
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRpLabel").Single(Function(x) x.Name = "TEXT"), value, Me)
            Else
                Me.TEXT_MAIN = value
            End If
            ' Set in both branches, so with the delegate present the getter returns the last value
            ' written.
            Me.TEXT_COMPUTED = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Uses the shared string formatter.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' A report type keyed by RP_TP, holding a localizable description, its report definitions and its
''' language rows.
''' </summary>
Public Class RndvRpTp
    Inherits BaseEntity
    Implements IEntity
    Implements IHasLanguageEntity

    Private _DESCRIPTION_COMPUTED As String
    Private _DESCRIPTION_MAIN As String

    Public Sub New()
        MyBase.New()
        ' Both navigation collections start as empty sets, so callers can add to them right away.
        Me.RndvRpDef = New HashSet(Of RndvRpDef)()
        Me.RndvRpTpLang = New HashSet(Of RndvRpTpLang)()
    End Sub


#Region "---------- IHasLanguageEntity ----------"

    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate ' Delegate to add language instance to entitiy

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is made on each call; changes to it do not reach RndvRpTpLang.
            Return Me.RndvRpTpLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Only RndvRpTpLang instances can be attached; Nothing is skipped.
            Me.RndvRpTpLang.Add(CType(aLangEntity, RndvRpTpLang))
        End If
    End Sub

#End Region

#Region "---------- Columns ----------"

    <EntityKey(1)>
    Public Property RP_TP As String

    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Overridable Property RndvRpDef As ICollection(Of RndvRpDef)

    Public Overridable Property RndvRpTpLang As ICollection(Of RndvRpTpLang)

#End Region

#Region "Localization Field Property Accessor"

    ''' <summary>
    ''' Field mapping (37) to 'RndvRpTpLang.DESCRIPTION' in table 'RND_RP_TP' (Localized)
    ''' </summary>
    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            ' Chooses the computed copy when language handling is active, and the main column
            ' otherwise.
            Return If(Me.AddLanguageInstanceDelegate IsNot Nothing, Me.DESCRIPTION_COMPUTED, Me.DESCRIPTION_MAIN)
        End Get
        Set(value As String)
            ' Blank descriptions are stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.AddLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup needs exactly one entry named DESCRIPTION under "RndvRpTp",
                ' or Single throws.
                Me.AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRpTp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If
            ' Keeps DESCRIPTION_COMPUTED equal to the last written value in both branches.
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Formatting is left to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
