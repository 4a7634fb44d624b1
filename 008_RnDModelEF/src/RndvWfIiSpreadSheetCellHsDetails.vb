' Uses the same change-record shape (property name, old and new string values, and TR_SEQ and
' EV_SEQ through IExtendedAuditEntity) with a nine-part key. The key is the five values used by
' RndvWfIiHsDetails followed by SS_ID, WS_ID, ROW_ID and ID. EntityKey numbers run from 1 to 9,
' and the four extra parts take 6 to 9 after the shared prefix. All members are plain storage;
' only ToString calls out, to RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports Z.EntityFramework.Extensions

Public Class RndvWfIiSpreadSheetCellHsDetails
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
    ''' Numbering continues at 6 after the five parts shared with RndvWfIiHsDetails. Inserting a key
    ''' part earlier would shift every number from here on.
    ''' </summary>
    <EntityKey(6)>
    Public Property SS_ID As Decimal
        Get
            Return _SS_ID
        End Get
        Set(value As Decimal)
            _SS_ID = value
        End Set
    End Property
    Private _SS_ID As Decimal

    <EntityKey(7)>
    Public Property WS_ID As Decimal
        Get
            Return _WS_ID
        End Get
        Set(value As Decimal)
            _WS_ID = value
        End Set
    End Property
    Private _WS_ID As Decimal

    <EntityKey(8)>
    Public Property ROW_ID As Decimal
        Get
            Return _ROW_ID
        End Get
        Set(value As Decimal)
            _ROW_ID = value
        End Set
    End Property
    Private _ROW_ID As Decimal

    ''' <summary>
    ''' ID is the ninth and last key part. Every part is a Decimal that stays 0 until assigned.
    ''' </summary>
    <EntityKey(9)>
    Public Property ID As Decimal
        Get
            Return _ID
        End Get
        Set(value As Decimal)
            _ID = value
        End Set
    End Property
    Private _ID As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' PROPERTY is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    ''' <summary>
    ''' The string form comes entirely from RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
