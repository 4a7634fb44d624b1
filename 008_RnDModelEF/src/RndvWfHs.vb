' Maps a record keyed by WF alone that holds the IStandardAuditEntity fields: who acted, what was
' done, when, why, two sequence numbers and details text. Every field is a plain auto-property,
' and ToString is the only behaviour.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvWfHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity


    <EntityKey(1)>
    Public Property WF As Decimal

    Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION

    Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements Common.History.IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' Nullable, so a missing language stays Nothing instead of defaulting to 0 like the other
    ''' Decimal fields.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        ' Formatting is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
