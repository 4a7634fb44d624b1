' Detail row type that RndvLoAl names in its HistoryDetails attribute. It holds one property name
' with its old and new values as strings, and shares TR_SEQ and EV_SEQ with RndvLoHs.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvLoHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"


    <EntityKey(1)> Public Property LO As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets escape the reserved word Property so it can be used as a member name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
