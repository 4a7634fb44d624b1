' Carries one audit record for an EN, exposing who, what, when, why and detail text through
' IStandardAuditEntity; ToString defers to RnDConnection.GetStringFunction as the other entities
' here do.
Option Explicit On
Option Infer Off
Option Strict On


''' <summary>Holds the audit information of <see cref="RndvEn"/> as well as the referenced fields (<see cref="RnDConnection.RndvEnHsSet"/>(, <seealso cref="RnDConnection.RndvEnHsDetailsSet"/>).</summary>
Public Class RndvEnHs
    Inherits BaseEntity
    Implements RnD.Common.IEntity,
               RnD.Common.History.IStandardAuditEntity

    ''' <summary>
    ''' EN is the only property tagged with EntityKey; TR_SEQ and EV_SEQ are not.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property EN As Decimal
    Public Property WHO As Decimal Implements RnD.Common.History.IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements RnD.Common.History.IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements RnD.Common.History.IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements RnD.Common.History.IStandardAuditEntity.WHY

    ''' <summary>
    ''' Declared against IAuditEntity, which IStandardAuditEntity must inherit for this Implements
    ''' clause to compile.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements RnD.Common.History.IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so LANG_ID can be Nothing, whereas the other Decimal fields default to zero when
    ''' unset.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements RnD.Common.History.IStandardAuditEntity.LANG_ID
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
