' Stores one changed property per row for an II node, identified by the four-part key EV, IC,
' ICNODE and IINODE. This goes one level deeper than RndvSchEvIcHsDetails, whose key stops at
' ICNODE.
Option Strict On
Option Explicit On
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
''' <summary>
''' This is the history table for IIs inside an evaluation based on the IC.
''' </summary>
Public Class RndvSchEvIiHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property EV As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property IINODE As Decimal
    ''' <summary>
    ''' TR_SEQ and EV_SEQ carry the audit sequence numbers but are not key parts. OLD_VALUE and
    ''' NEW_VALUE are strings, so values of any type are recorded as text.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
