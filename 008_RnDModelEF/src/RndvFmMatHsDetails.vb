' Holds one property-level change row with the same RQ and UNIQUE_ID key pair as RndvFmMatHs. It
' stores the changed property name with its old and new text through IExtendedAuditEntity, plus
' TR_SEQ and EV_SEQ from IAuditEntity, and ToString delegates to RnDConnection.GetStringFunction.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvFmMatHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property UNIQUE_ID As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
