' Defines an Entity Framework entity for location type records, tagged by attributes with its
' object type and its history table and history details types. Flags are stored as string columns
' and read and written through typed properties that convert on every access via EdmFunctions and
' GetDescription. The class also carries lifecycle, effective-date, transfer and audit fields for
' the interfaces it implements. Its constructor turns history on and creates empty child
' collections before Entity Framework or callers fill them.
Option Infer Off

Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Helpers
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports System.Data.Entity.Validation

<Attributes.ObjectType(RnD.Common.Enums.ObjectType.LocationType, 27)>
<HistoryTable(GetType(RndvLoTypeHs))>
<HistoryDetails(GetType(RndvLoTypeHsDetails))>
Public Class RndvLoType
  Inherits BaseEntity
  Implements IStatusChangingEntity
  Implements IEntityWithEffectiveDates
  Implements IAssignableToWorkspace
  Implements IParentOfFilterableEntity
  Implements IHasSequence
  Implements IEntityWithLifecycle
  Implements IHasDescriptions
  Implements IEntityWithoutShortDescription
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements ITransferableEntityWithoutVersioning
  Implements IDeactivatableEntity

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
  Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

#Region " CONSTRUCTORS "
  ''' <summary>
  ''' History is enabled by default for each new instance. Each child collection starts as an empty
  ''' HashSet, so adding related rows to a fresh entity works without first assigning a collection.
  ''' </summary>
  Public Sub New()
    EnableHistory = True
    Me.RndvLo = New HashSet(Of RndvLo)
    Me.RndvStLo = New HashSet(Of RndvStLo)
    Me.RndvRtLo = New HashSet(Of RndvRtLo)
    Me.RndvScLo = New HashSet(Of RndvScLo)
    Me.RndvRqLo = New HashSet(Of RndvRqLo)

  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Filter lists show this entity by its DESCRIPTION, so the title is empty when DESCRIPTION is
  ''' Nothing.
  ''' </summary>
  Public ReadOnly Property DisplayTitle As String Implements IParentOfFilterableEntity.DisplayTitle
    Get
      Return DESCRIPTION
    End Get
  End Property

  ''' <summary>
  ''' LO_TYPE is the first key column and also serves as the ID of IParentOfFilterableEntity.
  ''' </summary>
  <EntityKey(1)>
  Property LO_TYPE() As Decimal Implements IParentOfFilterableEntity.ID

  Public Overloads Property DESCRIPTION() As String Implements IHasDescriptions.DESCRIPTION
  Public Overloads Property LC As Decimal? Implements IEntityWithLifecycle.LC
  Public Overloads Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
  Public Overloads Property SS As Decimal? Implements IEntityWithLifecycle.SS
  Public Overloads Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
  Public Overloads Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
  Public Overloads Property LAST_MODIFIED As DateTimeOffset? Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED


  ''' <summary>
  ''' Holds the raw column text behind ALLOW_MODIFY. Its setter is Protected, so outside code
  ''' changes the value only through the typed property.
  ''' </summary>
  Private _ALLOW_MODIFY_STR As String
  <Obsolete>
  Public Property ALLOW_MODIFY_STR As String
    Get
      Return _ALLOW_MODIFY_STR
    End Get
    Protected Set(ByVal value As String)
      _ALLOW_MODIFY_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Nothing is cached: each read converts the stored string again, and each write stores the
  ''' enum's description text. A value round-trips only if ConvertAllowModify recognises the text
  ''' that GetDescription produces.
  ''' </summary>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(ByVal value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription()
    End Set
  End Property


  Private _ACTIVE_STR As String
  <Obsolete>
  Public Property ACTIVE_STR As String
    Get
      Return _ACTIVE_STR
    End Get
    Protected Set(ByVal value As String)
      _ACTIVE_STR = value
    End Set
  End Property
  ''' <summary>
  ''' A single property serves as ACTIVE for both the filterable-parent and the deactivatable
  ''' interfaces, so the two can never disagree.
  ''' </summary>
  Public Property ACTIVE As NullableBool Implements IParentOfFilterableEntity.ACTIVE, IDeactivatableEntity.ACTIVE
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(ByVal value As NullableBool)
      ACTIVE_STR = value.GetDescription()
    End Set
  End Property


  Private _LOG_HS_STR As String
  <Obsolete>
  Public Property LOG_HS_STR As String
    Get
      Return _LOG_HS_STR
    End Get
    Protected Set(ByVal value As String)
      _LOG_HS_STR = value
    End Set
  End Property
  ''' <summary>
  ''' Shadows hides any LOG_HS inherited from BaseEntity, so code that holds a BaseEntity reference
  ''' does not reach this string-backed version.
  ''' </summary>
  Public Shadows Property LOG_HS As NullableBool
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(ByVal value As NullableBool)
      LOG_HS_STR = value.GetDescription()
    End Set
  End Property

  Private _TRANSFERRED_STR As String
  <Obsolete>
  Public Property TRANSFERRED_STR As String
    Get
      Return _TRANSFERRED_STR
    End Get
    Protected Set(ByVal value As String)
      _TRANSFERRED_STR = value
    End Set
  End Property
  Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithoutVersioning.TRANSFERRED
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
    End Get
    Set(ByVal value As NullableBool)
      TRANSFERRED_STR = value.GetDescription()
    End Set
  End Property

  Public Overloads Property UNIQUE_ID() As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
  Public Overloads Property GUID As String Implements IEntityWithoutShortDescription.GUID

  ''' <summary>
  ''' The list is created on first access, and the same instance is returned afterwards. Entries
  ''' that callers add therefore stay for the life of the object; they are never stored in a column.
  ''' </summary>
  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      If mLifeCycleEvaluationPath Is Nothing Then
        mLifeCycleEvaluationPath = New List(Of Decimal?)
      End If
      Return mLifeCycleEvaluationPath
    End Get
  End Property

  Private Property mWHAT() As String

  ''' <summary>
  ''' After WHAT holds the LifeCycleChange description, later assignments are ignored. For example,
  ''' if it is set to LifeCycleChange and then to another value, it still reads LifeCycleChange, so
  ''' that marker cannot be overwritten on this instance.
  ''' </summary>
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(ByVal value As String)
      If mWHAT <> RnD.Common.Enums.What.LifeCycleChange.GetDescription() Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Overloads Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

  Public Overloads Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Overloads Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  Public Overloads Property EnableHistory As Boolean Implements IAuditable.EnableHistory

  ''' <summary>
  ''' Returns the entity itself, so code that asks for the auditable entity audits this object
  ''' directly.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

#End Region ' Properties 

#Region "Navigation Properties"


#End Region ' Navigation Properties

  Public Overridable Property RndvSs() As RndvSs

  Public Overridable Property RndvLo() As ICollection(Of RndvLo)

  Public Overridable Property RndvLc() As RndvLc

  Public Overridable Property RndvStLo() As ICollection(Of RndvStLo)

  Public Overridable Property RndvRtLo() As ICollection(Of RndvRtLo)

  Public Overridable Property RndvScLo() As ICollection(Of RndvScLo)

  Public Overridable Property RndvRqLo() As ICollection(Of RndvRqLo)

  ''' <summary>
  ''' The displayed text is produced by RnDConnection.GetStringFunction and not by this class.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
