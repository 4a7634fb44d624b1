' Defines two history entities for BOM explosion records. RndvBomExplosionHs stores one audit
' event per row, keyed by BOM_EXP_NO, MOP_SEQ_NO and SEQ, with who, what, when and why fields.
' RndvBomExplosionAuHsDetails stores single property changes as old and new string values, and it
' extends that key with AU and AUSEQ as parts 4 and 5. Both carry TR_SEQ and EV_SEQ, so detail
' rows can be matched to an event row, and both defer ToString to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvBomExplosionAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property BOM_EXP_NO As Decimal

    <EntityKey(2)>
    Public Property MOP_SEQ_NO As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' AU and AUSEQ extend the three-part key, so changes recorded for one explosion line still get
    ''' a distinct key for each AU and AUSEQ pair.
    ''' </summary>
    <EntityKey(4)>
    Public Property AU As Decimal

    <EntityKey(5)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Public Class RndvBomExplosionHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <EntityKey(1)>
    Public Property BOM_EXP_NO As Decimal

    <EntityKey(2)>
    Public Property MOP_SEQ_NO As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the offset along with the time of the event.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

    Public Property LANG_ID As Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
