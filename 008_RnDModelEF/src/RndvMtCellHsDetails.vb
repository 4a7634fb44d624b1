Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.History

''' <summary>
''' Field-level change row for a cell, one row per edited field. PROPERTY holds the field name,
''' and the before and after values are stored as strings. The key is MT, VERSION, CELL only.
''' TR_SEQ and EV_SEQ place the change within a transaction and an event.
''' </summary>
Public Class RndvMtCellHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

#Region "Entity Properties"


  ''' <summary>
  ''' Metallurgical treatment
  ''' </summary>
  <EntityKey(1)>
  Public Property MT As Decimal

  ''' <summary>
  ''' Versions History of metallurgical treatments
  ''' </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Social Cell
  ''' </summary>
  <EntityKey(3)>
  Public Property CELL As Decimal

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
