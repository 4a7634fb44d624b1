' Holds one changed property per row, with old and new values as text, for a record keyed by US,
' AU and AUSEQ. Each row is tagged with TR_SEQ and EV_SEQ, like RndvUpHsDetails.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvUsAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)> _
    Public Property US() As Decimal
    <EntityKey(2)> _
    Public Property AU() As Decimal
    <EntityKey(3)> _
    Public Property AUSEQ() As Decimal
    Public Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Bracketed since Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY]() As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return Me.GetStringFunction
    End Function

End Class
