' Holds an audit history row for the unit identified by UNIT_ID and exposes the standard audit
' fields through IStandardAuditEntity. RndvUnitHsDetails also carries UNIT_ID, TR_SEQ and EV_SEQ,
' together with per-property old and new values.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvUnitHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    ''' <summary>
    ''' UNIT_ID is the only property marked as a key part here; none of the audit fields carry a key
    ''' marking.
    ''' </summary>
    <EntityKey(1)>
    Public Property UNIT_ID As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
