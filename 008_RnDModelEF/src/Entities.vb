' Defines three entity classes of the EF model. RndvFmPs and RndvPc are audited records: each
' turns history on in its constructor and names its history table and detail types through class
' attributes. RndvFmRolledupComp is a plain record with no audit members. The audited pair share
' one pattern: LOG_HS exposes the string field LOG_HS_STR as a NullableBool, WHAT stops accepting
' new values once it holds the Editing description, and AuditableEntity returns the instance
' itself. Keys come from EntityKey ordinals, and all three classes build ToString through
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports System.Collections.Generic
Imports RnD.Model.EF.Enums

''' <summary>
''' Audited row with a RndvFmMat navigation; HistoryKeyMapping pairs the RndvFmMat type with the
''' names UNIQUE_ID and MAT.
''' </summary>
<HistoryTable(GetType(RndvFmPsHs))> _
<HistoryDetails(GetType(RndvFmPsHsDetails))> _
<HistoryKeyMapping(GetType(RndvFmMat), "UNIQUE_ID", "MAT")> _
Public Class RndvFmPs
    Inherits BaseEntity
    Implements Common.Interfaces.IEventRules, IEntity, IAuditable, Common.Interfaces.IHasAuditableEntity

    Public Sub New()
        ' History starts enabled on each new instance, so a caller must set EnableHistory to False
        ' to opt out.
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' The composite key is RQ, PR, HEADER, PR_SEQ, IC, ICNODE, IINODE and MAT, in ordinal order.
    ''' PR_VERSION has no EntityKey, so it is not part of the identity.
    ''' </summary>
    <EntityKey(1)>
        Public Property RQ As Decimal
    <EntityKey(2)>
        Public Property PR As Decimal
    Public Property PR_VERSION As Decimal
    <EntityKey(4)>
        Public Property HEADER As String
    <EntityKey(5)>
        Public Property PR_SEQ As Decimal
    <EntityKey(6)>
        Public Property IC As Decimal
    <EntityKey(7)>
        Public Property ICNODE As Decimal
    <EntityKey(8)>
        Public Property IINODE As Decimal
    <EntityKey(9)>
        Public Property MAT As Decimal
    <IgnoreTrack()>
    Public Property SHORT_DESCRIPTION As String
    Public Property QUANTITY As Nullable(Of Double)
    <IgnoreTrack()>
        Public Property CONTRIBUTED_QUANTITY As Nullable(Of Double)
    Public Property UNIT As String
    Public Property FORMAT As String

    Private _LOG_HS_STR As String
    ''' <summary>
    ''' Raw storage behind LOG_HS. Its setter is Protected, so code outside the class hierarchy
    ''' writes it only through LOG_HS.
    ''' </summary>
    <Obsolete()> _
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property


    ''' <summary>
    ''' Each read decodes LOG_HS_STR via ConvertNullableBool, and each write stores the enum's
    ''' description string, so the value lives only in that text form.
    ''' </summary>
    Public Property LOG_HS As RnD.Common.Enums.NullableBool
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As RnD.Common.Enums.NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT holds the Editing description, the value is frozen. For example,
            ' assigning Editing and then any other action leaves WHAT as Editing. Until then,
            ' every assignment replaces the stored value.
            If mWHAT <> RnD.Common.Enums.What.Editing.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Private Property mWHAT As String

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the instance itself, so IHasAuditableEntity consumers audit this row directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvFmMat As RndvFmMat

    Public Overrides Function ToString() As String
        ' Delegates formatting to the shared RnDConnection.GetStringFunction, passing the
        ' instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Rolled-up component row keyed by RQ, MAT and COMP. It has no history attributes or IAuditable
