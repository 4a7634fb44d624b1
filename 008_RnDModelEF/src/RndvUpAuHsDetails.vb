' Holds one property-level change, as a property name with old and new text values, for a record
' keyed by UP, VERSION, AU and AUSEQ, exposed through IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvUpAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property UP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    ''' <summary>
    ''' With AUSEQ as the fourth key part, rows can share UP, VERSION and AU and still have
    ''' different keys.
    ''' </summary>
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
