Imports System.Data.Entity
Imports System.Data.Entity.Core
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders

  ''' <summary>
  ''' You can either do it this way or have multiple overloaded constructors based on key and other properties.
  ''' There is no distinction between dtype and db column name. This may be something to add later. But with all the layers 
  ''' inbetween properties of the EF Entities and the Request OData Entities, that is becomming obsolete some how...
  ''' </summary>
  Friend Class InfoCardOfSampleEntityLoader
    Inherits EntityWithSpecificParentLoaderBase(Of RndvScIc)

    Private ReadOnly _mSampleId As Decimal

    Public Sub New(aObjectContext As Objects.ObjectContext,
                   aPropertyFilters As Dictionary(Of String, String),
                   aSampleId As Decimal)
      ' No attribute filters are passed, so attribute filtering never runs for this loader.
      MyBase.New(aObjectContext, aPropertyFilters, Nothing)
      _mSampleId = aSampleId
      ' Gets the same property filters; if it reports itself available, those filters are not
      ' processed one by one.
      UniqueKeyFilterHandlers.Add(New Filters.UniqueKey.InfoCardOfSampleUniqueKeyFilter(aPropertyFilters))
      ' Handlers are tried in order: the base IndexFilter, then this one, then the next.
      PropertyFilterHandlers.Add(New Filters.Property.InfoCardOfSamplePropertyFilter)
      PropertyFilterHandlers.Add(New Filters.Property.IndexFilter(Of RndvScIc))
    End Sub

    Protected Overrides ReadOnly Property ObjectName As String
      Get
        Return "InfoCard"
      End Get
    End Property
    Protected Overrides ReadOnly Property OrderByClause As String
      Get
        ' Ascending by ICNODE, so when several cards match, the one with the lowest ICNODE is
        ' returned: of 3 and 1, the card with 1.
        Return $"entity.{GetLocalizedPropertyName(Of RndvScIc, Decimal)(Function(x) x.ICNODE)}"
      End Get
    End Property

    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, DbSet(Of RndvScIc))
      Get
        Return Function(x) x.RndvScIc
      End Get
    End Property
    Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expressions.Expression(Of Func(Of RnDConnection, DbSet(Of RndvScIc)))
      Get
        ' The base reads this expression form to get the entity set name for the FROM clause.
        Return Function(x) x.RndvScIc
      End Get
    End Property

    Protected Overrides ReadOnly Property ParentsId As Decimal
      Get
        Return _mSampleId
      End Get
    End Property

    Protected Overrides ReadOnly Property ParentsIdPropertyName As String
      Get
        ' Paired with ParentsId, so the sample id is matched against SC.
        Return GetLocalizedPropertyName(Of RndvScIc, Decimal)(Function(x) x.SC)
      End Get
    End Property
  End Class
End Namespace
