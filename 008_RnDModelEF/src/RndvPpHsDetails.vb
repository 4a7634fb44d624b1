' Holds one field-level change record for a PP version: the composite key PP and VERSION, an
' optional context with five context keys, the transaction and event sequence numbers, and the
' changed property name with its old and new values as strings. Its text form comes from
' RnDConnection.GetStringFunction.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Constants

Public Class RndvPpHsDetails
    Inherits BaseEntity
    Implements Common.History.IExtendedAuditEntity


    <EntityKey(1)>
    Public Property PP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property CONTEXT As Nullable(Of Decimal)
    Public Property CONTEXT_KEY1 As String
    Public Property CONTEXT_KEY2 As String
    Public Property CONTEXT_KEY3 As String
    Public Property CONTEXT_KEY4 As String
    Public Property CONTEXT_KEY5 As String
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' The name is bracketed because Property is a Visual Basic keyword; the value names the
    ''' changed member as plain text.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
