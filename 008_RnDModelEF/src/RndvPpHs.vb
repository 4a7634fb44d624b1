' Holds the standard history entry for a PP record at a VERSION: who made the change, what it was,
' when it happened, why, and its details. RndvPpAc names this type in its HistoryTable attribute.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPpHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity

#Region "Properties"

    <EntityKey(1)>
    Public Property PP As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' The context number and keys are stored but are not part of the key, so only PP and VERSION
    ''' identify a row here.
    ''' </summary>
    Public Property CONTEXT As Decimal

    Public Property CONTEXT_KEY1 As String

    Public Property CONTEXT_KEY2 As String

    Public Property CONTEXT_KEY3 As String

    Public Property CONTEXT_KEY4 As String

    Public Property CONTEXT_KEY5 As String

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the UTC offset together with the time, so entries written from
    ''' different zones still compare correctly.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' The language id is nullable, so an entry may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
