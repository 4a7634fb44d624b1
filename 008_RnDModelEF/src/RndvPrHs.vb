' Maps one history row for a PR version, recording who made a change, what it was, when, why and
' its details text.
Imports RnD.Common.History
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvPrHs
    Inherits BaseEntity
    Implements IStandardAuditEntity

    ''' <summary>
    ''' Only PR and VERSION form the key here, not the ten parts that key RndvPrCy.
    ''' </summary>
    <EntityKey(1)>
    Public Property PR As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the UTC offset with the logged time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    ''' <summary>
    ''' These have the same names as the sequence fields an IAuditable entity carries.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a row may have no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
