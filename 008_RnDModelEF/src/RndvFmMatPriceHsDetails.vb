' Holds one property-level change row using the same five key properties, in the same EntityKey
' order, as RndvFmMatPriceHs. It records the changed property's name and its old and new text
' through IExtendedAuditEntity, plus TR_SEQ and EV_SEQ from IAuditEntity.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFmMatPriceHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property MAT_UNIQUE_ID As Decimal
    <EntityKey(3)>
    Public Property PC As Decimal
    <EntityKey(4)>
    Public Property LO As Decimal
    <EntityKey(5)>
    Public Property PC_TYPE_ID As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' Bracketed because Property is a Visual Basic keyword; the name must stay PROPERTY to
    ''' implement the interface member.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
