' Carries one audit record tied to a DC and VERSION pair, exposing its who, what, when and why
' fields and detail text through IStandardAuditEntity so it can be handled through that interface
' rather than the concrete type. Text output is delegated to RnDConnection.GetStringFunction.
Option Explicit On
Option Infer Off
Option Strict On

''' <summary>Holds the audit information of <see cref="RndvDc"/> as well as the referenced fields (<see cref="RnDConnection.RndvDcHsSet"/>(, <seealso cref="RnDConnection.RndvDcHsDetailsSet"/>).</summary>
Public Class RndvDcHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity,
               RnD.Common.History.IStandardAuditEntity

    ''' <summary>
    ''' DC and VERSION carry EntityKey positions 1 and 2; no audit field is tagged, so the tagged
    ''' key is that pair alone.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property DC As Decimal
    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' Mapped to IAuditEntity rather than IStandardAuditEntity; this compiles only because
    ''' IStandardAuditEntity inherits IAuditEntity.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Nullable(Of Decimal) Implements RnD.Common.History.IStandardAuditEntity.LANG_ID
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
