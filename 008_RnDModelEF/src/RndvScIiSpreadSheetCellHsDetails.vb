' Holds one history detail line for a spreadsheet cell that belongs to a record. Its nine-part key
' is the record's five parts followed by SS_ID, WS_ID, ROW_ID and ID. Each line records one
' PROPERTY change as old and new text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvScIiSpreadSheetCellHsDetails
   Inherits BaseEntity
   Implements IEntity, IExtendedAuditEntity


   <EntityKey(1)> Public Property SC As Decimal
   <EntityKey(2)> Public Property IC As Decimal
   <EntityKey(3)> Public Property ICNODE As Decimal
   <EntityKey(4)> Public Property II As Decimal
   <EntityKey(5)> Public Property IINODE As Decimal
   ''' <summary>
   ''' The EntityKey numbers 6 to 9 fix the key order after the record's five parts.
   ''' </summary>
   <EntityKey(6)> Public Property SS_ID As Decimal
   <EntityKey(7)> Public Property WS_ID As Decimal
   <EntityKey(8)> Public Property ROW_ID As Decimal
   <EntityKey(9)> Public Property ID As Decimal

   ''' <summary>
   ''' The audit fields are not key parts, so one key holds a single change line.
   ''' </summary>
   Public Property TR_SEQ As Decimal _
             Implements IExtendedAuditEntity.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
   Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
   Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
   Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
