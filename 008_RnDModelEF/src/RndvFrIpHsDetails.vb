' Maps an audit detail row keyed by five decimal columns: FR, FR_VERSION, CONTEXT, IP and SEQ, in
' the order their EntityKey attributes give. Through IExtendedAuditEntity it holds the transaction
' and event sequence numbers, plus a property name with its old and new values as text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFrIpHsDetails
    Inherits BaseEntity
    Implements IEntity,
               IExtendedAuditEntity

#Region "Properties"

    <EntityKey(1)>
    Public Property FR As Decimal

    <EntityKey(2)>
    Public Property FR_VERSION As Decimal

    <EntityKey(3)>
    Public Property CONTEXT As Decimal

    <EntityKey(4)>
    Public Property IP As Decimal

    <EntityKey(5)>
    Public Property SEQ As Decimal

    Public Property TR_SEQ As Decimal _
        Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal _
        Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String _
        Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String _
        Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String _
        Implements IExtendedAuditEntity.NEW_VALUE

#End Region

#Region "Functions"

    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, which is given the whole entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
