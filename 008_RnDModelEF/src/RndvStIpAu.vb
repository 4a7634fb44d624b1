' Defines an auditable, history-enabled entity holding one attribute value, keyed by
' ROOT_PARENT_ID, VERSION, IP and SEQ, whose VALUE can be localised. VALUE works in two modes,
' chosen by whether a language delegate is assigned. With no delegate it reads and writes
' VALUE_MAIN directly. With a delegate, writes are forwarded to the delegate and reads come from
' the private copy in VALUE_COMPUTED_TEMP. Language rows live in RndvStIpAuLang and are added
' through AttachLanguageEntity, and their VALUE maps onto the parent attribute's DEFAULT_VALUE
' through a mapping stored once per type name.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.Enums

<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStIpAuHsDetails))>
Partial Public Class RndvStIpAu
    Inherits BaseEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IHasLocalizableValue, IHasParentLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

    Public Sub New()
        ' Seeds the read-back copy from VALUE_COMPUTED so that VALUE has something to return in
        ' delegate mode before any write; history recording is on unless a caller turns it off.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        Me.RndvStIpAuLang = New HashSet(Of RndvStIpAuLang)
    End Sub

    Public Property RndvAuInternal As RndvAu
    ''' <summary>
    ''' Exposes the same backing field as RndvAuInternal under the interface name, so setting either
    ''' property sets both.
    ''' </summary>
    Private Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu
        Get
            Return _RndvAuInternal
        End Get
        Set
            _RndvAuInternal = Value
        End Set
    End Property


    ''' <summary>
    ''' The internal attribute entity acts as the language parent, which lets language handling
    ''' reach the owning attribute's own language data.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.InternalRndvAu
        End Get
    End Property

    Public Property DEFAULT_VALUE As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo)
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get

            ' The key is the type name, so the first call stores the mapping and later calls
            ' return the stored one. The single entry pairs the language row's VALUE property with
            ' the parent attribute language row's DEFAULT_VALUE.
            Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(GetType(RndvStIpAu).Name,
                                                                                      New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo)() From
            {
                {
                    GetType(RndvStIpAuLang).GetProperty(NameOf(VALUE)), GetType(RndvAuLang).GetProperty(NameOf(Global.RnD.Model.EF.RndvAuLang.DEFAULT_VALUE))
                }
            })
        End Get
    End Property

    Private Property VALUE_COMPUTED_TEMP As String

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' In delegate mode the stored VALUE_MAIN may be stale, so the last value written or
            ' computed is returned instead.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank input is normalised, so "   " is stored and forwarded as Nothing rather than
            ' as whitespace.
            If (String.IsNullOrWhiteSpace(value)) Then
                value = Nothing
            End If
            If (UpdateLanguageInstanceDelegate IsNot Nothing) Then
                ' Single throws unless the cached localizable properties for this type contain
                ' exactly one property named VALUE.
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvStIpAu)).Single(Function(x) x.Name = NameOf(VALUE)), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated in both branches so that a read in delegate mode returns exactly what was
            ' just written.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Empty when the attribute navigation is not loaded, so callers never get Nothing from this
    ''' property.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If (Me.RndvAu IsNot Nothing) Then
                Return Me.RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Shares its backing field with UpdateLanguageInstanceDelegate; assigning it switches VALUE
    ''' into delegate mode.
    ''' </summary>
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' used by WCF service to notify any changes back to entity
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
    ''' Builds a new list on each call, so adding to or removing from the result leaves
    ''' RndvStIpAuLang unchanged.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvStIpAuLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored; with the HashSet created in the constructor, an entity already present
    ''' is not added twice.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If (aLangEntity IsNot Nothing) Then
            Me.RndvStIpAuLang.Add(aLangEntity)
        End If
    End Sub

    Public Property ST As Decimal
    ''' <summary>
    ''' ST and ROOT_PARENT_ID share the field _ST, so the key's first column can be set through
    ''' either name.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _ST
        End Get
        Set(value As Decimal)
            _ST = value
        End Set
    End Property

    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    Private _IP As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = value
        End Set
    End Property

    Private _IP_VERSION As Decimal
    Public Property IP_VERSION As Decimal
        Get
            Return _IP_VERSION
        End Get
        Set(value As Decimal)
            _IP_VERSION = value
        End Set
    End Property

    Private _SEQ As Decimal
    <EntityKey(5)>
    Public Property SEQ As Decimal
        Get
            Return _SEQ
        End Get
        Set(value As Decimal)
            _SEQ = value
        End Set
    End Property

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ


    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' The protected setter also refreshes VALUE_COMPUTED_TEMP, so a newly loaded computed value
    ''' becomes what VALUE returns in delegate mode.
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
    ''' Written by the VALUE setter only when no language delegate is assigned.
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
            ' Once WHAT holds the IP_DESCRIPTION description, it is locked and later assignments
            ' are silently dropped.
            If mWHAT <> Global.RnD.Common.Enums.What.IP_DESCRIPTION.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable object, so audit code reaches WHAT, TR_SEQ and EV_SEQ
    ''' directly on it.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvIp As RndvIp

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvStIpAuLang As ICollection(Of RndvStIpAuLang)

    ''' <summary>
    ''' Text formatting is delegated entirely to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)

    End Function
End Class
