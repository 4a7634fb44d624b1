' Describes one row of attribute-level change history: EntityKey attributes numbered 1 to 4 mark
' EN, IC, ICNODE and IINODE as the key, while the IExtendedAuditEntity members hold TR_SEQ,
' EV_SEQ, the changed PROPERTY name and its OLD_VALUE and NEW_VALUE as strings.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvEnIiHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ' Constructor

    Public Sub New()

    End Sub

    ' Properties

    <EntityKey(1)>
    Public Property EN As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    <EntityKey(4)>
    Public Property IINODE As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ' Methods

    Public Overrides Function ToString() As String
        ' Formatting is delegated to RnDConnection.GetStringFunction, which receives this
        ' instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
