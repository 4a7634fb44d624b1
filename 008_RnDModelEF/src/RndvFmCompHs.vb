' Audit history entity for the item keyed by RQ, MAT and UNIQUE_ID, in the order given by the
' EntityKey arguments. Its logging members implement IStandardAuditEntity, so rows of this class
' can be handled alongside other standard audit entities through that interface. Per-property
' changes for the same key are kept in RndvFmCompHsDetails.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvFmCompHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property MAT As Decimal
    <Attributes.EntityKey(3)>
    Public Property UNIQUE_ID As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' The timestamp keeps its UTC offset rather than using a plain DateTime.
    ''' </summary>
    Public Property LOGDATE As System.DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY
    ''' <summary>
    ''' The same pair is carried by RndvFmCompHsDetails rows.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so no language need be recorded.
    ''' </summary>
    Public Property LANG_ID As System.Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
