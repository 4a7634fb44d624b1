' Holds one audit detail row: a two-part key, transaction and event sequence numbers, and a
' property name with its old and new values as text. ToString passes the whole instance to
' RnDConnection.GetStringFunction.
Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Spatial
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPltHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    Public Sub New()
    End Sub

    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

    ''' <summary>
    ''' The name is bracketed because Property is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
