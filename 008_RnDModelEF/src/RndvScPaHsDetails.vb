' Stores one changed property, with its name and its old and new values as strings, under a
' five-part Decimal key numbered 1 to 5. TR_SEQ and EV_SEQ come from the extended audit interface,
' and ToString hands the instance to RnDConnection.GetStringFunction.
Imports RnD.Model.EF.Attributes

Public Class RndvScPaHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity
    <EntityKey(1)>
    Public Property SC() As Decimal

    <EntityKey(2)>
    Public Property PG() As Decimal

    <EntityKey(3)>
    Public Property PGNODE() As Decimal

    <EntityKey(4)>
    Public Property PA() As Decimal

    <EntityKey(5)>
    Public Property PANODE() As Decimal

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' Bracketed because Property is a reserved VB keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
End Class
