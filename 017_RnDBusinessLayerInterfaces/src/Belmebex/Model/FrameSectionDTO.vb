Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Belmebex.Model

  ''' <summary>
  ''' Carries an info profile entry of a frame as a section. It holds the frame value and version,
  ''' the info profile and its version, a sequence, and the last scheduled, count and value data.
  ''' Unlike FrameInfoProfileHeaderDTO it exposes its ID through IHasId but does not implement
  ''' IDTOWithPositionAndSequence. Every property stores and returns its backing field unchanged.
  ''' </summary>
  Public Class FrameSectionDTO
    Inherits Global.RnD.Common.Interfaces.BaseDTO
    Implements Global.RnD.Common.Interfaces.IHasId

#Region "ID"

    Public Property ID As Decimal? Implements Global.RnD.Common.Interfaces.IHasId.ID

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

#Region "Version"

    Private _Version As Decimal

    ''' <summary>
    ''' Version is a non-nullable Decimal, so the Required check never fails. An unset version
    ''' passes as 0.
    ''' </summary>
    <Required>
    Public Property Version As Decimal
      Get
        Return _Version
      End Get
      Set(value As Decimal)
        _Version = value
      End Set
    End Property

#End Region

#Region "InfoProfile - IP"

    Private _IP As Decimal?

    ''' <summary>
    ''' IP and IP_Version are nullable, so Required fails when either is Nothing.
    ''' </summary>
    <Required>
    Public Property IP As Decimal?
      Get
        Return _IP
      End Get
      Set(value As Decimal?)
        _IP = value
      End Set
    End Property

#End Region

#Region "InfoProfileVersion"

    Private _IP_Version As Decimal?

    <Required>
    Public Property IP_Version As Decimal?
      Get
        Return _IP_Version
      End Get
      Set(value As Decimal?)
        _IP_Version = value
      End Set
    End Property

#End Region

#Region "Sequence"

    Private _Sequence As Decimal?

    ''' <summary>
    ''' Not tied to any interface here, and Nothing when no sequence has been assigned.
    ''' </summary>
    Public Property Sequence As Decimal?
      Get
        Return _Sequence
      End Get
      Set(value As Decimal?)
        _Sequence = value
      End Set
    End Property

#End Region

#Region "LastScheduled"

    Private _LastScheduled As Date?

    ''' <summary>
    ''' Stored as a Date without an offset, unlike the DateTimeOffset used for the same field in
    ''' FrameInfoProfileHeaderDTO.
    ''' </summary>
    Public Property LastScheduled As Date?
      Get
        Return _LastScheduled
      End Get
      Set(value As Date?)
        _LastScheduled = value
      End Set
    End Property

#End Region

#Region "LastCount"

    Private _LastCount As Decimal

    ''' <summary>
    ''' Required never fails on this non-nullable Decimal; an unset count reads as 0.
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

#Region "LastValue"

    Private _LastValue As String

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


  End Class

End Namespace
