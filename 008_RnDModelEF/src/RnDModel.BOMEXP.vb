Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' One field-level change per row: PROPERTY names the field and OLD_VALUE/NEW_VALUE hold its text.
''' AU and AUSEQ extend the history key, so one SEQ can have several detail rows.
''' </summary>
Public Class RndvBomExplosionAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property BOM_EXP_NO As Decimal

    <EntityKey(2)>
    Public Property MOP_SEQ_NO As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal

    <EntityKey(4)>
    Public Property AU As Decimal

    <EntityKey(5)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal

    Public Property EV_SEQ As Decimal

    Public Property [PROPERTY] As String

    Public Property OLD_VALUE As String

    Public Property NEW_VALUE As String

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' History entry for an explosion step, keyed by MOP_SEQ_NO and SEQ. LOGDATE keeps its offset, and
''' LANG_ID may be null.
''' </summary>
Public Class RndvBomExplosionHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <EntityKey(1)>
    Public Property BOM_EXP_NO As Decimal

    <EntityKey(2)>
    Public Property MOP_SEQ_NO As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal

    Public Property WHO As Decimal

    Public Property WHO_DESCRIPTION As String

    Public Property WHAT As String

    Public Property WHAT_DESCRIPTION As String

    Public Property LOGDATE As DateTimeOffset

    Public Property WHY As String

    Public Property TR_SEQ As Decimal

    Public Property EV_SEQ As Decimal

    Public Property DETAILS As String

    Public Property LANG_ID As Nullable(Of Decimal)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
