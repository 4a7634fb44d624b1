' A per-property change row for a bill-of-materials item, keyed by eight columns. It holds the
' changed property name with its old and new values, plus the transaction and event sequence
' numbers.
Imports RnD.Common
Imports RnD.Common.History
Partial Public Class RndvBomItemHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property SP As Decimal

    <Attributes.EntityKey(2)>
    Public Property SP_VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property LO As Decimal

    <Attributes.EntityKey(4)>
    Public Property ALTERNATIVE As Decimal

    <Attributes.EntityKey(5)>
    Public Property BOM_USAGE As Decimal

    <Attributes.EntityKey(6)>
    Public Property ITEM_NUMBER As Decimal

    <Attributes.EntityKey(7)>
    Public Property ICNODE As Decimal

    <Attributes.EntityKey(8)>
    Public Property IINODE As Decimal

    ''' <summary>
    ''' These five members make up IExtendedAuditEntity, which this class shares with
    ''' RndvBomItemAuHsDetails.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The name PROPERTY is a reserved word in Visual Basic, so it must stay in brackets.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
'-- eof
