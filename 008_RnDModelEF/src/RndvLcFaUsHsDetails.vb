' Records one changed property for an LCFA_ID/US pair. It carries transaction and event sequence
' numbers, plus the property name with its old and new values as text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvLcFaUsHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property LCFA_ID As Decimal

    <EntityKey(2)>
    Public Property US As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    ''' <summary>
    ''' EV_SEQ is bound to the IAuditEntity member, while the other audit fields bind to
    ''' IExtendedAuditEntity.
    ''' </summary>
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
