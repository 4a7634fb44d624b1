' Maps a record that links the five-part Decimal key (WS, IC, ICNODE, II, IINODE) to a DC number
' and a DC_VERSION, both exposed through IDocumentEntity. Two navigation properties reach the
' related RndvDc and RndvWsIi entities.
Imports RnD.Common.History
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums
Imports System.Linq.Expressions
Imports RnD.Common.Utils

' RNDV_WS_II_DC
Public Class RndvWsIiDc
  Inherits BaseEntity
  Implements IEntity, IDocumentEntity

  ''' <summary>
  ''' Entity Framework needs this parameterless constructor to build instances from query results.
  ''' </summary>
  Public Sub New()


  End Sub
  ' Primary Key
  <EntityKey(1)>
  Public Property WS As Decimal


  ' Primary Key
  <EntityKey(2)>
  Public Property IC As Decimal


  ' Primary Key
  <EntityKey(3)>
  Public Property ICNODE As Decimal


  ' Primary Key
  <EntityKey(4)>
  Public Property II As Decimal


  ' Primary Key
  <EntityKey(5)>
  Public Property IINODE As Decimal

  Public Property DC As Decimal Implements IDocumentEntity.DC

  Public Property DC_VERSION As Decimal Implements IDocumentEntity.DC_VERSION

  ''' <summary>
  ''' Both navigation properties are Overridable so Entity Framework can override them in proxy
  ''' classes and load them on first access.
  ''' </summary>
  Public Overridable Property RndvDc As RndvDc


  Public Overridable Property RndvWsIi As RndvWsIi


  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
