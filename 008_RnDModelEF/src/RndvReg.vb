' Defines a persisted regulation entity, tagged with the Regulation object type, that carries its
' own audit, lifecycle, effective-date and language data. Short and long descriptions go through a
' language delegate when one is attached; otherwise they go straight to the main columns. The
' yes/no and allow-modify flags are stored as string columns, and typed wrapper properties convert
' them on every read and write. Once the audit action has been set to the object-deleted marker,
' it keeps that value. The lifecycle evaluation path is created the first time it is read.
Option Strict On
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.History
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.MetaData.LanguageMetadataCache

''' <summary>
''' The object type attribute and the two history attributes link this entity to its history table
''' type and its history details type.
''' </summary>
<ObjectType(RnD.Common.Enums.ObjectType.Regulation, 40)>
<HistoryTable(GetType(RndvRegHs))>
<HistoryDetails(GetType(RndvRegHsDetails))>
Public Class RndvReg
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable,
        IHasAuditableEntity, IDeactivatableEntity,
        ITransferableEntityWithoutVersioning, IHasSequence, IEntityWithEffectiveDates,
        IStatusChangingEntity, IAssignableToWorkspace

    ''' <summary>
    ''' Holds Nothing until LifeCycleEvaluationPath is first read, which creates and keeps the list.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) = Nothing

    ''' <summary>
    ''' Turns history on and starts both child collections as empty sets, so AttachLanguageEntity
    ''' and other callers can add children without a null check.
    ''' </summary>
    Public sub new()
        EnableHistory = True
        Me.RndvRegSyn = New HashSet(Of RndvRegSyn)()
        Me.RndvRegLang = New HashSet(Of RndvRegLang)()
    End sub

#Region "Texts"

    ''' <summary>
    ''' The getter reads the computed copy while a language delegate is attached and the main column
    ''' otherwise. The setter first turns blank or whitespace input into Nothing, so "  " is stored
    ''' as Nothing.
    ''' </summary>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If

        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Hands the SHORT_DESC metadata entry, the value and this entity to the delegate
                ' instead of writing the main column. Single throws unless exactly one localizable
                ' property of RndvReg has this name.
                UpdateLanguageInstanceDelegate.Invoke(LocalizableProperties("RndvReg").Single(Function(x) x.Name = NameOf(SHORT_DESC)), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If

            ' The computed copy is updated in both branches, so the getter in delegate mode
            ' returns the last value assigned here.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same routing as SHORT_DESC: blank input becomes Nothing, the value goes to the
    ''' delegate or to the main column, and the computed copy is always updated.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If

        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LocalizableProperties("RndvReg").Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If

            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Whether this field is set decides which path both description properties use for reads and
    ''' writes.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(ByVal value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to or removing from the returned collection
    ''' leaves RndvRegLang unchanged.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvRegLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any argument that is not an RndvRegLang makes CType throw.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvRegLang.Add(CType(aLangEntity, RndvRegLang))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Key property of the entity, marked as key position 1.
    ''' </summary>
    <EntityKey(1)>
    Public Property REG As Decimal

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The raw column properties have protected setters, so outside code changes these columns only
    ''' through SHORT_DESC, DESCRIPTION and the typed flag properties.
    ''' </summary>
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property
    Private _SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property
    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

#Region "Generated Enums"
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
    ''' ACTIVE_STR holds the enum's description text, and ConvertNullableBool turns that text back
    ''' into the enum on read.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property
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
    ''' Same string-backed pattern as ACTIVE, using ConvertAllowModify for the AllowModify enum.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property
#End Region

    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
    Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset) Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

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
    ''' LOG_HS is string-backed like ACTIVE but belongs to no interface.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = value.GetDescription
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
    ''' <summary>
    ''' TRANSFERRED is declared through ITransferableEntity, which is reached here through
    ''' ITransferableEntityWithoutVersioning.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    ''' <summary>
    ''' Each read after the first returns the same list instance, so entries that callers append
    ''' stay with this entity.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' After WHAT equals the ObjectDeleted description, later assignments are dropped, so a
            ' deletion record cannot be replaced by another action.
            If mWHAT <> RnD.Common.Enums.What.ObjectDeleted.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity returns itself because it implements IAuditable directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Navigation properties are Overridable so Entity Framework can override them in proxy types
    ''' for lazy loading.
    ''' </summary>
    Public Overridable Property RndvRegSyn As ICollection(Of RndvRegSyn)
    Public Overridable Property RndvRegLang As ICollection(Of RndvRegLang)
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction applied to this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
