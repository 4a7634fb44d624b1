' Defines two persisted attribute rows: RndvPcAu links an attribute definition (RndvAu) and a
' value to a PC parent, and RndvDcAu does the same for a DC parent that is also keyed by VERSION.
' In both classes, VALUE is read and written in one of two ways. When
' UpdateLanguageInstanceDelegate is set, writes go to that delegate and reads come from a private
' cached copy; otherwise both use VALUE_MAIN. ROOT_PARENT_ID is an alias for the parent key, so
' generic attribute code can address either class. Format and filtering both defer to the linked
' RndvAu, and WHAT stops changing once it records a relation addition.
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<ObjectType(ObjectType.PriceAttribute, 31)>
<HistoryTable(GetType(RndvPcHs))>
<ParentEntityType(GetType(RndvPc))>
<HistoryDetails(GetType(RndvPcAuHsDetails))>
Partial Public Class RndvPcAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IFilterableEntity, IHasLocalizableValue, IAttributeEntity, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' History is switched on and the language set starts empty, so AttachLanguageEntity can add to
    ''' it before anything is loaded.
    ''' </summary>
    Public Sub New()
        ' Seeds the cached value from VALUE_COMPUTED; the protected VALUE_COMPUTED setter keeps
        ' the cache in step when that column is filled later.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvPcAuLang = New HashSet(Of RndvPcAuLang)
    End Sub

#Region "BaseEntity"

    ''' <summary>
    ''' Filtering and the parent language view both resolve to the linked attribute definition, and
    ''' both return Nothing until RndvAu is set.
    ''' </summary>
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

#End Region

#Region "#OverridableLanguageEntity"

    ''' <summary>
    ''' Last value seen by VALUE or VALUE_COMPUTED; VALUE returns it while a language delegate is
    ''' attached.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

#End Region


#Region "#Localizable"

    ''' <summary>
    ''' Pairs the VALUE column of RndvPcAuLang with DEFAULT_VALUE of RndvAuLang, the matching column
    ''' on the view returned by ParentView; the pair is cached under the runtime type name.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {{GetType(RndvPcAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' Read path: with a delegate attached, the cached copy is returned; without one, the stored
    ''' VALUE_MAIN is returned.
    ''' </summary>
    <IgnoreSerialization>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace input is stored as Nothing, so "" and "  " both clear the value.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            ' With a delegate, the write goes to the language layer along with the VALUE property
            ' metadata, and VALUE_MAIN is left untouched; Single throws unless exactly one cached
            ' property is named VALUE.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item(NameOf(RndvPcAu)).Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated on both branches, so a read on the delegate path returns exactly what was
            ' just written.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string is returned while RndvAu is not loaded.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Whether this delegate is present decides which path VALUE takes: the language path or
    ''' VALUE_MAIN.
    ''' </summary>
    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to the result does not change RndvPcAuLang;
    ''' use AttachLanguageEntity for that.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvPcAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored; any other argument is converted to RndvPcAuLang when it is added.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvPcAuLang.Add(aLangEntity)
        End If
    End Sub

#End Region

#Region "#EntityKey"

    Public Property PC As Decimal
    ''' <summary>
    ''' Setting ROOT_PARENT_ID = 5 sets PC = 5, and reading it returns PC.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return PC
        End Get
        Set(value As Decimal)
            PC = value
        End Set
    End Property

#End Region

#Region "#Attribute"

    Public Property AU As Decimal Implements IAttributeEntity.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' The setter also refreshes VALUE_COMPUTED_TEMP, so a loaded VALUE_COMPUTED becomes what VALUE
    ''' returns in delegate mode.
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

    Private _VALUE_MAIN As String
    ''' <summary>
    ''' Used by VALUE when no language delegate is attached; code outside the class hierarchy writes
    ''' it only through VALUE.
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

#End Region

#Region "#History Properties"

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the RELATION_ADDED description, later assignments are dropped, so
            ' subsequent changes cannot overwrite that marker.
            If mWHAT <> Common.Enums.What.RELATION_ADDED.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own audit record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "#DesignTime"

    ''' <summary>
    ''' Navigation properties; RndvAu supplies Format, filtering and the parent language view.
    ''' </summary>
    Overridable Property RndvPc As RndvPc

    Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Overridable Property RndvPcAuLang As ICollection(Of RndvPcAuLang)

#End Region

#Region "#Brief"

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, not from this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class

<ObjectType(ObjectType.DocumentAttribute, 11)>
<HistoryTable(GetType(RndvDcHs))>
<HistoryDetails(GetType(RndvDcAuHsDetails))>
Partial Public Class RndvDcAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IFilterableEntity, IHasLocalizableValue, IAttributeEntity, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Same start-up as RndvPcAu: the cache is seeded, history is on, and the language set starts
    ''' empty.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvDcAuLang = New HashSet(Of RndvDcAuLang)
    End Sub

#Region "BaseEntity"

    ''' <summary>
    ''' Filtering resolves to the attribute definition; unlike RndvPcAu, this class exposes no
    ''' parent language view or property mapping.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvAu
        End Get
    End Property

#End Region

#Region "#OverridableLanguageEntity"

    Private Property VALUE_COMPUTED_TEMP As String

#End Region

#Region "#Localizable"

    ''' <summary>
    ''' Same rules as RndvPcAu.VALUE: with a delegate, VALUE uses the cached copy and the language
    ''' layer, otherwise VALUE_MAIN, and blank input becomes Nothing.
    ''' </summary>
    <IgnoreSerialization>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Looks up the VALUE metadata registered under RndvDcAu rather than RndvPcAu.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item(NameOf(RndvDcAu)).Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvDcAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvDcAuLang.Add(aLangEntity)
        End If
    End Sub

#End Region

#Region "#EntityKey"

    Public Property DC As Decimal
    ''' <summary>
    ''' DC and VERSION together form the key, and ROOT_PARENT_ID is an alias for DC.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return DC
        End Get
        Set(value As Decimal)
            DC = value
        End Set
    End Property

    ''' <summary>
    ''' Second key part: two rows with the same DC but different VERSION values are distinct
    ''' entities.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal

#End Region

#Region "#Attribute"

    Public Property AU As Decimal Implements IAttributeEntity.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the cache in step with a loaded VALUE_COMPUTED.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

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

#End Region

#Region "#History Properties"

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same rule as in RndvPcAu: WHAT is frozen once it records RELATION_ADDED.
            If mWHAT <> Common.Enums.What.RELATION_ADDED.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "#DesignTime"

    ''' <summary>
    ''' Unlike RndvPcAu, this class has no navigation property to its parent; only the attribute
    ''' definition and the language rows are linked.
    ''' </summary>
    Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Overridable Property RndvDcAuLang As ICollection(Of RndvDcAuLang)

#End Region

#Region "#Brief"

    ''' <summary>
    ''' Uses the same shared string function as RndvPcAu.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
