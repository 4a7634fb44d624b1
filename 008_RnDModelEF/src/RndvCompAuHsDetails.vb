' Describes one per-property audit detail row for an RndvComp record: the changed property, its
' old and new value, and the transaction and event sequence it belongs to. Its four-part key is
' ordered CP, VERSION, AU, AUSEQ.
Imports RnD.Common
Imports RnD.Common.History

Public Class RndvCompAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region " EntityKey "

    <Attributes.EntityKey(1)>
    Public Property CP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property AU As Decimal

    <Attributes.EntityKey(4)>
    Public Property AUSEQ As Decimal

#End Region

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The name is bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
