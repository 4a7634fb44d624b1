Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

''' <summary>
''' One row per changed field, with old and new values held as text whatever the field's type.
''' Only US is marked as key. TR_SEQ and EV_SEQ share their names with RndvUsHs.
''' </summary>
Public Class RndvUsHsDetails
  Inherits BaseEntity
  Implements IEntity, IExtendedAuditEntity

  ''' <summary> User ID. </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary> Transaction ID. </summary>
  Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

  ''' <summary> Consecutive ID of the activity under a specific transaction. </summary>
  Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

  ''' <summary> Property_ description. </summary>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY

  ''' <summary> Old value. </summary>
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

  ''' <summary> New value. </summary>
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
