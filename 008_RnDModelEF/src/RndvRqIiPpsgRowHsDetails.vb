' Holds the same audit-history shape but is keyed by five fields. Each instance records one
' changed property with its before and after values as strings.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvRqIiPpsgRowHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    ''' <summary>
    ''' The key runs from position 1 to 5 with no LY_SEQ, so entries here are told apart by one
    ''' field fewer.
    ''' </summary>
    <EntityKey(1)> Public Property RQ As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property IINODE As Decimal
    <EntityKey(5)> Public Property PR_SEQ As Decimal
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are required because Property is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
