' Defines an auditable transition entity, keyed by LC, VERSION, SS_FROM, SS_TO and TR_NO, with a
' companion details type for property-level history. Several flag-like columns are kept as strings
' in private fields. Each is exposed through an Obsolete string property with a protected setter,
' and read or written through a typed NullableBool or DelayUnit property that converts on every
' access. The entity starts with history enabled and empty AF and FA collections, returns itself
' as its own auditable entity, and holds two RndvSs navigations and a parent RndvLc.
' RndvLcTrHsDetails repeats the five key columns beside TR_SEQ, EV_SEQ and an old/new value pair.
Imports System.Collections.Generic
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvLcHs))>
<HistoryDetails(GetType(RndvLcTrHsDetails))>
Public Class RndvLcTr
    Inherits BaseEntity
    Implements IEntity,
               IAuditable,
               IHasAuditableEntity,
               ISignOffTransitionEntity

    ''' <summary>
    ''' Both collections are created here, so items can be added to RndvLcAfs and RndvLcFas on a new
    ''' transition without a null check. A HashSet ignores an item already present by its equality.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        RndvLcAfs = New HashSet(Of RndvLcAf)()
        RndvLcFas = New HashSet(Of RndvLcFa)()
    End Sub

#Region "Hidden"
    ''' <summary>
    ''' The number on each EntityKey gives that column's position in the five-part key, from LC at 1
    ''' to TR_NO at 5.
    ''' </summary>
    <EntityKey(1)>
    Public Property LC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property SS_FROM As Decimal
    <EntityKey(4)>
    Public Property SS_TO As Decimal
    <EntityKey(5)>
    Public Property TR_NO As Decimal
    Public Property CONDITION As String
    Public Property INIT_AF As String
    ''' <summary>
    ''' Backing store for the sign-off flag. It holds description text, not the enum, so its content
    ''' is whatever GetDescription produces for the NullableBool that was assigned.
    ''' </summary>
    Private _SIGNOFF_REQUIRED_STR As String
    <System.Obsolete()>
    Public Property SIGNOFF_REQUIRED_STR As String
        Get
            Return _SIGNOFF_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _SIGNOFF_REQUIRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Each read parses the stored string with ConvertNullableBool, and each write replaces it with
    ''' the value's description, so the string and the typed view always reflect one stored value.
    ''' Only this flag is exposed through ISignOffTransitionEntity.
    ''' </summary>
    Public Property SIGNOFF_REQUIRED As NullableBool Implements ISignOffTransitionEntity.SIGNOFF_REQUIRED
        Get
            Return SIGNOFF_REQUIRED_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            SIGNOFF_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    Private _SIGN_REQUIRED_STR As String
    <System.Obsolete()>
    Public Property SIGN_REQUIRED_STR As String
        Get
            Return _SIGN_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _SIGN_REQUIRED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same string-backed pattern as SIGNOFF_REQUIRED, but is not tied to any interface.
    ''' </summary>
    Public Property SIGN_REQUIRED As NullableBool
        Get
            Return SIGN_REQUIRED_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            SIGN_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    Private _NOTIF_REQUIRED_STR As String
    <System.Obsolete()>
    Public Property NOTIF_REQUIRED_STR As String
        Get
            Return _NOTIF_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _NOTIF_REQUIRED_STR = value
        End Set
    End Property
    Public Property NOTIF_REQUIRED As NullableBool
        Get
            Return NOTIF_REQUIRED_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            NOTIF_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' DELAY holds only a number; its unit is kept separately in DELAY_UNIT, so both must be read
    ''' to know the length of the delay.
    ''' </summary>
    Public Property DELAY As Decimal?
    Public Property OVERDUE_AF As String
    Public Property CASCADE As String
    Private _TR_ONLYMANUAL_STR As String
    <System.Obsolete()>
    Public Property TR_ONLYMANUAL_STR As String
        Get
            Return _TR_ONLYMANUAL_STR
        End Get
        Protected Set(value As String)
            _TR_ONLYMANUAL_STR = value
        End Set
    End Property
    Public Property TR_ONLYMANUAL As NullableBool
        Get
            Return TR_ONLYMANUAL_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            TR_ONLYMANUAL_STR = value.GetDescription()
        End Set
    End Property
    Private _DELAY_UNIT_STR As String
    <System.Obsolete()>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Converts through ConvertDelayUnit instead of ConvertNullableBool, because the stored text
    ''' names a DelayUnit value.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return DELAY_UNIT_STR.ConvertDelayUnit()
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property
    Private _COMMENT_REQUIRED_STR As String
    <System.Obsolete()>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            Return COMMENT_REQUIRED_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    Public Property LC_DESC As String
    Private _STOP_FURTHER_EVAL_STR As String
    <System.Obsolete()>
    Public Property STOP_FURTHER_EVAL_STR As String
        Get
            Return _STOP_FURTHER_EVAL_STR
        End Get
        Protected Set(value As String)
            _STOP_FURTHER_EVAL_STR = value
        End Set
    End Property
    Public Property STOP_FURTHER_EVAL As NullableBool
        Get
            Return STOP_FURTHER_EVAL_STR.ConvertNullableBool()
        End Get
        Set(value As NullableBool)
            STOP_FURTHER_EVAL_STR = value.GetDescription()
        End Set
    End Property

#End Region

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.What
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.History, later assignments are ignored, so
            ' that marker cannot be overwritten through this setter.
            If Me.mWHAT = Global.RnD.Common.Enums.What.History.GetDescription Then Return

            Me.mWHAT = value
        End Set
    End Property
    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Overridable Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the transition itself, so code working through IHasAuditableEntity reads and writes
    ''' this object's own audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' These collections are non-null for any instance built through the constructor.
    ''' </summary>
    Public Overridable Property RndvLcAfs As ICollection(Of RndvLcAf)
    Public Overridable Property RndvLcFas As ICollection(Of RndvLcFa)

    Public Overridable Property StatusFromDef As RndvSs

    Public Overridable Property StatusToDef As RndvSs

    Public Overridable Property RndvLc As RndvLc
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
''' <summary>
''' Holds a changed property name with its old and new values as strings, beside the same five key
''' columns as RndvLcTr and the TR_SEQ/EV_SEQ pair.
''' </summary>
Public Class RndvLcTrHsDetails
    Inherits BaseEntity
    Implements IEntity,
                IExtendedAuditEntity

    <EntityKey(1)>
    Public Property LC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property SS_FROM As Decimal
    <EntityKey(4)>
    Public Property SS_TO As Decimal
    <EntityKey(5)>
    Public Property TR_NO As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
