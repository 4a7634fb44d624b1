' Carries one header row of a standard audit entry, identified by RQ and UNIQUE_ID as EntityKey 1
' and 2. The IStandardAuditEntity members record who acted, what was done, when, why and with what
' details, while TR_SEQ and EV_SEQ satisfy IAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvFmMatHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    ''' <summary>
    ''' Empty parameterless constructor, so a new instance starts with every property at its type
    ''' default.
    ''' </summary>
    Public Sub New()
    End Sub
    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property UNIQUE_ID As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset with the log time rather than only a local or UTC value.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' The only nullable numeric property here, so a row may carry no language id.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
