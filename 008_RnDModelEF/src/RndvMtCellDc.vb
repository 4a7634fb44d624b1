' Links a metallurgical treatment version's social cell, keyed by MT, VERSION and CELL, to one
' document identified by DC and DC_VERSION, and exposes both related entities; ToString delegates
' formatting to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvMtCellDc
  Inherits BaseEntity
  Implements IEntity
  Implements IDocumentEntity

#Region "Entity Properties"

  <Attributes.EntityKey(1)>
  Public Property MT As Decimal
  <Attributes.EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Social cell Id
  ''' </summary>
  <Attributes.EntityKey(3)>
  Public Property CELL As Decimal

  ''' <summary>
  ''' Id del documento
  ''' </summary>
  Public Property DC As Decimal Implements IDocumentEntity.DC
  Public Property DC_VERSION As Decimal Implements IDocumentEntity.DC_VERSION

  ''' <summary>
  ''' Overridable lets Entity Framework proxies lazy-load these related entities.
  ''' </summary>
  Public Overridable Property RndvDc As RndvDc
  Public Overridable Property RndvMtCell As RndvMtCell

#End Region

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
