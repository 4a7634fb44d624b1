' Holds one audit detail row for the entity keyed by MT, VERSION and CP. It records which property
' changed, with its old and new values, under the TR_SEQ and EV_SEQ pair. RndvMtMr names this type
' as its history details.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvMtMrHsDetails : Inherits BaseEntity : Implements IEntity
    Implements IExtendedAuditEntity
    <EntityKey(1)>
    Public Property MT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[Property]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    <EntityKey(8)>
    Public Property CP As Decimal

#Region "Virtual Properies and Methods redefined form virtual DTO"
#End Region

#Region ".ctor"
#End Region
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
