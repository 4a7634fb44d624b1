' Holds one property-level change record for an IE version: the property name with its old and new
' values, tied to a transaction and an event by TR_SEQ and EV_SEQ.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports System
Imports RnD.Model.EF.Attributes

Public Class RndvIeHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    ''' <summary>
    ''' The composite key is IE first and VERSION second, in the order given by the EntityKey
    ''' indices.
    ''' </summary>
    <EntityKey(1)>
    Public Property IE As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
