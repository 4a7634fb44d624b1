' Defines an entity with a localizable description, plus transfer and history flags that are
' stored as strings. DESCRIPTION reads and writes the stored main column by default. When a
' language delegate is attached, it sends writes through that delegate and reads
' DESCRIPTION_COMPUTED instead. Either way, the DESCRIPTION setter copies every written value into
' DESCRIPTION_COMPUTED. Language rows live in RndvRtClLang: LanguageView reads them and
' AttachLanguageEntity adds to them. TRANSFERRED and LOG_HS present their string columns as
' NullableBool values, converting on each get and set.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<ObjectType(ObjectType.RequestTemplateClass, 47)>
<HistoryTable(GetType(RndvRtClHs))>
<HistoryDetails(GetType(RndvRtClHsDetails))>
Partial Public Class RndvRtCl
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ITransferableEntity
    Implements IAssignableToWorkspace
    Implements IHasLanguageEntity
    Implements IHasDescriptions

#Region "Constructors "
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
    ''' <summary>
    ''' Creates empty collections for all three navigation properties, so a new instance can be
    ''' added to without a null check.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.RndvRt = New HashSet(Of RndvRt)
        Me.RndvRq = New HashSet(Of RndvRq)
        Me.RndvRtClLang = New HashSet(Of RndvRtClLang)

    End Sub
#End Region


#Region "IHasDescriptions Implementation"
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Whether a delegate is attached picks the source. With one, the computed value is
            ' returned, which the setter keeps in step. Without one, the main column is returned.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If

        End Get
        Set(value As String)
            ' Blank or whitespace-only input becomes Nothing on both branches below, so "  " is
            ' stored as a null description rather than as spaces.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then

                ' Single throws unless the cache for RndvRtCl holds exactly one property named
                ' DESCRIPTION, so that metadata must be present before a delegate is attached. The
                ' main column is not written on this path.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRtCl").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)

            Else
                DESCRIPTION_MAIN = value
            End If

            ' Runs on both branches, so a following get with a delegate attached returns exactly
            ' the normalized value just set.
            DESCRIPTION_COMPUTED = value

        End Set
    End Property


#End Region

#Region "IHasLanguageEntity"
#Region "IHasLanguageEntity Implementation"


    ''' <summary>
    ''' Excluded from serialization; whether it is Nothing decides which storage path DESCRIPTION
    ''' uses.
    ''' </summary>
    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list on each call, so adding to the result does not add a language
            ' row; AttachLanguageEntity does that.
            Return RndvRtClLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored rather than added.
        If aLangEntity IsNot Nothing Then
            Me.RndvRtClLang.Add(aLangEntity)

        End If
    End Sub
#End Region
#End Region

#Region "Properties"
    <EntityKey(1)> _
    Public Property RT_CL As String
    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
        Get
            Return _DESCRIPTION_MAIN
        End Get
    End Property
    Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset)

    Private _TRANSFERRED_STR As [String]
    <Obsolete>
    Public Property TRANSFERRED_STR As [String]
        Protected Set(value As [String])
            _TRANSFERRED_STR = value
        End Set
        Get
            Return _TRANSFERRED_STR
        End Get
    End Property

    ''' <summary>
    ''' Stored as text in TRANSFERRED_STR. The setter writes the enum's description text, and the
    ''' getter turns that text back through ConvertNullableBool, so both must agree on the same text
    ''' for a round trip. LOG_HS below works the same way.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)

        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property
    Private _LOG_HS_STR As [String]
    <Obsolete>
    Public Property LOG_HS_STR As [String]
        Protected Set(value As [String])
            _LOG_HS_STR = value
        End Set
        Get
            Return _LOG_HS_STR
        End Get
    End Property
    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)

        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property
    Public Property UNIQUE_ID As [Decimal] Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID


    Private Property mWHAT As String

    Public Overloads Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set(value As String)

            ' Once WHAT holds the Translate description, it is locked and later assignments are
            ' ignored. Any other value can be overwritten, including by Translate itself.
            If Not mWHAT = Global.RnD.Common.Enums.What.Translate.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String
    Public Property TR_SEQ As [Decimal]

    Public Overloads Property EV_SEQ As [Decimal]
    ''' <summary>
    ''' History is on by default for every new instance.
    ''' </summary>
    Public Overloads Property EnableHistory As Boolean = True
    ''' <summary>
    ''' Returns this instance as its own auditable record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvRt As ICollection(Of RndvRt)
    Public Overridable Property RndvRq As ICollection(Of RndvRq)

    Public Overridable Property RndvRtClLang As ICollection(Of RndvRtClLang)


#End Region

#Region "ToString"
    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction, so the format is decided there.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
