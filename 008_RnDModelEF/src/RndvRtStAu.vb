' Defines a localizable attribute value keyed by ROOT_PARENT_ID, VERSION, ST and SEQ. For language
' purposes its parent is InternalRndvAu. LocalizablePropertyNameMapping links this entity's
' language VALUE to the attribute language row's DEFAULT_VALUE. VALUE reads and writes the main
' column by default. When a language delegate is attached, it sends writes through the delegate
' and reads a private working copy that VALUE_COMPUTED refreshes. Format is read from the linked
' RndvAu and cannot be set here.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtStAuHsDetails))>
Partial Public Class RndvRtStAu
    Inherits BaseEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IHasLocalizableValue
    Implements IHasParentLanguageEntity

#Region "Constructors "
    ''' <summary>
    ''' Starts with an empty language-row collection, so AttachLanguageEntity can add to it at once.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.RndvRtStAuLang = New HashSet(Of RndvRtStAuLang)
    End Sub
#End Region


#Region "IHasLocalizableValue Implementation"

    Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' The language parent is the internal attribute, not the RndvRt navigation, and it is
            ' Nothing until InternalRndvAu is assigned.
            Return Me.InternalRndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Cached under the runtime type name, and maps RndvRtStAuLang.VALUE to
            ' RndvAuLang.DEFAULT_VALUE. The candidate dictionary is built on every call, before
            ' GetOrAdd runs.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {{GetType(RndvRtStAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property


    ''' <summary>
    ''' Working copy behind VALUE when a delegate is attached. The initializer runs at construction.
    ''' The VALUE_COMPUTED setter refreshes it afterwards, so it matches the computed column until
    ''' VALUE is set.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate, reads return the working copy rather than VALUE_COMPUTED. A value
            ' set through the delegate shows at once, while VALUE_COMPUTED keeps its earlier
            ' value.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then

                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If

        End Get
        Set(value As String)
            ' Whitespace-only input becomes Nothing on both paths.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one property named VALUE is cached for RndvRtStAu.
                ' The main column is left untouched on this path.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRtStAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' Updated on both branches, so the next delegate read returns the normalized value.
            VALUE_COMPUTED_TEMP = value

        End Set
    End Property

#End Region

    Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns an empty string while the RndvAu navigation is Nothing. The setter discards
            ' assignments, so the format can only change on RndvAu.
            If Me.RndvAu IsNot Nothing Then
                Return Me.RndvAu.FORMAT
            End If
            Return String.Empty
        End Get
        Set(value As String)
        End Set
    End Property

#Region "IHasLanguageEntity"
#Region "IHasLanguageEntity Implementation"


    ''' <summary>
    ''' Excluded from serialization; whether it is Nothing decides which storage path VALUE uses.
    ''' </summary>
    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh list on each call; adding to it does not attach a row.
            Return RndvRtStAuLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored.
        If aLangEntity IsNot Nothing Then
            Me.RndvRtStAuLang.Add(aLangEntity)
        End If
    End Sub
#End Region
#End Region

#Region "Properties"
    ''' <summary>
    ''' RT and ROOT_PARENT_ID share the backing field _RT, so setting either one changes both. The
    ''' key attribute sits on ROOT_PARENT_ID.
    ''' </summary>
    Public Property RT As [Decimal]
    <EntityKey(1)> _
    Public Property ROOT_PARENT_ID As [Decimal] Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _RT
        End Get
        Set(value As [Decimal])
            _RT = value
        End Set
    End Property

    Private _VERSION As [Decimal]
    <EntityKey(2)> _
    Public Property VERSION As [Decimal]
        Get
            Return _VERSION
        End Get
        Set(value As [Decimal])
            _VERSION = value
        End Set
    End Property
    Private _ST As [Decimal]
    <EntityKey(3)> _
    Public Property ST As [Decimal]
        Get
            Return _ST
        End Get
        Set(value As [Decimal])
            _ST = value
        End Set
    End Property
    Public Property ST_VERSION As [Decimal]
    Private _SEQ As [Decimal]
    <EntityKey(5)> _
    Public Property SEQ As [Decimal]
        Get
            Return _SEQ
        End Get
        Set(value As [Decimal])
            _SEQ = value
        End Set
    End Property
    Public Property AU As [Decimal] Implements IAttributeEntityBase.AU
    Public Property AU_VERSION As [Decimal] Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ As [Decimal] Implements IAttributeEntityWithoutRootId.AUSEQ
    Private _VALUE_COMPUTED As [String]
    <Obsolete>
    Public Property VALUE_COMPUTED As [String]
        Protected Set(value As [String])
            _VALUE_COMPUTED = value
            ' Keeps the working copy behind VALUE in step whenever the computed column is
            ' assigned.
            VALUE_COMPUTED_TEMP = value
        End Set
        Get
            Return _VALUE_COMPUTED
        End Get
    End Property
    Private _VALUE_MAIN As [String]
    <Obsolete>
    Public Property VALUE_MAIN As [String]
        Protected Set(value As [String])
            _VALUE_MAIN = value
        End Set
        Get
            Return _VALUE_MAIN
        End Get
    End Property


    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)

            ' Once WHAT holds the Translate description, further assignments are ignored.
            If Not mWHAT = Global.RnD.Common.Enums.What.Translate.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As [Decimal] Implements IAuditable.TR_SEQ

    Public Overloads Property EV_SEQ As [Decimal] Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on unless it is turned off.
    ''' </summary>
    Public Overloads Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns this instance, which itself implements IAuditable.
            Return Me
        End Get
    End Property


#End Region

#Region "Navigation Properties"
    ''' <summary>
    ''' Format reads this navigation, while language lookups go through InternalRndvAu. These are
    ''' separate properties and nothing here keeps them in step.
    ''' </summary>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
    Public Overridable Property RndvSt As RndvSt
    Public Overridable Property RndvRt As RndvRt

    Public Overridable Property RndvRtStAuLang As ICollection(Of RndvRtStAuLang)


#End Region

#Region "ToString"
    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction, so the format is decided there.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region
End Class
