' Describes one audit-history entry as a data entity. Its numbered key properties locate the
' audited record, and its audit members hold two sequence numbers plus one property name with old
' and new text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRqIiPpsgCellHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    ''' <summary>
    ''' The EntityKey numbers 1 through 6 set each field's position in the composite key.
    ''' </summary>
    <EntityKey(1)> Public Property RQ As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property IINODE As Decimal
    <EntityKey(5)> Public Property PR_SEQ As Decimal
    <EntityKey(6)> Public Property LY_SEQ As Decimal
    ''' <summary>
    ''' Declared against IAuditEntity, which the class can only reach through one of the interfaces
    ''' it lists.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
