' Entity for standard audit records keyed by PL, IC and ICNODE. It carries the same
' IStandardAuditEntity fields as RndvPlHs: who, what, when, why, transaction and event sequence,
' details and an optional language. Audit code written against the interface therefore handles
' both alike, and ToString is delegated to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPlIcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

#Region "Primary Keys"

    <EntityKey(1)>
    Public Property PL As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

#End Region ' Primary Keys

#Region "Standard Auditing Properties"

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' As a DateTimeOffset, LOGDATE keeps the offset from UTC along with the time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

#End Region ' Standard Auditing Properties

#Region " Overrides "

    Public Overrides Function ToString() As String
        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)
    End Function

#End Region ' Overrides

End Class
