' Holds the header data of a frame. This covers its value, version and context, its creation
' details, and its specification and lifecycle references and descriptions. It also holds validity
' dates, image links and flags. Most members simply store what is assigned. ShortDescription and
' HasComments are computed from other properties, and ObjectType is fixed to Frame. The class
' implements IHasId, IAssignableToWorkspaceDTO and IDTOWithLifecycle, so code written against
' those interfaces reads ID, UNIQUE_ID, LifecycleVersion and Status here. FrameFullDTO inherits
' this header and adds the collections.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports Newtonsoft.Json
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Belmebex.Model

  Public Class FrameHeaderDTO
    Inherits HasComputedAllowModify
    Implements IDTOWithLifecycle, Global.RnD.Common.Interfaces.IHasId, Global.RnD.Common.Interfaces.IAssignableToWorkspaceDTO

    'Key
#Region "Key fields"
#Region "ID"

    ''' <summary>
    ''' Nullable, so it is Nothing until assigned; this is the member exposed through IHasId.
    ''' </summary>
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

#Region "FrameValue - ShortDescription"

    ''' <summary>
    ''' Has no storage of its own and always returns the current FrameValue. Changing FrameValue
    ''' changes it too, and it is Nothing whenever FrameValue is Nothing.
    ''' </summary>
    Public ReadOnly Property ShortDescription As String
      Get
        Return FrameValue
      End Get
    End Property

#End Region
#End Region

#Region "FrameVersion"

    ''' <summary>
    ''' Gets or sets the version.
    ''' </summary>
    ''' <value>The version.</value>
    Public Property Version As Decimal

#End Region

#End Region

#Region "Description"

    ''' <summary>
    ''' Gets or sets the description.
    ''' </summary>
    ''' <value>The description.</value>
    Public Property Description As String

#End Region

#Region "CreatedBy"

    ''' <summary>
    ''' Gets or sets the creator.
    ''' </summary>
    ''' <value>The created by.</value>
    Public Property CreatedBy As Decimal?

#Region "CreatedByUsername"

    ''' <summary>
    ''' Backing field for CreatedByUsername, which also carries the UserName marker.
    ''' </summary>
    Private _CreatedByUsername As String

    ''' <summary>
    ''' Gets or sets the username of the creator.
    ''' </summary>
    ''' <value>The created by username.</value>
    <UserName>
    Public Property CreatedByUsername As String
      Get
        Return _CreatedByUsername
      End Get
      Set(value As String)
        _CreatedByUsername = value
      End Set
    End Property

#End Region

#End Region

#Region "CreatedOn"

    ''' <summary>
    ''' Gets the date of creation.
    ''' </summary>
    ''' <value>The created on.</value>
    Public Property CreatedOn As DateTimeOffset?

#End Region

#Region "SpecificationType"

    ''' <summary>
    ''' Only the numeric reference is stored here; SpecificationTypeDescription is a separate string
    ''' that is not derived from it.
    ''' </summary>
    Public Property SpecificationType As Decimal?

    Public Property SpecificationTypeDescription As String

#End Region

#Region "InheritAttribute"

    Public Property InheritAttribute As ThreeState

#End Region

    Public Property StatusStyle1 As String

#Region "LifeCycleDescription"

    Private _LifeCycleDescription As String

    ''' <summary>
    ''' The DataAnnotations MaxLength(40) lets validators reject lifecycle descriptions longer than
    ''' 40 characters.
    ''' </summary>
    <MaxLength(40)>
    Public Property LifeCycleDescription As String
      Get
        Return _LifeCycleDescription
      End Get
      Set(value As String)
        _LifeCycleDescription = value
      End Set
    End Property

#End Region

#Region "SpecificationLifeCycleDescription"

    Public Property SpecificationLifeCycleDescription As String

#End Region

#Region "SpecificationLifeCycleId"

    Public Property SpecificationLifeCycleId As Decimal?

#End Region

#Region "SpecificationLifeCycleVersion"

    Public Property SpecificationLifeCycleVersion As Decimal?

#End Region

#Region "Context"

    ''' <summary>
    ''' FrameContext carries the DataAnnotations Key marker; ID does not. Being a non-nullable
    ''' Decimal, it is 0 when never set.
    ''' </summary>
    <Key>
    Public Property FrameContext As Decimal

