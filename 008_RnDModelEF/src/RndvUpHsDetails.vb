' Holds one changed property per row for an UP and VERSION pair, with its old and new values as
' text. Each row is tagged with TR_SEQ and EV_SEQ, as in RndvUpHs.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvUpHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)> _
    Public Property UP() As Decimal
    <EntityKey(2)> _
    Public Property VERSION() As Decimal
    Public Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY]() As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return Me.GetStringFunction
    End Function
End Class
