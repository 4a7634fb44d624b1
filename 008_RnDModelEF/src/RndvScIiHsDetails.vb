' Holds one history detail line for a record keyed by five parts. Each line names a changed
' PROPERTY with its OLD_VALUE and NEW_VALUE as text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvScIiHsDetails
   Inherits BaseEntity
   Implements IEntity, IExtendedAuditEntity

   <EntityKey(1)> Public Property SC As Decimal
   <EntityKey(2)> Public Property IC As Decimal
   <EntityKey(3)> Public Property ICNODE As Decimal
   <EntityKey(4)> Public Property II As Decimal
   <EntityKey(5)> Public Property IINODE As Decimal
   ''' <summary>
   ''' TR_SEQ and EV_SEQ tie this line to the transaction and event it was logged under.
   ''' </summary>
   Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
   Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
   Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
   Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
