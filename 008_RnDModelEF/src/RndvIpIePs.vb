' Represents one row that joins RndvIpIe, RndvPr and RndvIp, and is identified by the key
' positions on its EntityKey attributes. It carries a localizable short description, a frequency
' type persisted as text, optional numeric limits, specifications and deviations, and audit
' fields. SHORT_DESC reads either the stored main value or, once a language delegate is installed,
' a computed value; writes are routed through that delegate, which receives the property metadata
' and this instance. Language children are exposed through LanguageView and AttachLanguageEntity.
' WHAT, TR_SEQ, EV_SEQ and EnableHistory feed the history types named in the class attributes, and
' WHAT stops changing once it records a removal.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Helpers
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<Attributes.HistoryTable(GetType(RndvIpHs))>
<Attributes.HistoryDetails(GetType(RndvIpIePsHsDetails))>
Partial Public Class RndvIpIePs
    Inherits BaseEntity
    Implements Common.History.IAuditable
    Implements IHasLanguageEntity
    Implements IHasAuditableEntity
    ''' <summary>
    ''' Child collections start as empty HashSets so rows can be added and enumerated before
    ''' anything is loaded into them.
    ''' </summary>
    Sub New()
        Me.RndvIpIePsAu = New HashSet(Of RndvIpIePsAu)
        Me.RndvIpIePsDa = New HashSet(Of RndvIpIePsDa)
        Me.RndvIpIePsLang = New HashSet(Of RndvIpIePsLang)
    End Sub

    <IgnoreTrack()>
    Public Property SHORT_DESC As String
        Get
            ' The installed delegate decides the source, so the same instance reads differently
            ' before and after a delegate is attached.
            If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            End If
            Return SHORT_DESC_MAIN
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so "" and "   " both clear the
            ' description.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The SHORT_DESC metadata is looked up by name in the localizable-property cache
                ' for this entity, and Single throws if there is no such entry or more than one.
                DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIpIePs").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                Me.SHORT_DESC_MAIN = value
            End If
            ' The computed copy is written on both paths, so a later read through the delegate
            ' path returns what was just set. For example, setting "Pressure" with a delegate
            ' installed does not write SHORT_DESC_MAIN here, but SHORT_DESC then returns
            ' "Pressure".
            Me.SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Public Property AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization()>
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
            ' Returns a new list built from the children, so adding to or removing from it does
            ' not change RndvIpIePsLang.
            Return RndvIpIePsLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored.
        If aLangEntity IsNot Nothing Then
            RndvIpIePsLang.Add(aLangEntity)
        End If
    End Sub


    ''' <summary>
    ''' Key positions 1, 2, 3, 5 and 8 are marked, and IE_VERSION, PR and PR_VERSION carry no key
    ''' mark.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property IP As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    <Attributes.EntityKey(3)>
    Public Property IE As Decimal
    Public Property IE_VERSION As Decimal
    <Attributes.EntityKey(5)>
    Public Property IE_SEQ As Decimal
    Public Property PR As Decimal
    Public Property PR_VERSION As Decimal
    <Attributes.EntityKey(8)>
    Public Property PR_SEQ As Decimal

    Private _SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property


    Public Property UNIT As String
    ''' <summary>
    ''' The frequency type is persisted only as this text, and FREQ_TP converts to and from it.
    ''' </summary>
    Private _FREQ_TP_STR As String
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property
    Public Property FREQ_TP As FrequencyType
        Get
            ' Reads parse the stored description back into the enum, and writes store the enum's
            ' description, so the text always holds a description when it is set through FREQ_TP.
            Return Enums.EdmFunctions.ConvertFrequencyType(Me.FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            Me.FREQ_TP_STR = value.GetDescription
        End Set
    End Property
    Public Property LOW_LIMIT As Nullable(Of Double)
    Public Property HIGH_LIMIT As Nullable(Of Double)
    Public Property LOW_SPEC As Nullable(Of Double)
    Public Property HIGH_SPEC As Nullable(Of Double)
    Public Property LOW_DEV As Nullable(Of Double)
    Public Property REL_LOW_DEV As String
    Public Property TARGET As Nullable(Of Double)
    Public Property HIGH_DEV As Nullable(Of Double)
    Public Property REL_HIGH_DEV As String
    Public Property ORDER_NUMBER As Nullable(Of Decimal)
    Public Property VALUE_S As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Set(value As String)
            ' Once the stored value equals the REMOVED description, later assignments are ignored,
            ' so a removal mark cannot be overwritten by a later status.
            If mWHAT <> Common.Enums.What.REMOVED.GetDescription Then
                Me.mWHAT = value
            End If
        End Set
        Get
            Return Me.mWHAT
        End Get
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' History recording is on by default for new instances.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own auditable record.
            Return Me
        End Get
    End Property


    Public Overridable Property RndvIpIe As RndvIpIe

    Public Overridable Property RndvPr As RndvPr

    Public Overridable Property RndvIpIePsAu As ICollection(Of RndvIpIePsAu)

    Public Overridable Property RndvIpIePsDa As ICollection(Of RndvIpIePsDa)


    Public Overridable Property RndvIpIePsLang As ICollection(Of RndvIpIePsLang)
    Public Overridable Property RndvIp As RndvIp

    Public Overrides Function ToString() As String
        ' The text form comes from the connection-level string function, not from the fields here.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
