' Holds one history row for an RndvComp record, keyed by CP and VERSION, recording who made a
' change, what kind it was, when and why, with optional details and language. RndvCompFn,
' RndvCompGr and RndvCompSyn each name it as their history type through the HistoryTable
' attribute.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvCompHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

#Region " EntityKey "

    <Attributes.EntityKey(1)>
    Public Property CP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

#End Region

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset from UTC together with the log time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' This value is nullable, so a row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
