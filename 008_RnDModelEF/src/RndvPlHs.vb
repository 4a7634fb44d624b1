' Entity for one standard audit record keyed by PL: who made a change, what was changed, when and
' why, the transaction and event sequence numbers, and free-text details. Its audit fields
' implement IStandardAuditEntity, so code written against that interface reads this record like
' any other standard audit row.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPlHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

#Region "Primary Keys"

    ''' <summary>
    ''' PL is the only key part, at position 1.
    ''' </summary>
    <EntityKey(1)>
    Public Property PL As Decimal

#End Region ' Primary Keys

#Region "Standard Auditing Properties"

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID is the only nullable audit field, so a record may carry no language.
    ''' </summary>
    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

#End Region ' Standard Auditing Properties

#Region " Overrides "

    Public Overrides Function ToString() As String
        ' Formatting is left to RnDConnection.GetStringFunction, which is passed the entity
        ' itself, so the output is decided there and not by this class.
        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)
    End Function

#End Region ' Overrides

End Class