#Region "FrameContextDescription"

    Private _FrameContextDescription As String

    ''' <summary>
    ''' Gets or sets the Context Descriprion .
    ''' </summary>
    ''' <value>The Context Description.</value>
    <MaxLength(40)>
    Public Property FrameContextDescription As String
      Get
        Return _FrameContextDescription
      End Get
      Set(value As String)
        _FrameContextDescription = value
      End Set
    End Property

#End Region

#End Region

#Region "LogHistory"

    ''' <summary>
    ''' Backing field for LogHistory; its value is the NullableBool type, not a Boolean.
    ''' </summary>
    Private _LogHistory As NullableBool

    <PreventCustomExport>
    Public Property LogHistory As NullableBool
      Get
        Return _LogHistory
      End Get
      Set(value As NullableBool)
        _LogHistory = value
      End Set
    End Property

#End Region

#Region "EffectiveFrom"

    Public Property EffectiveFrom As DateTimeOffset?

#End Region

#Region "EffectiveTill"

    Public Property EffectiveTill As DateTimeOffset?

#End Region

#Region "Context"

    ''' <summary>
    ''' Separate from FrameContext: the two properties share no storage, so setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Property Context As Decimal

#End Region

#Region "ImageLink - ImageLink"

    Public Property ImageLink As String

#End Region

#Region "Image"

    Public Property Image As DocumentDTO

#End Region

#Region "AllowAnyInfoProfile"

    Public Property AllowAnyInfoProfile As NullableBool

#End Region

#Region "ModifyReason"

    Public Property ModifyReason As String

    ''' <summary>
    ''' True when ModifyReason is neither Nothing nor empty. For example, "" gives False, while a
    ''' single space gives True, because whitespace is not trimmed.
    ''' </summary>
    Public ReadOnly Property HasComments As Boolean
      Get
        Return Not String.IsNullOrEmpty(ModifyReason)
      End Get
    End Property
#End Region

    ''' <summary>
    ''' The member exposed through IAssignableToWorkspaceDTO. It is distinct from ID and is not
    ''' nullable, so it defaults to 0.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal Implements RnD.Common.Interfaces.IAssignableToWorkspaceDTO.UNIQUE_ID

#Region "ObjectType"

    ''' <summary>
    ''' The getter always returns ObjectType.Frame, and the empty setter discards any assigned
    ''' value. Deserializers and callers can write to it without changing what is read back.
    ''' </summary>
    Public Property ObjectType As ObjectType
      Get
        Return Global.RnD.Common.Enums.ObjectType.Frame
      End Get
      Set(value As ObjectType)
      End Set
    End Property

#End Region

#Region "Lifecycle"

#Region "LifecycleVersion"

    ''' <summary>
    ''' Backing field for LifecycleVersion, which is exposed through IDTOWithLifecycle.
    ''' </summary>
    Private _LifeCycleVersion As Decimal?

    <MaxRangeDecimal(12, 4)>
    Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion
      Get
        Return _LifeCycleVersion
      End Get
      Set(value As Decimal?)
        _LifeCycleVersion = value
      End Set
    End Property

#End Region

#Region "LifeCycle"

    ''' <summary>
    ''' Backing field for the LifeCycle property. Unlike LifecycleVersion and Status, LifeCycle is
    ''' not part of IDTOWithLifecycle.
    ''' </summary>
    Private _LifeCycleID As Decimal?

    <MaxRangeDecimal(12, 0)>
    Public Property LifeCycle As Decimal?
      Get
        Return _LifeCycleID
      End Get
      Set(value As Decimal?)
        _LifeCycleID = value
      End Set
    End Property

#End Region

    Public Property StatusDescription As String
    ''' <summary>
    ''' Exposed through IDTOWithLifecycle alongside LifecycleVersion; StatusDescription above is a
    ''' separate stored string.
    ''' </summary>
    Public Property Status As Decimal? Implements IDTOWithLifecycle.Status

#End Region

#Region "Active - Active"

    ''' <summary>
    ''' Gets flag if object is active or not
    ''' </summary>
    Private _IsActive As NullableBool

    ''' <summary>
    ''' Reads and writes the _IsActive field declared just above.
    ''' </summary>
    <PreventCustomExport>
    Public Property Active As NullableBool
      Get
        Return _IsActive
      End Get
      Set(value As NullableBool)
        _IsActive = value
      End Set
    End Property

#End Region

#Region "AllowModify - AllowModify"

    Public Property AllowModify As AllowModify

#End Region

  End Class

End Namespace
