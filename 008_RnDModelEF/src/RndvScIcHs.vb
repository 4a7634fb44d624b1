' Maps a standard audit history row for the record keyed by SC, IC and ICNODE. The row records who
' acted, what was done, when and why, with optional details and language, plus the TR_SEQ and
' EV_SEQ numbers. Every IStandardAuditEntity member is a plain auto-property, and the class
' declares no navigation property, so loading a row brings no related entity with it.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvScIcHs
  Inherits BaseEntity
  Implements IEntity, IStandardAuditEntity

  <EntityKey(1)>
  Public Property SC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(2)>
  Public Property IC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(3)>
  Public Property ICNODE As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  ''' <summary>
  ''' WHO holds a number and WHO_DESCRIPTION its text; WHAT and WHAT_DESCRIPTION form the same pair
  ''' of code and text.
  ''' </summary>
  Public Property WHO As Decimal Implements IStandardAuditEntity.WHO ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION ''' <remarks><summary>Longitud máxima: 200. Mandatorio: Si</summary></remarks>
  Public Property WHAT As String Implements IStandardAuditEntity.What ''' <remarks><summary>Longitud máxima: 50. Mandatorio: Si</summary></remarks>
  Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION ''' <remarks><summary>Longitud máxima: 1000. Mandatorio: No</summary></remarks>
  ''' <summary>
  ''' DateTimeOffset keeps the offset with the logged moment, so rows written in different zones
  ''' still compare by the same instant.
  ''' </summary>
  Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LogDate ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property WHY As String Implements IStandardAuditEntity.Why ''' <remarks><summary>Longitud máxima: 60. Mandatorio: Si</summary></remarks>
  ''' <summary>
  ''' The class lists only IEntity and IStandardAuditEntity, so binding to IAuditEntity compiles
  ''' only because one of those interfaces extends it.
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property DETAILS As String Implements IStandardAuditEntity.Details ''' <remarks><summary>Longitud máxima: 1000. Mandatorio: No</summary></remarks>
  ''' <summary>
  ''' LANG_ID is the only member without a length or mandatory remark, and it is nullable, so a row
  ''' may have no language.
  ''' </summary>
  Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

#Region "Relaciones"
#End Region

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
