' Maps one field-level change for the record keyed by SCHT and VERSION. Each row carries a
' property name with its old and new text, plus the TR_SEQ and EV_SEQ numbers. It keys on the same
' two fields as RndvSchtHs and formats itself through RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvSchtHsDetails
  Inherits BaseEntity
  Implements IEntity, IExtendedAuditEntity

  <EntityKey(1)>
  Public Property SCHT As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(2)>
  Public Property VERSION As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  ''' <summary>
  ''' TR_SEQ and EV_SEQ are not key fields here, so the two EntityKey properties alone mark the key.
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY] ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
