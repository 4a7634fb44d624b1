' Holds per-property change rows keyed by PC, AU and AUSEQ. TR_SEQ, EV_SEQ, PROPERTY, OLD_VALUE
' and NEW_VALUE are mapped onto IExtendedAuditEntity, so code written against that interface can
' read these rows like any other extended audit entry.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvPcAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <Attributes.EntityKey(1)> Public Property PC As Decimal
    <Attributes.EntityKey(2)> Public Property AU As Decimal
    <Attributes.EntityKey(3)> Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.Tr_Seq
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.Ev_Seq
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[Property]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.Old_Value
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.New_Value

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, the same as in the other entities.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
