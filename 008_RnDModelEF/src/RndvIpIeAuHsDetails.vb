''' <summary>
''' Holds one field-level change in the same shape as the other detail classes, but identified by
''' six EntityKey positions: IP, VERSION, IE, SEQ, AU and AUSEQ. The changed PROPERTY, OLD_VALUE and
''' NEW_VALUE strings and the TR_SEQ and EV_SEQ values are exposed through IExtendedAuditEntity.
''' </summary>
Public Class RndvIpIeAuHsDetails
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

    Public Sub New()
    End Sub


    <Attributes.EntityKey(1)>
    Public Property IP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <Attributes.EntityKey(3)>
    Public Property IE As Decimal

    <Attributes.EntityKey(4)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' Positions 5 and 6 follow the same four leading key properties that RndvIpIeHsDetails and
    ''' RndvIpIeDc use.
    ''' </summary>
    <Attributes.EntityKey(5)>
    Public Property AU As Decimal

    <Attributes.EntityKey(6)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#Region "Navigation Properties"

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
