' Holds one audited row under a six-part decimal key, PT, VERSION, PTROW, CS, CN and CNSEQ in that
' order, storing a single string VALUE and a link to RndvCsCn. It follows the same audit pattern
' as its sibling entities: history is on from construction, RndvPtHs is named as the history type,
' and the object returns itself as its auditable entity. WHAT keeps one marker value fixed once it
' is set.
#If NET5_0_OR_GREATER = False Then
Imports System.Data.Objects.DataClasses
#End If

Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<Global.RnD.Model.EF.Attributes.HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtCsCn
    Inherits BaseEntity
    Implements Common.IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Private _PT As Decimal
    Private _VERSION As Decimal
    Private _PTROW As Decimal
    Private _CS As Decimal
    Private _CN As Decimal
    Private _CNSEQ As Decimal
    Private _VALUE As String
    Private _mWHAT As String

    ''' <summary>
    ''' Setting EnableHistory here, rather than relying on the Boolean default of False, makes every
    ''' new row audited unless a caller turns it off.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property PT As Decimal
        Get
            Return _PT
        End Get
        Set(value As Decimal)
            _PT = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property PTROW As Decimal
        Get
            Return _PTROW
        End Get
        Set(value As Decimal)
            _PTROW = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property CS As Decimal
        Get
            Return _CS
        End Get
        Set(value As Decimal)
            _CS = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(5)>
    Public Property CN As Decimal
        Get
            Return _CN
        End Get
        Set(value As Decimal)
            _CN = Value
        End Set
    End Property

    ''' <summary>
    ''' CNSEQ is the last key part, so several rows may share PT, VERSION, PTROW, CS and CN as long
    ''' as their CNSEQ differs.
    ''' </summary>
    <Global.RnD.Model.EF.Attributes.EntityKey(6)>
    Public Property CNSEQ As Decimal
        Get
            Return _CNSEQ
        End Get
        Set(value As Decimal)
            _CNSEQ = Value
        End Set
    End Property

    Public Property VALUE As String
        Get
            Return _VALUE
        End Get
        Set(value As String)
            _VALUE = Value
        End Set
    End Property


    Private Property mWHAT As String
        Get
            Return _mWHAT
        End Get
        Set
            _mWHAT = Value
        End Set
    End Property

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' When the current WHAT equals the wide-format marker description, the new value is
            ' dropped without error, and nothing in this class resets it afterwards.
            If mWHAT = Global.RnD.Common.Enums.What.show_all_reference_attributes_in_wide_format.GetDescription() Then return
            mWHAT = value
        End Set
    End Property

    Public Overloads Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Overloads Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Overloads Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Overloads Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Overridable navigation property, which Entity Framework can override in a proxy to load the
    ''' related RndvCsCn on demand.
    ''' </summary>
    Public Overridable Property RndvCsCn As RndvCsCn

#Region "ToString Override"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class
