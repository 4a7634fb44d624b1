' Maps one entity row keyed by STYPE with localizable short and long descriptions, lifecycle and
' status flags, audit fields and navigation collections. The description properties route writes
' through UpdateLanguageInstanceDelegate when one is assigned, otherwise into the MAIN columns,
' and always into the COMPUTED columns. Getters read from the matching side. Flag-like properties
' are stored as strings and converted to enums on every read and write through EdmFunctions and
' GetDescription. The constructor prepares the collections and history flag that the language and
' audit members rely on.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports System.Linq
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.Enums
Imports RnD.Common.History

<ObjectType(87, 68)>
    <HistoryTable(GetType(RndvStypeHs))>
    <HistoryDetails(GetType(RndvStypeHsDetails))>
Partial Public Class RndvStype
    Inherits BaseEntity
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithoutVersioning
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IStatusChangingEntity
    Implements IAssignableToWorkspace
    ''' <summary>
    ''' Creates empty collections so navigation properties are never Nothing on a new instance,
    ''' which AttachLanguageEntity and LanguageView depend on; mLifeCycleEvaluationPath stays
    ''' Nothing until first read.
    ''' </summary>
    Public Sub New()
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True
        Me.RndvSp = New HashSet(Of RndvSp)()
        Me.RndvFr = New HashSet(Of RndvFr)()
 Me.RndvStypeLang = New HashSet(Of RndvStypeLang)()
    End Sub

    ' The STYPE_VALUE column under its own name; SHORT_DESC reads and writes it.
    Public Property STYPE_VALUE As String
        Get
            Return SHORT_DESC
        End Get
        Set(value As String)
            SHORT_DESC = value
        End Set
    End Property
    ''' <summary>
    ''' With a delegate assigned, the getter returns the COMPUTED column, which the setter updates
    ''' on every write; without one it returns the MAIN column.
    ''' </summary>
    <IgnoreTrack>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            Dim lValue As String
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                lValue = Me.STYPE_VALUE_COMPUTED
            Else
                lValue = Me.STYPE_VALUE_MAIN
            End If

            Return lValue
        End Get
        Set(value As String)
            ' Whitespace-only input such as "   " becomes Nothing, so blank text is never stored
            ' or passed to the delegate.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the language metadata for "RndvStype" has exactly one
                ' property named STYPE_VALUE. In this branch the MAIN column is left untouched and
                ' the delegate receives the metadata, value and entity.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvStype").Single(Function(x) x.Name = "STYPE_VALUE"), value, Me)
            Else
                Me.STYPE_VALUE_MAIN = value
            End If
            ' Written in both branches so a later read through the delegate path returns the value
            ' just set.
            Me.STYPE_VALUE_COMPUTED = value
         End Set
    End Property

    ''' <summary>
    ''' Same routing as SHORT_DESC, using the DESCRIPTION metadata entry and the DESCRIPTION_MAIN
    ''' and DESCRIPTION_COMPUTED columns.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            Dim lValue As String
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                lValue = Me.DESCRIPTION_COMPUTED
            Else
                lValue = Me.DESCRIPTION_MAIN
            End If

            Return lValue
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvStype").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                Me.DESCRIPTION_MAIN = value
            End If
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to or removing from the result does not
    ''' change RndvStypeLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvStypeLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' A Nothing argument is ignored. Any other object that is not a RndvStypeLang makes DirectCast
    ''' throw InvalidCastException.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Exit Sub
        Me.RndvStypeLang.Add(DirectCast(aLangEntity, RndvStypeLang))
    End Sub
    <EntityKey(1)>
Public Property STYPE As Decimal

      <Obsolete()> Public Property STYPE_VALUE_COMPUTED As String
      <Obsolete()> Public Property STYPE_VALUE_MAIN As String
      <Obsolete()> Public Property DESCRIPTION_COMPUTED As String
      <Obsolete()> Public Property DESCRIPTION_MAIN As String
      <Obsolete()> Public Property ALLOW_MODIFY_STR As String
''' <summary>
''' The value is held as its string description in ALLOW_MODIFY_STR, so reads parse that string and
''' writes replace it.
''' </summary>
Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
      <Obsolete()> Public Property ACTIVE_STR As String
''' <summary>
''' Same string-backed pattern as ALLOW_MODIFY, for a NullableBool; TRANSFERRED, LOG_HS and
''' RELEVANT_TO_REG_ROLLUP work identically.
''' </summary>
Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE 
        Get
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription
        End Set
    End Property
Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC 
Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION 
Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS 
      <Obsolete()> Public Property RELEVANT_TO_REG_ROLLUP_STR As String
 Public Property RELEVANT_TO_REG_ROLLUP As NullableBool 
        Get
            Return EdmFunctions.ConvertNullableBool(Me.RELEVANT_TO_REG_ROLLUP_STR)
        End Get
        Set(value As NullableBool)
            Me.RELEVANT_TO_REG_ROLLUP_STR = value.GetDescription
        End Set
    End Property
Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM 
Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL 
Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset) Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED 
      <Obsolete()> Public Property TRANSFERRED_STR As String
Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED 
        Get
            Return EdmFunctions.ConvertNullableBool(Me.TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            Me.TRANSFERRED_STR = value.GetDescription
        End Set
    End Property
Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
      <Obsolete()> Public Property LOG_HS_STR As String
 Public Property LOG_HS As NullableBool 
        Get
            Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            Me.LOG_HS_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Created lazily and then reused, so callers can append to the returned list and see their
    ''' entries on the next read.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    ''' <summary>
    ''' Backing value for WHAT; kept private so every write passes through the guard in the WHAT
    ''' setter.
    ''' </summary>
    Private Property mWHAT As String

Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(arg As String)
            ' Once WHAT holds the description of What.A, later assignments are ignored. For
            ' example, after setting it to A's description, assigning any other value leaves A's
            ' description in place.
            If mWHAT = RnD.Common.Enums.What.A.GetDescription Then Exit Property
            mWHAT = arg
        End Set
    End Property
Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION 
Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    <IgnoreSerialization>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, so code that asks for the auditable entity works directly on this
    ''' object's WHAT, TR_SEQ, EV_SEQ and EnableHistory.
    ''' </summary>
    <IgnoreSerialization>
Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

Public Overridable Property RndvSs As RndvSs

Public Overridable Property RndvLc As RndvLc

Public Overridable Property RndvSp As ICollection(Of RndvSp)

Public Overridable Property RndvFr As ICollection(Of RndvFr)

Public Overridable Property RndvStypeLang As ICollection(Of RndvStypeLang) 

    ''' <summary>
    ''' The text is produced by RnDConnection.GetStringFunction rather than by this class's own
    ''' members.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
