' Holds one per-property change row, with the property name, its old and new value, and the
' transaction and event sequence. It is the detail type named by HistoryDetails on RndvCompFn,
' RndvCompGr and RndvCompSyn.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvCompHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region " EntityKey "

    <Attributes.EntityKey(1)>
    Public Property CP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

#End Region

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
