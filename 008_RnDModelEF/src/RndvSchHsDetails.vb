' Stores one changed property per row for an SCH, with its old and new values as text. Each row
' also carries the TR_SEQ and EV_SEQ numbers that RndvSchHs holds for the same SCH.
Option Strict On
Option Explicit On
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
Public Class RndvSchHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity
    ''' <summary>
    ''' SCH is the only property marked as a key part; the sequence numbers and PROPERTY are not.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SCH As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
