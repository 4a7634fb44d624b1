' Entity class for a standard audit record keyed only on RQ, with the same IStandardAuditEntity
' members as RndvRpHs. RndvRqAc names this type as its history table, and ToString defers to
' RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History


Public Class RndvRqHs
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
    ''' RQ is the single EntityKey here, unlike RndvRpHs, which also keys on VERSION.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)> Public Property RQ As Decimal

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
    ''' Nullable, so a record may have no language id.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#End Region

End Class
