' Links a material (MAT) to an RndvAu entry and holds a VALUE for it, with the same audit and
' history support as the other entities. ROOT_PARENT_ID and the auto-property RQ share the backing
' field _RQ, so they are one value under two names. LOG_HS uses the same pattern of an Obsolete
' string holding an enum description. The HistoryKeyMapping attribute names RndvFmMat together
' with "UNIQUE_ID" and "MAT".
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
<HistoryTable(GetType(RndvFmMatAuHs)), HistoryDetails(GetType(RndvFmMatAuHsDetails)), HistoryKeyMapping(GetType(RndvFmMat), "UNIQUE_ID", "MAT")>
Partial Public Class RndvFmMatAu
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements IAuditable

    Implements IEventRules


    ''' <summary>
    ''' VB gives this auto-property the hidden field _RQ, which ROOT_PARENT_ID below reads and
    ''' writes. Setting ROOT_PARENT_ID to 5 makes RQ read 5 as well.
    ''' </summary>
    Public Property RQ As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID and MAT carry EntityKey positions 1 and 2. RQ has no EntityKey of its own,
    ''' although it shares ROOT_PARENT_ID's value.
    ''' </summary>
    <EntityKey(1)>
    Property ROOT_PARENT_ID As Decimal
        Get
            Return _RQ
        End Get
        Set(value As Decimal)
            _RQ = value
        End Set
    End Property

    Private _MAT As Decimal
    <EntityKey(2)>
    Property MAT As Decimal
        Get
            Return _MAT
        End Get
        Set(value As Decimal)
            _MAT = value
        End Set
    End Property

    Property AU As Decimal
    Property AU_VERSION As Decimal
    Property AUSEQ As Decimal
    Property VALUE As String

    Private _LOG_HS_STR As String
    <Obsolete()>
    Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' LOG_HS is stored as the GetDescription text of the NullableBool and is converted back on
    ''' every read.
    ''' </summary>
    Public Property LOG_HS() As NullableBool
        Get
            Return LOG_HS_STR.ConvertNullableBool()
        End Get

        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Property TYPE As Decimal

    Private _mWHAT As String
    Private Property mWHAT() As String
        Get
            Return _mWHAT
        End Get
        Set(value As String)
            _mWHAT = value
        End Set
    End Property

    ''' <summary>
    ''' Once WHAT holds the VirtualEntityDeleted description, later assignments are ignored, as in
    ''' RndvFmMat.
    ''' </summary>
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If (mWHAT <> Global.RnD.Common.Enums.What.VirtualEntityDeleted.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory() As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the instance itself, so audit values go onto this entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' History is switched on here. Without this line EnableHistory would start as False, the
    ''' Boolean default.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub
    Public Overridable Property RndvFmMat() As RndvFmMat
    Public Overridable Property RndvAu As RndvAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
