' Maps one field-level change in audit history for the record keyed by SC, IC and ICNODE. Each row
' holds a property name with its old and new text, tied to TR_SEQ and EV_SEQ. Unlike
' RndvScIcAuHsDetails, it has no AU or AUSEQ key fields, so only three properties carry EntityKey.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvScIcHsDetails
  Inherits BaseEntity
  Implements IEntity, IExtendedAuditEntity

  <EntityKey(1)>
  Public Property SC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(2)>
  Public Property IC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(3)>
  Public Property ICNODE As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY] ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>

  ''' <summary>
  ''' Text comes from RnDConnection.GetStringFunction, the same call every entity here uses, so
  ''' changing that function changes all of them.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
