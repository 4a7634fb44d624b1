' Describes one info profile placed on a frame. The frame side is FR, Version, FrameValue and
' FrameContext, and the profile side is IP and IP_Version. Sequence and Position order the entries
' through IDTOWithPositionAndSequence. The class also carries frequency settings, the last
' scheduled time, count and value, protection, visibility and inheritance flags, and display
' texts. Every property is a plain pass-through to its own backing field, so the DTO holds no
' derived values. Constraints are expressed only as validation markers, for the validation layer
' to apply.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports Newtonsoft.Json
Imports RnD.Common.Enums

Namespace Belmebex.Model

  Public Class FrameInfoProfileHeaderDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO
    Implements IDTOWithPositionAndSequence

    'Key
#Region "Key fields"

#Region "FR - ReadyContext"

    Private _FR As Decimal?

    ''' <summary>
    ''' Because FR is nullable, the DataAnnotations Required check fails when it is Nothing.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property FR As Decimal?
      Get
        Return _FR
      End Get
      Set(value As Decimal?)
        _FR = value
      End Set
    End Property

#End Region

#Region "Version"

    Private _Version As Decimal?

    ''' <summary>
    ''' Required, so a Nothing frame version fails validation.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property Version As Decimal?
      Get
        Return _Version
      End Get
      Set(value As Decimal?)
        _Version = value
      End Set
    End Property

#End Region

#Region "FrameValue"

    Private _FrameValue As String

    Public Property FrameValue As String
      Get
        Return _FrameValue
      End Get
      Set(value As String)
        _FrameValue = value
      End Set
    End Property

#End Region

#Region "FrameContext - ReadyContext"

    Private _FrameContext As Decimal

    ''' <summary>
    ''' Unlike FR and Version, the frame context has no Required marker and is not nullable, so an
    ''' unset value reads as 0.
    ''' </summary>
    Public Property FrameContext As Decimal
      Get
        Return _FrameContext
      End Get
      Set(value As Decimal)
        _FrameContext = value
      End Set
    End Property

#End Region

#Region "InfoProfile - IP"

    Private _IP As Decimal?

    ''' <summary>
    ''' Required on a nullable value, so a link without an info profile ID fails validation.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property IP As Decimal?
      Get
        Return _IP
      End Get
      Set(value As Decimal?)
        _IP = value
      End Set
    End Property

#End Region

#Region "InfoProfileVersion - IP_Version"

    Private _IP_Version As Decimal?

    ''' <summary>
    ''' Required, so a Nothing info profile version fails validation.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(12, 4)>
    Public Property IP_Version As Decimal?
      Get
        Return _IP_Version
      End Get
      Set(value As Decimal?)
        _IP_Version = value
      End Set
    End Property

#End Region

#End Region

#Region "Sequence"
    ''' <summary>
    ''' Sequence is nullable while Position is not. An entry without a sequence reads as Nothing,
    ''' but an entry without a position reads as 0.
    ''' </summary>
    Public Property Sequence As Decimal? Implements IDTOWithPositionAndSequence.Sequence

#End Region

#Region "Position"
    Public Property Position As Decimal Implements IDTOWithPositionAndSequence.Position
#End Region

#Region "IsProtected - IsProtected"

    ''' <summary>
    ''' ThreeState fields start at the enum's default member until assigned.
    ''' </summary>
    Private _IsProtected As ThreeState

    Public Property IsProtected As ThreeState
      Get
        Return _IsProtected
      End Get
      Set(value As ThreeState)
        _IsProtected = value
      End Set
    End Property

#End Region


#Region "IsHidden - IsHidden"

    Private _IsHidden As ThreeState

    Public Property IsHidden As ThreeState
      Get
        Return _IsHidden
      End Get
      Set(value As ThreeState)
        _IsHidden = value
      End Set
    End Property

#End Region

#Region "FrequencyType - FrequencyType"

    ''' <summary>
    ''' Defaults to the FrequencyType enum's zero member when never assigned.
    ''' </summary>
    Private _FrequencyType As FrequencyType

    Public Property FrequencyType As FrequencyType
      Get
        Return _FrequencyType
      End Get
      Set(value As FrequencyType)
        _FrequencyType = value
      End Set
    End Property

#End Region

