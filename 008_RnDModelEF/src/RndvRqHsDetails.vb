' Entity class for a property-level audit detail keyed on RQ alone. It stores the changed property
' name with its old and new values as text, plus TR_SEQ and EV_SEQ through IExtendedAuditEntity.
' Unlike RndvRqAuHsDetails, it has no AU or AUSEQ key parts.
Imports RnD.Common
Imports RnD.Common.History


Public Class RndvRqHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity


#Region " Methods "

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

#Region " Properties "

    <Model.EF.Attributes.EntityKey(1)> Public Property RQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region

End Class
