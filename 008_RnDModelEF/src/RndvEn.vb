' Defines an audited enquiry entity whose history rows go to the RndvEnHs and RndvEnHsDetails
' types named in its attributes. It has access-right, language and lifecycle child data. Several
' flag-like columns are stored as strings, and each has a typed property that converts on read
' through EdmFunctions and writes the enum's GetDescription text. DESCRIPTION follows the
' localizable pattern: writes go through UpdateLanguageInstanceDelegate when it is set and
' otherwise to DESCRIPTION_MAIN. Interface members such as AccessRight, AuditableEntity and
' LifeCycleEvaluationPath map onto these columns and collections, so callers can work with the
' entity through its interfaces.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports System.Collections.Concurrent
Imports System.Reflection.Emit
Imports RnD.Common.Extensions

<Attributes.ObjectType(ObjectType.Enquiry, 12)> _
<Attributes.HistoryTable(GetType(RndvEnHs))> _
<Attributes.HistoryDetails(GetType(RndvEnHsDetails))> _
Public Class RndvEn
    Inherits BaseEntity
    Implements IEventRules, IEntityWithAccessRights, IHasLanguageEntity, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IHasSequence, IStatusChangingEntity, IEntityWithLastComment

    Public Sub New()
        ' The lifecycle path starts unset and is created on first access, and history is on by
        ' default. The three child collections are created empty so items can be added before
        ' anything is loaded.
        Me.mLifeCycleEvaluationPath = Nothing
        EnableHistory = True
        Me.RndvEnAc = New HashSet(Of RndvEnAc)()
        Me.RndvEnIc = New HashSet(Of RndvEnIc)()
        Me.RndvEnLang = New HashSet(Of RndvEnLang)()
    End Sub

