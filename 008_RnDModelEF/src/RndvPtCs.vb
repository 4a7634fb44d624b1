' Holds one audited row keyed by four decimals, PT, VERSION, PTROW and CS, in that key order, with
' a free-text description and a navigation link to RndvCs. The constructor switches history on,
' and the HistoryTable attribute names RndvPtHs as the history type. The entity serves as its own
' auditable object, so audit fields are read and written directly on it.
#If NET5_0_OR_GREATER = False Then
Imports System.Data.Objects.DataClasses
#End If

Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<Global.RnD.Model.EF.Attributes.HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtCs
    Inherits BaseEntity
    Implements Common.IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Private _PT As Decimal
    Private _VERSION As Decimal
    Private _PTROW As Decimal
    Private _CS As Decimal
    Private _DESCRIPTION As String
    Private _mWHAT As String

    ''' <summary>
    ''' History is on for every new instance, so code that must skip auditing has to set
    ''' EnableHistory to False after construction.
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

    Public Property DESCRIPTION As String
        Get
            Return _DESCRIPTION
        End Get
        Set(value As String)
            _DESCRIPTION = Value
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
            ' Once WHAT holds the description of show_all_reference_attributes_in_wide_format,
            ' later assignments return early and leave that value in place, so the marker survives
            ' any later audit setup.
            If mWHAT = Global.RnD.Common.Enums.What.show_all_reference_attributes_in_wide_format.GetDescription() Then return
            mWHAT = value
        End Set
    End Property

    Public Overloads Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Overloads Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Overloads Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Overloads Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me, so IHasAuditableEntity callers see the same WHAT, TR_SEQ and EV_SEQ values as
    ''' the entity itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvCs As RndvCs

#Region "ToString Override"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class
