' History row with the same IStandardAuditEntity fields as RndvLoHs. It is keyed by LO_TYPE
' instead of LO, and nothing in this document names it in a HistoryTable attribute.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvLoTypeHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

#Region "Properties"


    ''' <summary>
    ''' LO_TYPE is the only member marked with EntityKey.
    ''' </summary>
    <EntityKey(1)> Public Property LO_TYPE As Decimal
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset alongside the logged time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' Nullable, so a row may have no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
