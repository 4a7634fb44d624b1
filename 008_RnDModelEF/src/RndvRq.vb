' Defines three audit-history detail entities, each keyed by request identifiers. Each also
' carries the change fields that IExtendedAuditEntity requires: transaction and event sequence
' numbers, the name of the changed property, and its old and new text values. The three classes
' differ only in their keys, which the EntityKey numbers put in order. None of the audit fields is
' part of any key. Each class's ToString hands the object to the same shared connection helper.
Imports RnD.Common.Modularity
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Partial Public Class RndvRqPpHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property PP As Decimal

    <EntityKey(3)>
    Public Property CONTEXT As Decimal

    ''' <summary>
    ''' The five context keys are strings while the other key parts are Decimal, so building or
    ''' comparing a full key involves both types.
    ''' </summary>
    <EntityKey(4)>
    Public Property CONTEXT_KEY1 As String

    <EntityKey(5)>
    Public Property CONTEXT_KEY2 As String

    <EntityKey(6)>
    Public Property CONTEXT_KEY3 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY4 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY5 As String

    ''' <summary>
    ''' SEQ is the last of nine key parts. It is separate from TR_SEQ and EV_SEQ below, which come
    ''' from the audit interface and are not keys.
    ''' </summary>
    <EntityKey(9)>
    Public Property SEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class


Partial Public Class RndvRqRqHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property RQ_CHILD As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

Partial Public Class RndvRqScHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RQ As Decimal
    ''' <summary>
    ''' SC holds the second key position that RQ_CHILD holds in the previous class.
    ''' </summary>
    <EntityKey(2)>
    Public Property SC As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
