' A standard audit header row for a bill-of-materials item, identified by the same eight-part key
' used by RndvBomItemHsDetails. It stores who acted, what was done and why, when it was logged,
' and the transaction and event sequence numbers. ToString goes through the shared formatter.
Imports RnD.Common
Imports RnD.Common.History
Partial Public Class RndvBomItemHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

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
    ''' WHO is numeric, and WHO_DESCRIPTION holds its text form separately. WHAT and
    ''' WHAT_DESCRIPTION are paired the same way.
    ''' </summary>
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the UTC offset of the logged time as well as the clock value.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    ''' <summary>
    ''' The detail entities carry TR_SEQ and EV_SEQ under the same names, beside the same key
    ''' columns.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID is the only nullable number here, so a row may have no language. Unset Decimal
    ''' columns read as 0 instead.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
'-- eof
