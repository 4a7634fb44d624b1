' Auditable entity keyed by STYPE, SS and SEQ, with optional approver values, a count and the
' IAuditable fields that describe a change. The WHAT setter keeps the HistoryRemoval marker once
' it is set. AuditableEntity returns the instance itself, so the same object serves as both the
' record and its audit source.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Names RndvStypeHs as the history type. Unlike RndvStSt, no details type is attached.
''' </summary>
<HistoryTable(GetType(RndvStypeHs))>
Public Class RndvStypeApproval
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

#Region " Property: EnableHistory "
    ''' <summary>
    ''' New instances start with history enabled.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

#Region " Property: STYPE "
    <EntityKey(1)>
    Public Property STYPE As Decimal
#End Region

#Region " Property: SS "
    <EntityKey(2)>
    Public Property SS As Decimal
#End Region

#Region " Property: SEQ "
    <EntityKey(3)>
    Public Property SEQ As Decimal
#End Region

#Region " Property: APPROVER_UP "
    ''' <summary>
    ''' All three values are nullable Decimals, so a row can exist with none of them set.
    ''' </summary>
    Public Property APPROVER_UP As Decimal?
#End Region

#Region " Property: APPROVER_US "
    Public Property APPROVER_US As Decimal?
#End Region

#Region " Property: COUNT_UP "
    Public Property COUNT_UP As Decimal?
#End Region


#Region "Property : WHAT "
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Same guard as in RndvStSt: once WHAT holds the HistoryRemoval description,
            ' assignments are ignored, so that marker survives later updates.
            If mWHAT <> RnD.Common.Enums.What.HistoryRemoval.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
#End Region

#Region " Property: WHAT_DESCRIPTION "
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
#End Region

#Region " Property: TR_SEQ "
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
#End Region

#Region " Property: EV_SEQ "
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region

    Public Overrides Function ToString() As String
        ' Uses the shared formatter so output matches the other entities.
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region " Property: AuditableEntity "
    ''' <summary>
    ''' Returns Me, making the entity its own audit target.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

End Class
