' Mirrors RndvWsIcHsDetails, adding II and IINODE as key positions 4 and 5. The two sequence
' numbers and the property, old value and new value strings are bound to the audit interfaces.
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

' RNDV_WS_II_HS_DETAILS
Public Class RndvWsIiHsDetails
  Inherits BaseEntity
  Implements IEntity, IExtendedAuditEntity

  ''' <summary>
  ''' The parameterless constructor Entity Framework uses when it materializes rows.
  ''' </summary>
  Public Sub New()

  End Sub

  ' Primary Key
  <EntityKey(1)>
  Public Property WS As Decimal


  ' Primary Key
  <EntityKey(2)>
  Public Property IC As Decimal


  ' Primary Key
  <EntityKey(3)>
  Public Property ICNODE As Decimal


  ' Primary Key
  <EntityKey(4)>
  Public Property II As Decimal


  ' Primary Key
  <EntityKey(5)>
  Public Property IINODE As Decimal

  ''' <summary>
  ''' TR_SEQ and EV_SEQ implement IAuditEntity members although only IEntity and
  ''' IExtendedAuditEntity are listed. Visual Basic allows this only because one of those listed
  ''' interfaces inherits IAuditEntity.
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ

  Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ


  ''' <summary>
  ''' Bracketed because Property is reserved in Visual Basic.
  ''' </summary>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
