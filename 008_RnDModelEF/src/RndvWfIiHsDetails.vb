' Pairs the row keyed by WF, IC, ICNODE, II and IINODE with a property name, old and new string
' values, and the TR_SEQ and EV_SEQ numbers, all exposed through IExtendedAuditEntity. The five
' keys carry EntityKey numbers 1 to 5, in the same order as in RndvWfIiDc. The class only stores
' values; its sole call out is in ToString.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Validation
Imports Z.EntityFramework.Extensions

Public Class RndvWfIiHsDetails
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
    Public Property IC As Decimal
        Get
            Return _IC
        End Get
        Set(value As Decimal)
            _IC = value
        End Set
    End Property
    Private _IC As Decimal

    <EntityKey(3)>
    Public Property ICNODE As Decimal
        Get
            Return _ICNODE
        End Get
        Set(value As Decimal)
            _ICNODE = value
        End Set
    End Property
    Private _ICNODE As Decimal

    <EntityKey(4)>
    Public Property II As Decimal
        Get
            Return _II
        End Get
        Set(value As Decimal)
            _II = value
        End Set
    End Property
    Private _II As Decimal

    <EntityKey(5)>
    Public Property IINODE As Decimal
        Get
            Return _IINODE
        End Get
        Set(value As Decimal)
            _IINODE = value
        End Set
    End Property
    Private _IINODE As Decimal

    ''' <summary>
    ''' None of the IExtendedAuditEntity members is marked with EntityKey. They are plain
    ''' auto-properties that default to 0 or Nothing until set.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' PROPERTY is bracketed because it is a Visual Basic keyword. OLD_VALUE and NEW_VALUE are
    ''' strings, so any typed value must be turned into text before it is stored here.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    ''' <summary>
    ''' Formatting is handed to RnDConnection.GetStringFunction with this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
