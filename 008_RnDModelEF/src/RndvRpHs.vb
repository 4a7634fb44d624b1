' Entity class for a standard audit record keyed on RP and VERSION. It carries who, what, when and
' why, the TR_SEQ and EV_SEQ sequence numbers, details and an optional language id through the
' IStandardAuditEntity members. Beyond ToString, which hands the instance to
' RnDConnection.GetStringFunction, it has no logic of its own.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History


Public Class RndvRpHs
    Inherits BaseEntity
    Implements IEntity
    Implements IStandardAuditEntity


#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

#Region " Properties "

    ''' <summary>
    ''' RP is tagged EntityKey 1 and VERSION EntityKey 2, so the pair together forms this entity's
    ''' key.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)> Public Property RP As Decimal

    <Model.EF.Attributes.EntityKey(2)> Public Property VERSION As Decimal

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
    ''' Unlike the other numeric audit fields this one is nullable, so a record may carry no
    ''' language id.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region

End Class
