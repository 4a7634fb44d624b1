' Defines the RndvFn entity, a component function record carrying localizable short and long
' descriptions, lifecycle and status references, audit fields, effective dates and transfer flags.
' Flag-like values are stored as string columns and exposed through enum-typed wrapper properties
' that convert on every read and write. Description reads and writes go through a language
' delegate once one is assigned, and otherwise use the main description columns. Language rows and
' component links live in collections that the constructor creates, so they can be filled before
' the entity is loaded.
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports System.Collections.Generic
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Interfaces
Imports LorriVio.Logger

''' <summary>
''' The attributes tie this entity to its object type code and to the RndvFnHs and RndvFnHsDetails
''' types used for history records.
''' </summary>
<Global.RnD.Model.EF.Attributes.ObjectType(Global.RnD.Common.Enums.ObjectType.ComponentFunction, 19)>
<HistoryTable(GetType(RndvFnHs))>
<HistoryDetails(GetType(RndvFnHsDetails))>
Public Class RndvFn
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
    ''' Backing field for LifeCycleEvaluationPath, left as Nothing until that property is first
    ''' read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <summary>
    ''' Creating empty HashSets here means AttachLanguageEntity and other Add calls work on a newly
    ''' built instance without a null check.
    ''' </summary>
    Sub New()
        Me.RndvFnLang = New HashSet(Of RndvFnLang)
        Me.RndvCompFn = New HashSet(Of RndvCompFn)
    End Sub

#Region " COMMON "

#Region "translate"

    ''' <summary>
    ''' When the language delegate is set, the getter returns the computed value, which the setter
    ''' keeps current, rather than the main column.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so "   " and "" both end up as
            ' null.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the cached metadata for "RndvFn" has no property named
                ' SHORT_DESC, or more than one.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvFn").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' The computed value is updated in both branches, so a read through the delegate path
            ' returns the value just written.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same routing as SHORT_DESC, using the DESCRIPTION metadata entry and columns.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvFn").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

#Region "descriptions"
    ''' <summary>
    ''' This property is excluded from serialization and is private, so it can only be assigned
    ''' through the IHasLanguageEntity interface; whether it is set decides how both description
    ''' properties behave.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a new list on each call, so adding to or removing from the result leaves RndvFnLang
    ''' unchanged.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvFnLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        ' A null argument is ignored; an argument that is not an RndvFnLang causes CType to throw
        ' InvalidCastException.
        If Not aLangEntity Is Nothing Then Me.RndvFnLang.Add(CType(aLangEntity, RndvFnLang))
    End Sub

    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        AttachLanguageEntity(aLangEntity)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' FN is marked as the first component of the entity key.
    ''' </summary>
    <EntityKey(1)>
    Public Property FN As Decimal

#Region "Properties"

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The backing columns use a protected setter, so outside code changes them only through
    ''' SHORT_DESC and DESCRIPTION.
    ''' </summary>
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

    Private _DESCRIPTION_COMPUTED As String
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
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

#End Region

#End Region

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

    Private _ACTIVE_STR As String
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
    ''' Reads convert the stored string each time, and writes store the enum's description text, so
    ''' ACTIVE_STR always holds that text form.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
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
    ''' Uses the same string-backed conversion as ACTIVE, but with the AllowModify enum.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
    Public Property LAST_MODIFIED As DateTimeOffset? Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

    Private _TRANSFERRED_STR As String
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
    ''' TRANSFERRED and LOG_HS follow the string-backed NullableBool pattern used by ACTIVE.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithoutVersioning.TRANSFERRED
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first access, and the same instance is returned afterwards,
            ' so entries added by callers remain.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the ObjectCreated description, later assignments are ignored. For
            ' example, setting ObjectCreated and then another value leaves WHAT as ObjectCreated.
            If mWHAT <> Global.RnD.Common.Enums.What.ObjectCreated.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History recording is on by default for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity acts as its own auditable entity, so audit fields are read and written on this
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvFnLang As ICollection(Of RndvFnLang)
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvCompFn As ICollection(Of RndvCompFn)

    ''' <summary>
    ''' The display text is produced by RnDConnection.GetStringFunction, not built from the fields
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
