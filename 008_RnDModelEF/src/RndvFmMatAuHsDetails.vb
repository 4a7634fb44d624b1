' Holds one property-level change row identified by four EntityKey properties, RQ, MAT, AU and
' AU_SEQ, numbered 1 to 4. It exposes the changed property's name with its old and new text
' through IExtendedAuditEntity, and TR_SEQ and EV_SEQ through IAuditEntity.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvFmMatAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property MAT As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AU_SEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets are required because Property is a Visual Basic keyword; the member keeps that
    ''' exact name to match the interface.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
