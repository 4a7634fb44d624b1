' Per-property change row for EV history. It stores the property name and its old and new text,
' with TR_SEQ and EV_SEQ tying it to the matching IExtendedAuditEntity sequence.
Partial Public Class RndvSchEvHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IExtendedAuditEntity

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Only EV carries the key attribute here, unlike the AU detail types, which use three key
    ''' parts.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)>
    Public Property EV As Decimal
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
End Class
