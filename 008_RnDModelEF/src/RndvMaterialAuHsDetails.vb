' Entity row recording one property change for a material AU entry, keyed by MA, AU and AUSEQ. It
' also holds transaction and event sequence numbers and the property's old and new string values.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvMaterialAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property MA As Decimal

    <Attributes.EntityKey(2)>
    Public Property AU As Decimal

    <Attributes.EntityKey(3)>
    Public Property AUSEQ As Decimal

    ''' <summary>
    ''' These audit members satisfy IExtendedAuditEntity and sit outside the three-part key.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
