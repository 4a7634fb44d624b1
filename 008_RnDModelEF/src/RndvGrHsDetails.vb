' Maps an audit detail row whose only key is GR. Through IExtendedAuditEntity it holds the
' transaction and event sequence numbers and one property name with its old and new values.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvGrHsDetails
    Inherits BaseEntity
    Implements IEntity,
               IExtendedAuditEntity

#Region "Properties"

    <EntityKey(1)>
    Public Property GR As Decimal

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
    ''' This delegates to RnDConnection.GetStringFunction, passing the entity itself.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
