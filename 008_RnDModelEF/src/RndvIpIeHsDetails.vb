''' <summary>
''' Holds one field-level change, with PROPERTY, OLD_VALUE and NEW_VALUE as strings, exposed through
''' IExtendedAuditEntity. Its four key positions match RndvIpIeDc's key properties and the first
''' four positions of RndvIpIeAuHsDetails.
''' </summary>
Public Class RndvIpIeHsDetails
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
    ''' TR_SEQ and EV_SEQ carry no EntityKey attribute here, as in every audit class of this group.
    ''' </summary>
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
