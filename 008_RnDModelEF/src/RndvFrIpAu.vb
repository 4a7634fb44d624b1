' Holds one value row under an RndvFrIp item, keyed by the parent FR, FR_VERSION, CONTEXT, IP and
' SEQ, and linked to an RndvAu and a set of per-language RndvFrIpAuLang rows. Callers read and
' write the text through VALUE, which stores it in VALUE_MAIN after turning blank input into
' Nothing. VALUE_COMPUTED keeps a mirror copy in VALUE_COMPUTED_TEMP. The audit members carry the
' change kind and sequence numbers, and the entity hands itself out as its own auditable entity
' with history on from construction.
Option Strict On
Option Explicit On

Imports RnD.Common
Imports RnD.Common.Enums

<Attributes.HistoryTable(GetType(RndvFrHs))>
<Attributes.HistoryDetails(GetType(RndvFrIpAuHsDetails))>
Partial Public Class RndvFrIpAu
    Inherits BaseEntity
    Implements Common.Interfaces.IHasLocalizableValue
    Implements Common.Interfaces.IAttributeEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IHasAttributeEntity(Of RndvAu)

    ''' <summary>
    ''' Copies whatever VALUE_COMPUTED holds into VALUE_COMPUTED_TEMP. Starts the language
    ''' collection as an empty HashSet so AttachLanguageEntity can add to it without a null check.
    ''' </summary>
    Public Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True ' uten dette feiler det på insert

        RndvFrIpAuLang = New HashSet(Of RndvFrIpAuLang)
    End Sub

#Region "Value Computed"

    ''' <summary>
    ''' VALUE never holds an empty or whitespace string: setting "" or "   " stores Nothing, and
    ''' reading it back returns Nothing.
    ''' </summary>
    Public Property VALUE As String Implements Common.Interfaces.IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            Return VALUE_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            VALUE_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Written by both the constructor and the VALUE_COMPUTED setter, so it follows every
    ''' assignment made through that setter.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Falls back to an empty string when the RndvAu navigation is not set, so readers of Format
    ''' never get Nothing.
    ''' </summary>
    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
        End Get
    End Property

#End Region

#Region "DVH_ZZ_ENTITY_BASE"
    <Attributes.IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance _
        Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
    ''' <summary>
    ''' Builds a new list on each call, so adding to or removing from the returned collection leaves
    ''' RndvFrIpAuLang unchanged; use AttachLanguageEntity to add a row.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvFrIpAuLang.Cast(Of Common.Interfaces.ILanguageEntity)().ToList()
        End Get
    End Property
    ''' <summary>
    ''' Nothing is ignored. An object that is not an RndvFrIpAuLang makes DirectCast throw
    ''' InvalidCastException. With the constructor's HashSet, a row already held is not added twice.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvFrIpAuLang.Add(DirectCast(aLangEntity, RndvFrIpAuLang))
        End If
    End Sub
#End Region

#Region "Primary Key"

    'Special case where not all parents found in the hierarchy are IDENTITY_INSERT - have to use key from CONTEXT
    Public Property FR As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID has no storage of its own and shares the _FR backing field with FR. Setting
    ''' ROOT_PARENT_ID to 42 makes FR 42, and the reverse also holds. The first key position is
    ''' declared here rather than on FR.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _FR
        End Get
        Set(value As Decimal)
            _FR = value
        End Set
    End Property

    <Attributes.EntityKey(2)>
    Public Property FR_VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property CONTEXT As Decimal

    <Attributes.EntityKey(4)>
    Public Property IP As Decimal

    ''' <summary>
    ''' Carries no EntityKey attribute, so the key runs ROOT_PARENT_ID, FR_VERSION, CONTEXT, IP, SEQ
    ''' at positions 1, 2, 3, 4 and 6.
    ''' </summary>
    Public Property IP_VERSION As Decimal

    <Attributes.EntityKey(6)>
    Public Property SEQ As Decimal

#End Region

    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' Besides storing the value, the protected setter copies it into VALUE_COMPUTED_TEMP, so the
    ''' two stay equal.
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
    ''' Only this class and derived ones can set it directly, which skips the blank-to-Nothing rule
    ''' that VALUE applies.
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


#Region "Audit"

    Public Property AU As Decimal Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT equals the description of What.COMPUTED_VALUE it is locked. Setting WHAT
            ' to that description and then to any other text leaves the description in place.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.COMPUTED_VALUE) Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own audit record, so audit code reads WHAT, TR_SEQ and EV_SEQ straight
    ''' from this object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region


    Public Overridable Property RndvFrIp As RndvFrIp

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    ''' <summary>
    ''' Kan være fler språk for 1 entitet
    ''' </summary>
    Public Overridable Property RndvFrIpAuLang As ICollection(Of RndvFrIpAuLang)

    ''' <summary>
    ''' The text form is produced by the shared RnDConnection.GetStringFunction rather than from
    ''' fields here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
