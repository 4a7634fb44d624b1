' Audit history entity in which each row records a logged event against the item identified by the
' four-part key RQ, PR, PR_SEQ, MAT. The WHO, WHAT, LOGDATE, WHY, TR_SEQ, EV_SEQ, DETAILS and
' LANG_ID members implement IStandardAuditEntity, so code typed against that interface can read
' these rows without knowing the concrete class. RndvFmCPsHsDetails uses the same key and holds
' the property-level old and new values.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvFmCPsHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

    <Attributes.EntityKey(1)>
    Public Property RQ As Decimal
    <Attributes.EntityKey(2)>
    Public Property PR As Decimal
    <Attributes.EntityKey(3)>
    Public Property PR_SEQ As Decimal
    <Attributes.EntityKey(4)>
    Public Property MAT As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the offset with the timestamp, so entries logged in different time
    ''' zones still order correctly.
    ''' </summary>
    Public Property LOGDATE As System.DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY
    ''' <summary>
    ''' RndvFmCPsHsDetails rows also carry TR_SEQ and EV_SEQ.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so an entry may have no language.
    ''' </summary>
    Public Property LANG_ID As System.Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
