' Entity class for a property-level change record keyed only by FR, FR_VERSION and CONTEXT,
' without the AU and AUSEQ key parts that RndvFrAuHsDetails adds. PROPERTY, OLD_VALUE and
' NEW_VALUE record the change as strings and are exposed through IExtendedAuditEntity.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes

Public Class RndvFrHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, RnD.Common.History.IExtendedAuditEntity

#Region "Entity properties"

    <EntityKeyAttribute(1)>
    Public Property FR() As Decimal
    <EntityKeyAttribute(2)>
    Public Property FR_VERSION() As Decimal
    <EntityKeyAttribute(3)>
    Public Property CONTEXT() As Decimal

    Public Property TR_SEQ() As Decimal Implements Common.History.IAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements Common.History.IAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY]() As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE() As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE() As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