#Region "FrequencyValue - FrequencyValue"

    Private _FrequencyValue As Decimal

    ''' <summary>
    ''' FrequencyValue is a non-nullable Decimal, and Required only fails on a null value. An unset
    ''' value of 0 therefore always passes that check and is left to MaxRangeDecimal(5).
    ''' </summary>
    <Required>
    <MaxRangeDecimal(5)>
    Public Property FrequencyValue As Decimal
      Get
        Return _FrequencyValue
      End Get
      Set(value As Decimal)
        _FrequencyValue = value
      End Set
    End Property

#End Region

#Region "FrequencyUnit - FrequencyUnit"

    ''' <summary>
    ''' The DataAnnotations MaxLength(20) lets validators reject units longer than 20 characters.
    ''' </summary>
    Private _FrequencyUnit As String

    <MaxLength(20)>
    Public Property FrequencyUnit As String
      Get
        Return _FrequencyUnit
      End Get
      Set(value As String)
        _FrequencyUnit = value
      End Set
    End Property

#End Region

#Region "InvertFrequency - InvertFrequency"

    Private _InvertFrequency As NullableBool

    Public Property InvertFrequency As NullableBool
      Get
        Return _InvertFrequency
      End Get
      Set(value As NullableBool)
        _InvertFrequency = value
      End Set
    End Property

#End Region

#Region "LastScheduled - LastScheduled"

    ''' <summary>
    ''' Nothing means no scheduled time is recorded. Here it is a DateTimeOffset, whereas
    ''' FrameSectionDTO keeps the same field as a Date.
    ''' </summary>
    Private _LastScheduled As DateTimeOffset?

    Public Property LastScheduled As DateTimeOffset?
      Get
        Return _LastScheduled
      End Get
      Set(value As DateTimeOffset?)
        _LastScheduled = value
      End Set
    End Property

#End Region

#Region "LastCount - LastCount"

    Private _LastCount As Decimal

    ''' <summary>
    ''' As with FrequencyValue, Required never fails on this non-nullable Decimal, so 0 is accepted.
    ''' </summary>
    <Required>
    <MaxRangeDecimal(5)>
    Public Property LastCount As Decimal
      Get
        Return _LastCount
      End Get
      Set(value As Decimal)
        _LastCount = value
      End Set
    End Property

#End Region

#Region "LastValue - LastValue"

    Private _LastValue As String

    ''' <summary>
    ''' MaxLength(40) lets validators reject a last value longer than 40 characters.
    ''' </summary>
    <MaxLength(40)>
    Public Property LastValue As String
      Get
        Return _LastValue
      End Get
      Set(value As String)
        _LastValue = value
      End Set
    End Property

#End Region

#Region "InheritAttributes - InheritAttributes"

    Private _InheritAttributes As ThreeState

    Public Property InheritAttributes As ThreeState
      Get
        Return _InheritAttributes
      End Get
      Set(value As ThreeState)
        _InheritAttributes = value
      End Set
    End Property

#End Region

#Region "Description - Description"

    Private _Description As String

    ''' <summary>
    ''' Description and DisplayTitle both allow 80 characters, while ShortDescription below allows
    ''' only 20.
    ''' </summary>
    <MaxLength(80)>
    Public Property Description As String
      Get
        Return _Description
      End Get
      Set(value As String)
        _Description = value
      End Set
    End Property

#End Region

#Region "ShortDescription - ShortDescription"

    Private _ShortDescription As String

    <MaxLength(20)>
    Public Property ShortDescription As String
      Get
        Return _ShortDescription
      End Get
      Set(value As String)
        _ShortDescription = value
      End Set
    End Property

#End Region

#Region "UseCurrentVersion - UseCurrentVersion"

    ''' <summary>
    ''' A plain Boolean, so it is False unless set; there is no third state as with the ThreeState
    ''' flags.
    ''' </summary>
    Private _UseCurrentVersion As Boolean

    Public Property UseCurrentVersion As Boolean
      Get
        Return _UseCurrentVersion
      End Get
      Set(value As Boolean)
        _UseCurrentVersion = value
      End Set
    End Property

#End Region

#Region "ImageLink - ImageLink"

    Private _ImageLink As String

    Public Property ImageLink As String
      Get
        Return _ImageLink
      End Get
      Set(value As String)
        _ImageLink = value
      End Set
    End Property

#End Region

#Region "DisplayTitle - DisplayTitle"

    Private _DisplayTitle As String

    <MaxLength(80)>
    Public Property DisplayTitle As String
      Get
        Return _DisplayTitle
      End Get
      Set(value As String)
        _DisplayTitle = value
      End Set
    End Property

#End Region

  End Class

End Namespace
