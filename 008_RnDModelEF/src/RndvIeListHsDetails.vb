' Holds one property-level change record for an IE list entry: the changed property name with its
' old and new values, plus the transaction and event sequence numbers.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports System
Imports RnD.Model.EF.Attributes

Public Class RndvIeListHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property IE As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' SEQ is the third key part after IE and VERSION, so several rows can share one IE version as
    ''' long as their SEQ values differ.
    ''' </summary>
    <EntityKey(3)>
    Public Property SEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
