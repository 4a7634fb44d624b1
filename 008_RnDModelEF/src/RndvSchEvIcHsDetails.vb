' Holds one changed property for an IC node inside an evaluation, keyed by EV, IC and ICNODE, with
' the old and new values kept as strings through the IExtendedAuditEntity members.
Option Strict On
Option Explicit On
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
Imports RnD.Common.History
Public Class RndvSchEvIcHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property EV As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' ToString passes the whole entity to RnDConnection.GetStringFunction, so the text form is
    ''' decided there and not in this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
