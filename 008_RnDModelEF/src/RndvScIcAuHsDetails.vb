' Holds one detail row of audit history keyed by SC, IC, ICNODE, AU and AUSEQ. Each row carries a
' single property name with its old and new text values, plus the TR_SEQ and EV_SEQ numbers. It
' inherits BaseEntity, fills the members of IEntity and IExtendedAuditEntity, and leaves its text
' form to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvScIcAuHsDetails
  Inherits BaseEntity
  Implements IEntity, IExtendedAuditEntity

  <EntityKey(1)>
  Public Property SC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(2)>
  Public Property IC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(3)>
  Public Property ICNODE As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  ''' <summary>
  ''' AU and AUSEQ extend the three key fields also used by RndvScIcAc to a five-part key, marked 4
  ''' and 5 by EntityKey.
  ''' </summary>
  <EntityKey(4)>
  Public Property AU As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(5)>
  Public Property AUSEQ As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY] ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>
  Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>
  Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE ''' <remarks><summary>Longitud máxima: 500. Mandatorio: No</summary></remarks>

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
