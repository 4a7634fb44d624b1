' Holds one property-level change record under the same seven-column key, SC through MENODE, in
' EntityKey order 1 to 7. TR_SEQ and EV_SEQ tie the record to a transaction and an event.
' PROPERTY, OLD_VALUE and NEW_VALUE give the changed field with its before and after values as
' text, as IExtendedAuditEntity requires.
Imports RnD.Common

Public Class RndvScMeHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Overloads Property SC As Decimal
    <Attributes.EntityKey(2)>
    Public Overloads Property PG As Decimal
    <Attributes.EntityKey(3)>
    Public Overloads Property PGNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Overloads Property PA As Decimal
    <Attributes.EntityKey(5)>
    Public Overloads Property PANODE As Decimal
    <Attributes.EntityKey(6)>
    Public Overloads Property [ME] As Decimal
    <Attributes.EntityKey(7)>
    Public Overloads Property MENODE As Decimal
    Public Overloads Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Overloads Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a reserved word in Visual Basic.
    ''' </summary>
    Public Overloads Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Overloads Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Overloads Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
