' Has the same IExtendedAuditEntity members as the PC and AU variant, but PC is its only EntityKey
' member. TR_SEQ, EV_SEQ, PROPERTY and the two values are plain mapped columns. ToString is
' delegated to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvPcHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <Attributes.EntityKey(1)> Public Property PC As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.Tr_Seq
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.Ev_Seq
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[Property]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.Old_Value
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.New_Value

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
