''' <summary>
''' Holds one field-level change for an audited record keyed by IP and VERSION. It stores the
''' changed PROPERTY name with its OLD_VALUE and NEW_VALUE as strings, all exposed through
''' IExtendedAuditEntity for shared history code.
''' </summary>
Public Class RndvIpHsDetails
    Inherits BaseEntity
    Implements Common.IEntity
    Implements Common.History.IExtendedAuditEntity

    Public Sub New()
    End Sub


    <Attributes.EntityKey(1)>
    Public Property IP As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' Property is a Visual Basic keyword, so the brackets are needed; they do not become part of
    ''' the member name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#Region "Navigation Properties"

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
