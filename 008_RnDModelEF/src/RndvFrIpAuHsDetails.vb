' Entity class for a property-level change record with the widest key among these entity classes:
' seven EntityKeyAttribute properties, ordinals 1 to 7, which add IP and SEQ to the FR and AU key
' parts. The change itself is held as PROPERTY, OLD_VALUE and NEW_VALUE strings, exposed through
' IExtendedAuditEntity.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes

Public Class RndvFrIpAuHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

#Region "Entity properties"

    <EntityKeyAttribute(1)>
    Public Property FR() As Decimal
    <EntityKeyAttribute(2)>
    Public Property FR_VERSION() As Decimal
    <EntityKeyAttribute(3)>
    Public Property IP() As Decimal
    <EntityKeyAttribute(4)>
    Public Property CONTEXT() As Decimal
    <EntityKeyAttribute(5)>
    Public Property SEQ() As Decimal
    <EntityKeyAttribute(6)>
    Public Property AU() As Decimal
    <EntityKeyAttribute(7)>
    Public Property AUSEQ() As Decimal

    ''' <summary>
    ''' TR_SEQ and EV_SEQ implement IAuditEntity members, which must be reachable through the
    ''' interfaces listed on the class.
    ''' </summary>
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