''' members, so no audit state is kept on it.
''' </summary>
Public Class RndvFmRolledupComp
    Inherits BaseEntity
    Implements Common.Interfaces.IEventRules, IEntity

    Public Sub New()
    End Sub

    <EntityKey(1)> Public Property RQ As Decimal
    <EntityKey(2)> Public Property MAT As Decimal
    <EntityKey(3)> Public Property COMP As Decimal
    Public Property SP As Decimal
    Public Property SP_VERSION As Decimal
    Public Property CP As Decimal
    Public Property CP_VERSION As Decimal
    Public Property IC As Decimal
    Public Property ICNODE As Decimal
    Public Property IINODE As Decimal
    <Filterable> Public Property SHORT_DESCRIPTION As String
    <Filterable> Public Property ROLLEDUP_QUANTITY As System.Nullable(Of Double)
    ''' <summary>
    ''' Text form held alongside the numeric ROLLEDUP_QUANTITY. Neither is derived from the other in
    ''' this class, so each must be set on its own.
    ''' </summary>
    Public Property STRING_ROLLEDUP_QTY As String
    Public Property ORDER_NUMBER As System.Nullable(Of Decimal)
    Public Property PARENT_IDENTIFIER As System.Nullable(Of Decimal)
    Public Property DECLARED As Boolean


    Public Overridable Property RndvFmMat As RndvFmMat

    Public Overridable Property RndvRq As RndvRq

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class


''' <summary>
''' Price record keyed only by PC and audited like RndvFmPs; it also exposes effective dates and a
''' sequence through its interfaces.
''' </summary>
<ObjectType(Common.Enums.ObjectType.Price, 30)>
<HistoryTable(GetType(RndvPcHs))> _
<HistoryDetails(GetType(RndvPcHsDetails))> _
Public Class RndvPc
    Inherits BaseEntity
    Implements Common.Interfaces.IEventRules, IEntity, IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IHasSequence, Common.Interfaces.IEntityWithEffectiveDates

    Public Sub New()
        EnableHistory = True
        ' Navigation collections start as empty HashSets, so callers can add related rows before
        ' any load without null checks.
        Me.RndvFmMatPrice = New HashSet(Of RndvFmMatPrice)
        Me.RndvPcAu = New HashSet(Of RndvPcAu)
    End Sub

    <Filterable> Private Property PC_OBJ_DESCRIPTION As String
    <EntityKey(1)> Public Property PC As Decimal
    <Filterable> Public Property OBJECT_TYPE As String
    Public Property OBJ_UNIQUE_ID As System.Nullable(Of Decimal)
    <Filterable> Public Property PRICE As System.Nullable(Of Decimal)
    ''' <summary>
    ''' Both bounds are nullable, so either may be absent.
    ''' </summary>
    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL

    Public Property PRICE_TYPE As Decimal
    Public Property CONTEXT As System.Nullable(Of Decimal)
    ''' <summary>
    ''' Five free-text context keys, all marked Filterable, alongside the numeric CONTEXT.
    ''' </summary>
    <Filterable> Public Property CONTEXT_KEY1 As String
    <Filterable> Public Property CONTEXT_KEY2 As String
    <Filterable> Public Property CONTEXT_KEY3 As String
    <Filterable> Public Property CONTEXT_KEY4 As String
    <Filterable> Public Property CONTEXT_KEY5 As String
    Public Property DISCOUNT As System.Nullable(Of Decimal)
    Public Property DISCOUNT_RELATIVE As String

    Private _LOG_HS_STR As String
    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Same string-backed pattern as RndvFmPs.LOG_HS; VB treats GetDescription without parentheses
    ''' as the same call.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Same freeze rule as RndvFmPs.WHAT: once Editing is stored, later values are dropped.
            If mWHAT <> RnD.Common.Enums.What.Editing.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Private Property mWHAT As String
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Navigations are Overridable so EF can override them in runtime proxies.
    ''' </summary>
    Public Overridable Property RndvContext As RndvContext
    Public Overridable Property RndvPcTypes As RndvPcTypes
    Public Overridable Property RndvFmMatPrice As ICollection(Of RndvFmMatPrice)
    Public Overridable Property RndvPcAu As ICollection(Of RndvPcAu)

    Public Overrides Function ToString() As String
        ' Formatting again goes through RnDConnection.GetStringFunction with this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
