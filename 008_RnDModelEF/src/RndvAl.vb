' Defines an entity tagged as ObjectType.Allergen, with history table and history detail types,
' carrying lifecycle, audit, activation, transfer, sequence and effective-date fields. SHORT_DESC
' and DESCRIPTION each keep a MAIN and a COMPUTED backing value, and
' UpdateLanguageInstanceDelegate decides which one is read and whether writes go through a
' language callback. Flag properties store the enum's description string in an obsolete _STR
' property and convert it back on read through EdmFunctions. The constructor creates every child
' collection, so new instances can take children without null checks, and it turns history on by
' default.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.History.Attributes
Imports RnD.Common.HistoryEnums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports System.Linq
Imports LorriVio.Logger


<ObjectType(ObjectType.Allergen, 1)>
<HistoryTable(GetType(Global.RnD.Model.EF.RndvAlHs))>
<HistoryDetails(GetType(Global.RnD.Model.EF.RndvAlHsDetails))>
Public Class RndvAl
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
    ''' Child collections start empty so callers can Add at once. The lifecycle path is left unset
    ''' and is created on first read of LifeCycleEvaluationPath.
    ''' </summary>
    Public Sub New()
        mLifeCycleEvaluationPath = Nothing
        Me.EnableHistory = True

        Me.RndvAlLang = New HashSet(Of RndvAlLang)()

        Me.RndvCompAl = New HashSet(Of RndvCompAl)()
        Me.RndvSpIiCompAl = New HashSet(Of RndvSpIiCompAl)()
        Me.RndvLoAl = New HashSet(Of RndvLoAl)()



    End Sub

    ''' <summary>
    ''' The display text comes entirely from the shared RnDConnection string function, so any
    ''' formatting change belongs there.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region "Language Handling"


    '* Language specific native properties
    ' this map to SHORT_DESC_MAIN, SHORT_DESC_COMPUTED
    ' with Property SHORT_DESC redirects to SHORT_DESC_MAIN or SHORT_DESC_COMPUTED depending on UpdateLanguageInstanceDelegate 
    Private _SHORT_DESC_COMPUTED As String
    ' SHORT_DESC_COMPUTED: access only from SHORT_DESC property!!!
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
    ' SHORT_DESC_MAIN: access only from SHORT_DESC property!!!
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
    ''' <summary>
    ''' With a language delegate present, reads return the COMPUTED value. Without one, they return
    ''' the MAIN value.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalised, so "   " is stored as Nothing rather than as whitespace.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The localizable metadata for "RndvAl" must hold exactly one entry named
                ' "SHORT_DESC". Single throws on zero or duplicate entries. In this branch the
                ' MAIN value is not touched.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvAl").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' COMPUTED is written on both paths, so a read right after a write returns what was
            ' set, whether or not a delegate exists.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_COMPUTED As String
    ' DESCRIPTION_COMPUTED: access only from DESCRIPTION property!!!
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    ' DESCRIPTION_MAIN: access only from DESCRIPTION property!!!
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property
    ''' <summary>
    ''' Works the same way as SHORT_DESC. It picks COMPUTED or MAIN by the delegate, turns blanks
    ''' into Nothing, and needs exactly one "DESCRIPTION" metadata entry when the delegate is set.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvAl").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' The delegate is kept out of serialization and is reachable only through IHasLanguageEntity.
    ''' Whether it is Nothing switches both description properties between their two storage modes.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList builds a new list on every call, so adding to or removing from the returned
    ''' collection does not change RndvAlLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvAlLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored silently rather than added.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvAlLang.Add(aLangEntity)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' AL is marked as entity key 1 of this entity.
    ''' </summary>
    <EntityKey(1)>
    Public Property AL As Decimal

    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    Private _ACTIVE_STR As String
    ' Access only from ACTIVE property!!!
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores value.GetDescription in ACTIVE_STR, and the getter parses that string
    ''' back. Code that writes ACTIVE_STR directly must use the same description strings, or the
    ''' conversion will not round-trip.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    ' Access only from ALLOW_MODIFY property!!!
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' AllowModify is held as its description string in the same way and is decoded by
    ''' EdmFunctions.ConvertAllowModify on every read.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    Private _LOG_HS_STR As String
    ' Access only from LOG_HS property!!!
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The string round-trip is the same as ACTIVE, but here it is not tied to any interface
    ''' member.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset) Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

    Private _TRANSFERRED_STR As String
    ' Access only from TRANSFERRED property!!!
    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' TRANSFERRED implements the ITransferableEntity member, which is reached through
    ''' ITransferableEntityWithoutVersioning.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private mLifeCycleEvaluationPath As List(Of Decimal?)
    ''' <summary>
    ''' The list is created lazily and then reused, so callers always get the same non-null instance
    ''' and can append to it in place.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    ''' <summary>
    ''' Once WHAT holds the description of What.Deactivate, later sets are ignored. For example,
    ''' with mWHAT as Nothing, setting any text stores it, because VB compares Nothing as an empty
    ''' string. After the Deactivate description is stored, setting any other text leaves it
    ''' unchanged.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.Deactivate) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' The constructor sets this to True, so history stays on unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity audits itself, so IHasAuditableEntity consumers get this same instance back.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The navigation properties are Overridable, which lets Entity Framework proxies override them
    ''' for lazy loading.
    ''' </summary>
    Public Overridable Property RndvAlLang As ICollection(Of RndvAlLang)
    ''' <summary>
    ''' Single references such as RndvSs and RndvLc are not set in the constructor. They stay
    ''' Nothing until they are assigned or loaded.
    ''' </summary>
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvCompAl As ICollection(Of RndvCompAl)
    Public Overridable Property RndvSpIiCompAl As ICollection(Of RndvSpIiCompAl)
    Public Overridable Property RndvLoAl As ICollection(Of RndvLoAl)

End Class
