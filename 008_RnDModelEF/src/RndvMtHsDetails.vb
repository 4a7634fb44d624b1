' Holds one audit detail row for an entity keyed by MT and VERSION. It records the name of the
' changed property with its old and new values, tagged by the TR_SEQ and EV_SEQ sequence pair.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvMtHsDetails : Inherits BaseEntity : Implements IEntity
    Implements IExtendedAuditEntity
    <EntityKey(1)>
    Public Property MT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    ''' <summary>
    ''' TR_SEQ and EV_SEQ implement IAuditEntity members although only IExtendedAuditEntity is
    ''' listed, so IExtendedAuditEntity must inherit IAuditEntity.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[Property]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


#Region "Virtual Properies and Methods redefined form virtual DTO"
#End Region

#Region ".ctor"
#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
