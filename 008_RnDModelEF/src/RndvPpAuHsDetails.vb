' Holds one detail row of a change record, with property name, old value and new value, for a PP
' record. The key has ten parts: PP, VERSION, CONTEXT, the five context keys, AU and AUSEQ.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPpAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region "Properties"
    <EntityKey(1)>
    Public Property PP As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    ''' <summary>
    ''' Unlike RndvPpAc and RndvPpHs, the context number and keys here are part of the key, so rows
    ''' that differ only in context are distinct.
    ''' </summary>
    <EntityKey(3)>
    Public Property CONTEXT As Decimal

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
    ''' AU and AUSEQ complete the key, so one context can hold several AU entries, each with its own
    ''' sequence.
    ''' </summary>
    <EntityKey(9)>
    Public Property AU As Decimal

    <EntityKey(10)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
