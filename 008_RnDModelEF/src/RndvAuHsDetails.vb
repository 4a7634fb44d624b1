' Maps one property-level change record: the name of the changed property with its old and new
' values as strings, stored under AU and VERSION, plus the TR_SEQ and EV_SEQ sequence numbers that
' RndvAuHs rows also carry.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property AU() As Decimal

    <EntityKey(2)>
    Public Property VERSION() As Decimal
    Public Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY]() As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
