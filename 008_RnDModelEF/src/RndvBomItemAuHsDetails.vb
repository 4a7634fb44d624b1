' An audit-detail row for a bill-of-materials item, identified by a ten-part composite key. Each
' row records one property change of a transaction and event through the property name and its old
' and new values. ToString hands the instance to a shared formatter.
Imports RnD.Common
Imports RnD.Common.History
Partial Public Class RndvBomItemAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    ''' <summary>
    ''' The EntityKey arguments set each column's position in the composite key, from 1 to 10.
    ''' </summary>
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
    ''' AU and AUSEQ are key positions 9 and 10, after the eight columns that RndvBomItemHsDetails
    ''' also uses as its key.
    ''' </summary>
    <Attributes.EntityKey(9)>
    Public Property AU As Decimal

    <Attributes.EntityKey(10)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction and not from any code in this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
'-- eof
