' Carries one audit record for an EN, IC and ICNODE triple, exposing who, what, when, why and
' detail text through IStandardAuditEntity.
Option Explicit On
Option Infer Off
Option Strict On


''' <summary>Holds the audit information of <see cref="RndvEnIc"/> as well as the referenced fields (<see cref="RnDConnection.RndvEnIcHsSet"/>(, <seealso cref="RnDConnection.RndvEnIcHsDetailsSet"/>).</summary>
Partial Public Class RndvEnIcHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity,
               RnD.Common.History.IStandardAuditEntity

    ''' <summary>
    ''' EN, IC and ICNODE carry EntityKey positions 1 to 3; none of the audit fields is tagged.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset alongside the time, so log times from different zones stay
    ''' comparable.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' Mapped to IAuditEntity; this compiles only because IStandardAuditEntity inherits that
    ''' interface.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID may be Nothing; every other Decimal here defaults to zero.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements RnD.Common.History.IStandardAuditEntity.LANG_ID
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
