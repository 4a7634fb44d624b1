' Stores a change record (property name, old and new string values, and TR_SEQ and EV_SEQ through
' IExtendedAuditEntity) under a four-part key. The key starts with WF_TP and WF_TP_VERSION, the
' same parts as the key of RndvWfTpAc, followed by AU and AUSEQ. The key properties are
' field-backed with no checks, and ToString defers to RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Validation
Imports Z.EntityFramework.Extensions

Public Class RndvWfTpAuHsDetails
    Inherits BaseEntity
    Implements IExtendedAuditEntity
    <EntityKey(1)>
    Public Property WF_TP As Decimal
        Get
            Return _WF_TP
        End Get
        Set(value As Decimal)
            _WF_TP = value
        End Set
    End Property
    Private _WF_TP As Decimal

    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
        Get
            Return _WF_TP_VERSION
        End Get
        Set(value As Decimal)
            _WF_TP_VERSION = value
        End Set
    End Property
    Private _WF_TP_VERSION As Decimal

    ''' <summary>
    ''' AU and AUSEQ, numbered 3 and 4, extend the two-part WF_TP key. Several records can therefore
    ''' share one WF_TP and version as long as these two differ.
    ''' </summary>
    <EntityKey(3)>
    Public Property AU As Decimal
        Get
            Return _AU
        End Get
        Set(value As Decimal)
            _AU = value
        End Set
    End Property
    Private _AU As Decimal

    <EntityKey(4)>
    Public Property AUSEQ As Decimal
        Get
            Return _AUSEQ
        End Get
        Set(value As Decimal)
            _AUSEQ = value
        End Set
    End Property
    Private _AUSEQ As Decimal

    ''' <summary>
    ''' The audit members carry no EntityKey mark. As auto-properties they default to 0 or Nothing.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because PROPERTY is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
