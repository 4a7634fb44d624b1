' Carries the same audit detail fields as the other detail rows, but under a six-part composite
' key whose order is fixed by EntityKey positions 1 through 6. The sequence numbers come from
' IAuditEntity, and the property name and text values come from IExtendedAuditEntity. ToString
' defers to RnDConnection.GetStringFunction.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Spatial
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPltIpAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    Public Sub New()
    End Sub

    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property IP As Decimal

    <EntityKey(4)>
    Public Property SEQ As Decimal

    <EntityKey(5)>
    Public Property AU As Decimal

    <EntityKey(6)>
    Public Property AUSEQ As Decimal

    ''' <summary>
    ''' This is mapped to IAuditEntity rather than IExtendedAuditEntity, so renaming or retyping the
    ''' member there breaks this mapping.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
