' Stores a change record (property name, old and new string values, and TR_SEQ and EV_SEQ through
' IExtendedAuditEntity) under only two Decimal key parts, WF and SC. EntityKey numbers these 1 and
' 2. There are no navigation properties and no logic apart from ToString.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Validation
Imports Z.EntityFramework.Extensions

Public Class RndvWfScHsDetails
    Inherits BaseEntity
    Implements IExtendedAuditEntity
    <EntityKey(1)>
    Public Property WF As Decimal
        Get
            Return _WF
        End Get
        Set(value As Decimal)
            _WF = value
        End Set
    End Property
    Private _WF As Decimal

    <EntityKey(2)>
    Public Property SC As Decimal
        Get
            Return _SC
        End Get
        Set(value As Decimal)
            _SC = value
        End Set
    End Property
    Private _SC As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because PROPERTY is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    ''' <summary>
    ''' Delegates to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
