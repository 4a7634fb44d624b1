' Maps one changed-property row for a PR version, holding the property name and its old and new
' values as strings, tied to an event through TR_SEQ and EV_SEQ.
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPrHsDetails
    Inherits BaseEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property PR As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets let the keyword Property serve as a name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
