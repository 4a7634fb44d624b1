' Keyed by nine Decimal properties, numbered 1 to 9 in their EntityKey attributes: WS, ROWNR, SC,
' PG, PGNODE, PA, PANODE, ME and MENODE. It also holds the two sequence numbers and the property,
' old value and new value strings that the audit interfaces expose.
Imports RnD.Common.History
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums
Imports System.Linq.Expressions
Imports RnD.Common.Utils

' RNDV_WS_SC_ME_HS_DETAILS
Public Class RndvWsScMeHsDetails
  Inherits BaseEntity
  Implements IEntity, IExtendedAuditEntity

  ''' <summary>
  ''' Entity Framework needs this parameterless constructor to create instances from query results.
  ''' </summary>
  Public Sub New()

  End Sub

  ' Primary Key
  <EntityKey(1)>
  Public Property WS As Decimal


  ' Primary Key
  <EntityKey(2)>
  Public Property ROWNR As Decimal


  ' Primary Key
  <EntityKey(3)>
  Public Property SC As Decimal


  ' Primary Key
  <EntityKey(4)>
  Public Property PG As Decimal


  ' Primary Key
  <EntityKey(5)>
  Public Property PGNODE As Decimal


  ' Primary Key
  <EntityKey(6)>
  Public Property PA As Decimal


  ' Primary Key
  <EntityKey(7)>
  Public Property PANODE As Decimal


  ' Primary Key
  <EntityKey(8)>
  Public Property [ME] As Decimal


  ' Primary Key
  <EntityKey(9)>
  Public Property MENODE As Decimal

  Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

  Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ

  ''' <summary>
  ''' Like [ME] in the key, the brackets are needed because the name is a Visual Basic keyword.
  ''' </summary>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

  ''' <summary>
  ''' Formatting is left to RnDConnection.GetStringFunction, which receives this instance.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
