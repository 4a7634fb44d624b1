Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.History

Imports RnD.Common.Interfaces

''' <summary>
''' Field-level change row for one grid position of a cell, addressed by INDEX_X and INDEX_Y after
''' MT, VERSION, CELL. OLD_VALUE and NEW_VALUE are text whatever the field's type, so comparing
''' them numerically needs a conversion first.
''' </summary>
Public Class RndvMtCellListHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

#Region "Entity Properties"

  ''' <summary>
  ''' Identifier line containing metallurgical treatments
  ''' </summary>
  <EntityKey(1)>
  Public Property MT As Decimal


  ''' <summary>
  ''' Foreign key to rndv_mt_hs => versions history of metallurgical treatments
  ''' </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Social Cell Id
  ''' </summary>
  <EntityKey(3)>
  Public Property CELL As Decimal

  ''' <summary>
  ''' Cell X index 
  ''' </summary>
  <EntityKey(4)>
  Public Property INDEX_X As Decimal

  ''' <summary>
  ''' Cell Y Column Identifier
  ''' </summary>
  <EntityKey(5)>
  Public Property INDEX_Y As Decimal

  ''' <summary>
  ''' Transaction Sequence
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
  ''' <summary>
  ''' Event Sequence
  ''' </summary>
  Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

  ''' <summary>
  ''' Property updated
  ''' </summary>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
  ''' <summary>
  ''' Old Value
  ''' </summary>
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
  ''' <summary>
  ''' New Value
  ''' </summary>
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
