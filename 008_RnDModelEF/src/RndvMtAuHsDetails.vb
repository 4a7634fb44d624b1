Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.History

''' <summary>
''' One row per audited field change of a casing entry. PROPERTY names the field, and OLD_VALUE
''' and NEW_VALUE hold its before and after values as text. The key is MT, VERSION, AU, AUSEQ in
''' that order. TR_SEQ and EV_SEQ are outside the key.
''' </summary>
Public Class RndvMtAuHsDetails
  Inherits BaseEntity
  Implements IEntity
  Implements IExtendedAuditEntity

#Region "Entity Properties"


  ''' <summary>
  ''' Master entity table according metallurgical treatments 
  ''' </summary>
  <EntityKey(1)>
  Public Property MT As Decimal

  ''' <summary>
  ''' Foreign key to rndv_mt_hs => versions history of metallurgical treatments
  ''' </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Astucciatura
  ''' </summary>
  <EntityKey(3)>
  Public Property AU As Decimal

  ''' <summary>
  ''' Casing sequence 
  ''' </summary>
  <EntityKey(4)>
  Public Property AUSEQ As Decimal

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
