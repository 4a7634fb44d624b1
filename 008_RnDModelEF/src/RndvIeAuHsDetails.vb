' Maps an audit detail row keyed by IE, VERSION, AU and AUSEQ, in that EntityKey order. Through
' IExtendedAuditEntity it holds the transaction and event sequence numbers, plus a property name
' with its old and new values as text.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvIeAuHsDetails
    Inherits BaseEntity
    Implements IEntity,
               IExtendedAuditEntity

#Region "Properties"

    <EntityKey(1)>
    Public Property IE As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property AU As Decimal

    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal _
        Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal _
        Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String _
        Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String _
        Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String _
        Implements IExtendedAuditEntity.NEW_VALUE

#End Region

#Region "Functions"

    ''' <summary>
    ''' The text form is built by RnDConnection.GetStringFunction from the whole entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