#Region "IEntityWithAccessRights"
    ''' <summary>
    ''' The interface access right has no storage of its own; it reads and writes AR, which in turn
    ''' converts AR_STR.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight() As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set
            AR = Value
        End Set
    End Property

    Private ReadOnly Property IEntityWithAccessRights_AccessRights() As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Gives a new list cast to IAccessRightEntity, so changes to the result do not reach
            ' RndvEnAc.
            Return Me.RndvEnAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

#End Region

#Region "Public Properties"
    <Attributes.IgnoreTrack> _
    Public Property DESCRIPTION() As String
        Get

            ' With a delegate attached, the current text is DESCRIPTION_COMPUTED, because the
            ' setter then leaves DESCRIPTION_MAIN untouched.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            End If

            Return DESCRIPTION_MAIN
        End Get
        Set
            ' Blank or whitespace-only text is normalised to Nothing before it is stored or passed
            ' on.
            If String.IsNullOrWhiteSpace(Value) Then
                Value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless this entity's localizable metadata has exactly one property
                ' named DESCRIPTION.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RnD.Model.EF.RndvEn)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), Value, Me)
            Else
                DESCRIPTION_MAIN = Value
            End If

            ' Written on both paths, so the getter's delegate branch sees the value just set.
            DESCRIPTION_COMPUTED = Value
        End Set
    End Property

#End Region

#Region "IHasLanguageEntity"
    <Attributes.IgnoreSerialization> _
    Public Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvEnLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Ignores Nothing; DirectCast throws if the entity is not an RndvEnLang.
            Me.RndvEnLang.Add(DirectCast(aLangEntity, RndvEnLang))
        End If
    End Sub
#End Region

#Region "BaseEntity (TextEntity)"
    <Attributes.EntityKey(1)> _
    Public Property EN() As Decimal
#End Region

#Region "Columns"

    Private _DESCRIPTION_COMPUTED As String
    Private _DESCRIPTION_MAIN As String
    Private _ALLOW_MODIFY_STR As String
    Private _ACTIVE_STR As String
    Private _LOG_HS_STR As String
    Private _AR_STR As String
    Private _ALLOW_ANY_IP_STR As String

    Public Property SUPPLIER_ID() As String
    Public Property FR() As Decimal
    Public Property FR_VERSION() As Decimal
    Public Property CREATED_BY() As System.Nullable(Of Decimal)
    Public Property CREATED_ON() As System.Nullable(Of DateTimeOffset)
    Public Property SP() As Decimal
    Public Property SP_VERSION() As Decimal

    Public Property LC() As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION() As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

    <Obsolete> _
    Public Property DESCRIPTION_COMPUTED() As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    <Obsolete> _
    Public Property DESCRIPTION_MAIN() As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property SS() As System.Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    <Obsolete> _
    Public Property ALLOW_MODIFY_STR() As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    Public Property ALLOW_MODIFY() As RnD.Common.Enums.AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' The stored column is text; EdmFunctions turns it back into the enum each time the
            ' property is read.
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set
            ' Stores the enum's description text, so a round trip depends on ConvertAllowModify
            ' accepting that same text.
            ALLOW_MODIFY_STR = Value.GetDescription()
        End Set
    End Property

    <Obsolete> _
    Public Property ACTIVE_STR() As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    Public Property ACTIVE() As RnD.Common.Enums.NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' ACTIVE, LOG_HS and ALLOW_ANY_IP all use this pair: ConvertNullableBool on read,
            ' GetDescription on write, over their own string column.
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set
            ACTIVE_STR = Value.GetDescription()
        End Set
    End Property

    <Obsolete> _
    Public Property LOG_HS_STR() As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS() As RnD.Common.Enums.NullableBool
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set
            LOG_HS_STR = Value.GetDescription()
        End Set
    End Property

    Public Property CONTEXT() As System.Nullable(Of Decimal)
    Public Property UNIQUE_ID() As Decimal
    Public Property LAST_COMMENT() As String Implements IEntityWithLastComment.LAST_COMMENT

    <Obsolete> _
    Public Property AR_STR() As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    Public Property AR() As AccessRight
        Get
            ' The access right round-trips through AR_STR in the same way, with ConvertAccessRight
            ' on read and the description text on write.
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete> _
    Public Property ALLOW_ANY_IP_STR() As String
        Get
            Return _ALLOW_ANY_IP_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_IP_STR = value
        End Set
    End Property
    Public Property ALLOW_ANY_IP() As RnD.Common.Enums.NullableBool
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
        End Get
        Set
            ALLOW_ANY_IP_STR = Value.GetDescription()
        End Set
    End Property

#End Region

#Region "IEntityWithLifecycle"
    Private mLifeCycleEvaluationPath As List(Of System.Nullable(Of Decimal))

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of System.Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created lazily and kept, so each caller gets the same list instance and changes made
            ' through one caller are seen by all.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of System.Nullable(Of Decimal))()
            End If

            Return mLifeCycleEvaluationPath
        End Get
    End Property
#End Region

#Region "IWhatEntity Implementation"
    Private Property mWHAT As String

    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set
            ' Once mWHAT holds the description of What.None, every later assignment is ignored and
            ' the value stays at None.
            If mWHAT <> RnD.Common.Enums.What.None.GetDescription() Then
                mWHAT = Value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
#End Region

#Region "IEntityWithLifecycle Implementation"
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
#End Region

#Region "IAuditable Implementation"

    ''' <summary>
    ''' Specify if changes on this entity should be stored in the history-tables
    ''' </summary>
    ''' <remarks>
    ''' Default is true which means the entity is audited
    ''' </remarks>
    Public Property EnableHistory() As Boolean Implements IAuditable.EnableHistory


    ''' <summary>
    ''' The entity audits itself, so IHasAuditableEntity hands back this same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation Properties"

    <Attributes.AccessRightObject()>
    Public Overridable Property RndvEnAc() As ICollection(Of RndvEnAc)

    Public Overridable Property RndvEnIc() As ICollection(Of RndvEnIc)

    ''' <summary>
    ''' The navigation property for the language entity
    ''' </summary>
    ''' <remarks>
    ''' Copy the following code to every entity
    ''' </remarks>
    Public Overridable Property RndvEnLang() As ICollection(Of RndvEnLang)
    <Attributes.ConfigurationalObject> _
    Public Overridable Property RndvFr() As RndvFr

    Public Overridable Property RndvSs() As RndvSs
    Public Overridable Property RndvSp() As RndvSp
    Public Overrides Function ToString() As String
        ' String conversion is delegated to RnDConnection.GetStringFunction, as in the other
        ' entities.
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
