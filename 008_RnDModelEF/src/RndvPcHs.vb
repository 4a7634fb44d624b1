' Holds audit rows with PC as the only key. WHO, WHAT, their descriptions, LOGDATE, WHY, TR_SEQ,
' EV_SEQ, DETAILS and LANG_ID are mapped onto IStandardAuditEntity, so code that works through
' that interface can read these rows without knowing the concrete class.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Public Class RndvPcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <Attributes.EntityKey(1)> Public Property PC As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.Who
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.Who_Description
    Public Property WHAT As String Implements IStandardAuditEntity.What
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.What_Description
    ''' <summary>
    ''' LOGDATE is a DateTimeOffset, so each value keeps its offset from UTC together with the time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.Logdate
    Public Property WHY As String Implements IStandardAuditEntity.Why
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.Tr_Seq
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.Ev_Seq
    Public Property DETAILS As String Implements IStandardAuditEntity.Details
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
