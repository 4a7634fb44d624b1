' Entity class for one property-level audit detail, keyed on RQ, AU and AUSEQ. It records which
' property changed, with its old and new values as text, plus TR_SEQ and EV_SEQ through
' IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.History


Public Class RndvRqAuHsDetails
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

    <Model.EF.Attributes.EntityKey(2)> Public Property AU As Decimal

    <Model.EF.Attributes.EntityKey(3)> Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' The brackets escape PROPERTY, which is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region

End Class
