' Holds one history detail line keyed by SC, LO_TYPE and SEQUENCE. Each line records one PROPERTY
' change with its old and new values as text, plus TR_SEQ and EV_SEQ.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvScLoHsDetails
   Inherits BaseEntity
   Implements IEntity, IExtendedAuditEntity

   <EntityKey(1)> Public Property SC As Decimal
   <EntityKey(2)> Public Property LO_TYPE As Decimal
   <EntityKey(3)> Public Property SEQUENCE As Decimal

   Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
   Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
   Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
   Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
