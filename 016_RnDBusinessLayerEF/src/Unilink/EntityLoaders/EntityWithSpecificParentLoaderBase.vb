' Restricts loading to entities of one parent by adding a parent id equality condition before the
' base filtering runs. It also registers an index property filter for every derived loader.
Imports System.Data.Entity.Core
Imports RnD.Common

Namespace Unilink.EntityLoaders

  ''' <summary>
  ''' This class is an extension of the base class with filtering capabilities for properties and/or attributes.
  ''' </summary>
  Friend MustInherit Class EntityWithSpecificParentLoaderBase(Of T As {Class, IEntity})
    Inherits EntityLoaderBase(Of T)

    Public Sub New(aObjectContext As Objects.ObjectContext,
                   aPropertyFilters As Dictionary(Of String, String),
                   aAttributeFilters As Dictionary(Of String, String))
      MyBase.New(aObjectContext, aPropertyFilters, aAttributeFilters)
      PropertyFilterHandlers.Add(New Filters.Property.IndexFilter(Of T))
    End Sub

    Protected MustOverride ReadOnly Property ParentsId As Decimal
    Protected MustOverride ReadOnly Property ParentsIdPropertyName As String

    Friend Overrides Function GetEntity() As T
      ' The parent condition is added ahead of any filter, so it is always part of the WHERE
      ' clause.
      HandleDecimalParameter(ParentsIdPropertyName, ParentsId)
      Return MyBase.GetEntity
    End Function

  End Class
End Namespace
