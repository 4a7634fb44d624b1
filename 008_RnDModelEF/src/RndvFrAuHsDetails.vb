' Entity class for one property-level change record: the bracketed PROPERTY names what changed,
' OLD_VALUE and NEW_VALUE hold both sides as strings, and TR_SEQ and EV_SEQ tie the row to a
' sequence pair. Callers can read these fields through IExtendedAuditEntity without knowing the
' concrete type.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes

Public Class RndvFrAuHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

#Region "Entity properties"

    ''' <summary>
    ''' Five properties carry EntityKeyAttribute, with ordinals 1 to 5 in declaration order.
    ''' </summary>
    <EntityKeyAttribute(1)>
    Public Property FR() As Decimal
    <EntityKeyAttribute(2)>
    Public Property FR_VERSION() As Decimal
    <EntityKeyAttribute(3)>
    Public Property CONTEXT() As Decimal

    <EntityKeyAttribute(4)>
    Public Property AU() As Decimal
    <EntityKeyAttribute(5)>
    Public Property AUSEQ() As Decimal

    Public Property TR_SEQ() As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    Public Property [PROPERTY]() As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE() As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
