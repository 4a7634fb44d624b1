' Per-property change record keyed by REG, holding one property name with its old and new values
' as strings, plus the TR_SEQ and EV_SEQ sequence numbers that also appear on the standard audit
' record RndvRegHs.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRegHsDetails
    Inherits Model.EF.BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)> Public Property REG As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
