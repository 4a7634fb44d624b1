' An entity holding one localizable attribute value, keyed by five decimal columns, with audit
' fields, a parent attribute definition (RndvAu) and a collection of per-language rows. VALUE
' works in one of two modes. When a language delegate is set, writes go to the delegate and reads
' come from a private temp field. Otherwise both reads and writes use VALUE_MAIN. A shared
' metadata cache maps this entity's language VALUE onto the parent's language DEFAULT_VALUE. Audit
' state keeps a "created" marker from being overwritten.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvEnIcHs))>
<HistoryDetails(GetType(RndvEnIiPsAuHsDetails))>
Partial Public Class RndvEnIiPsAu
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements IAuditable, IHasAttributeEntity(Of RndvAu)
    Implements IEventRules, IHasLocalizableValue, IAttributeEntity, IHasOverridableLanguageEntity, IHasParentLanguageEntity


    Sub New()
        ' VALUE_COMPUTED still holds its default here, so the temp starts as Nothing. Later loads
        ' through the VALUE_COMPUTED setter refresh it.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
    
        ' Creating the collection up front lets AttachLanguageEntity and LanguageView work on a
        ' new instance without a null check.
        Me.RndvEnIiPsAuLang = New HashSet(Of RndvEnIiPsAuLang)
    End Sub

#Region "Language Properties"

#Region "Parent Language Components"

    ''' <summary>
    ''' Whether this delegate is set decides which mode VALUE's getter and setter use.
    ''' </summary>
    Dim _AddLanguageInstanceDelegate As AddLanguageInstance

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
    ''' Returns the RndvAu navigation, which is Nothing if the parent has not been loaded or
    ''' assigned.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvAu
        End Get
    End Property

#End Region

    'Localization of Language Entity On Parent Entity
#Disable Warning BC42030
    <LocalizablePropertyMapping("VALUE")>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Keyed by the runtime type name, so the first caller stores the mapping and later
            ' calls get the stored dictionary back.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo)() From {
                {GetType(RndvEnIiPsAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                                                                                                         })
        End Get
    End Property

#Enable Warning BC42030

    ''' <summary>
    ''' Holds the last value written through VALUE or VALUE_COMPUTED. It is read only while the
    ''' delegate is set.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    <IgnoreSerialization>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    <LocalizablePropertyMapping("VALUE")>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' In delegate mode the main column is not updated, so the temp is the only place the
            ' latest value is visible.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If

            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Blank input is stored as missing, so "  " and "" both become Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the cache holds no "VALUE" entry, or more than one, under
                ' "RndvEnIiPsAu".
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEnIiPsAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If

            ' Set in both branches, so a read right after a write returns the same value in either
            ' mode.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' The format comes from the parent attribute definition and falls back to empty when
            ' no parent is loaded.
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            End If

            Return String.Empty
        End Get
    End Property

#End Region

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList returns a new list, so adding to the result does not change RndvEnIiPsAuLang.
            Return RndvEnIiPsAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A null argument is ignored rather than added.
        If aLangEntity IsNot Nothing Then
            Me.RndvEnIiPsAuLang.Add(aLangEntity)
        End If
    End Sub
#Disable Warning BC42030
    Public Property EN As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes EN's backing field, so both names always carry the same
    ''' value. Together with IC, ICNODE, IINODE and PR_SEQ it forms the key, in the order the
    ''' EntityKey numbers give.
    ''' </summary>
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _EN
        End Get
        Set(ByVal Value As Decimal)
            _EN = Value
        End Set
    End Property

    Private _IC As Decimal
    <EntityKey(2)>
    Public Property IC() As Decimal
        Get
            Return _IC
        End Get
        Set(ByVal Value As Decimal)
            _IC = Value
        End Set
    End Property

    Private _ICNODE As Decimal
    <EntityKey(3)>
    Public Property ICNODE() As Decimal
        Get
            Return _ICNODE
        End Get
        Set(ByVal Value As Decimal)
            _ICNODE = Value
        End Set
    End Property

    Private _IINODE As Decimal
    <EntityKey(4)>
    Public Property IINODE() As Decimal
        Get
            Return _IINODE
        End Get
        Set(ByVal Value As Decimal)
            _IINODE = Value
        End Set
    End Property

    Private _PR_SEQ As Decimal
    <EntityKey(5)>
    Public Property PR_SEQ() As Decimal
        Get
            Return _PR_SEQ
        End Get
        Set(ByVal Value As Decimal)
            _PR_SEQ = Value
        End Set
    End Property

    Private _AU As Decimal
    Public Property AU() As Decimal Implements IAttributeEntityBase.AU
        Get
            Return _AU
        End Get
        Set(ByVal Value As Decimal)
            _AU = Value
        End Set
    End Property


    Private _AU_VERSION As Decimal
    Public Property AU_VERSION() As Decimal Implements IAttributeEntityBase.AU_VERSION
        Get
            Return _AU_VERSION
        End Get
        Set(ByVal Value As Decimal)
            _AU_VERSION = Value
        End Set
    End Property


    Private _AUSEQ As Decimal
    Public Property AUSEQ() As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ
        Get
            Return _AUSEQ
        End Get
        Set(ByVal Value As Decimal)
            _AUSEQ = Value
        End Set
    End Property

    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' The setter also copies into the temp, so a computed value loaded here is what VALUE returns
    ''' in delegate mode.
    ''' </summary>
    <Obsolete>
    Public Property VALUE_COMPUTED() As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(ByVal Value As String)
            _VALUE_COMPUTED = Value
            VALUE_COMPUTED_TEMP = Value

        End Set
    End Property

    Private _VALUE_MAIN As String
    ''' <summary>
    ''' This is the column VALUE reads and writes when no language delegate is set.
    ''' </summary>
    <Obsolete>
    Public Property VALUE_MAIN() As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(ByVal Value As String)
            _VALUE_MAIN = Value

        End Set
    End Property

    Private Property mWHAT As String


    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the Created description, later assignments are ignored. For example,
            ' Created followed by any other value stays Created. A Nothing start compares as
            ' unequal, so the first assignment is accepted.
            If mWHAT <> GetDescription(Global.RnD.Common.Enums.What.Created) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Private _TR_SEQ As Decimal
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
        Get
            Return _TR_SEQ
        End Get
        Set(ByVal Value As Decimal)
            _TR_SEQ = Value
        End Set
    End Property


    Private _EV_SEQ As Decimal
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
        Get
            Return _EV_SEQ
        End Get
        Set(ByVal Value As Decimal)
            _EV_SEQ = Value
        End Set
    End Property


    ''' <summary>
    ''' The constructor sets this to True, so history is on unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
#Enable Warning BC42030


    ''' <summary>
    ''' The entity serves as its own audit record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvEnIiPs As RndvEnIiPs
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvEnIiPsAuLang As ICollection(Of RndvEnIiPsAuLang)

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction rather than from this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
