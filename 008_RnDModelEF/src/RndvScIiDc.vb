' Links one record, keyed by the same five parts, to one version of a document named by DC and
' DC_VERSION. It carries navigation properties to both the document and the record.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvScIiDc
   Inherits BaseEntity
   Implements IEntity, IDocumentEntity


   <EntityKey(1)> Public Property SC As Decimal
   <EntityKey(2)> Public Property IC As Decimal
   <EntityKey(3)> Public Property ICNODE As Decimal
   <EntityKey(4)> Public Property II As Decimal
   <EntityKey(5)> Public Property IINODE As Decimal
   ''' <summary>
   ''' DC and DC_VERSION are not key parts, so each keyed record holds one document link.
   ''' </summary>
   Public Property DC As Decimal Implements IDocumentEntity.DC
   Public Property DC_VERSION As Decimal Implements IDocumentEntity.DC_VERSION

   Public Overridable Property RndvDc As RndvDc

   Public Overridable Property RndvScIi As RndvScIi

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
