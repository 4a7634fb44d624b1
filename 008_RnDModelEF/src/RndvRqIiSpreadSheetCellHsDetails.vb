' Models one audit-history entry for a record identified by a nine-field composite key. It carries
' one changed property's name with its old and new values, and its text output comes from the
' shared RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRqIiSpreadSheetCellHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    <EntityKey(1)> Public Property RQ As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    ''' <summary>
    ''' II sits in the key between ICNODE and IINODE, and SS_ID, WS_ID, ROW_ID and ID extend the key
    ''' to nine parts.
    ''' </summary>
    <EntityKey(4)> Public Property II As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
    <EntityKey(6)> Public Property SS_ID As Decimal
    <EntityKey(7)> Public Property WS_ID As Decimal
    <EntityKey(8)> Public Property ROW_ID As Decimal
    <EntityKey(9)> Public Property ID As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    ''' <summary>
    ''' OLD_VALUE and NEW_VALUE are strings, so any audited value is held as text whatever its
    ''' original type.
    ''' </summary>
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
