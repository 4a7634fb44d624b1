' Each row is a header-level audit entry for one SCH. It records who acted, what was done and why,
' when it was logged, and the transaction and event sequence numbers, all through
' IStandardAuditEntity. The old and new values of each property are held separately in
' RndvSchHsDetails, which carries the same SCH, TR_SEQ and EV_SEQ fields.
Option Strict On
Option Explicit On
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
''' <summary>
''' This is the history view on data on the table RNDV_SCH
''' </summary>
Public Class RndvSchHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity
    <Attributes.EntityKey(1)>
    Public Property SCH As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset together with the log time, so entries written in different
    ''' time zones stay comparable.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
