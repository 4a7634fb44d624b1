' Represents one audit-history entry keyed by just three fields. It holds two audit sequence
' numbers and a single property's old and new string values.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRqLoHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    ''' <summary>
    ''' The key positions run RQ, LO_TYPE, SEQUENCE, and LO_TYPE is a Decimal, so it holds a number
    ''' rather than text.
    ''' </summary>
    <EntityKey(1)> Public Property RQ As Decimal
    <EntityKey(2)> Public Property LO_TYPE As Decimal
    <EntityKey(3)> Public Property SEQUENCE As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

    ''' <summary>
    ''' Passes the work to the shared formatter used by the other history entities.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
