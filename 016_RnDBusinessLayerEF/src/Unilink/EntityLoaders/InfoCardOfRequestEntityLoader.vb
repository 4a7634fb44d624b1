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
  Friend Class InfoCardOfRequestEntityLoader
    Inherits EntityWithSpecificParentLoaderBase(Of RndvRqIc)

    Private ReadOnly _mRequestId As Decimal

    Public Sub New(aObjectContext As Objects.ObjectContext,
                   aPropertyFilters As Dictionary(Of String, String),
                   mRequestId As Decimal)
      ' No attribute filters are passed, so attribute filtering never runs for this loader.
      MyBase.New(aObjectContext, aPropertyFilters, Nothing)
      _mRequestId = mRequestId
      ' Gets the same property filters; if it reports itself available, those filters are not
      ' processed one by one.
      UniqueKeyFilterHandlers.Add(New Filters.UniqueKey.InfoCardOfRequestUniqueKeyFilter(aPropertyFilters))
      ' Handlers are tried in order: the base IndexFilter, then this one, then the next.
      PropertyFilterHandlers.Add(New Filters.Property.InfoCardOfRequestPropertyFilter)
      PropertyFilterHandlers.Add(New Filters.Property.IndexFilter(Of RndvRqIc))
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
        Return $"entity.{GetLocalizedPropertyName(Of RndvRqIc, Decimal)(Function(x) x.ICNODE)}"
      End Get
    End Property

    Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, DbSet(Of RndvRqIc))
      Get
        Return Function(x) x.RndvRqIc
      End Get
    End Property
    Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expressions.Expression(Of Func(Of RnDConnection, DbSet(Of RndvRqIc)))
      Get
        ' The base reads this expression form to get the entity set name for the FROM clause.
        Return Function(x) x.RndvRqIc
      End Get
    End Property

    Protected Overrides ReadOnly Property ParentsId As Decimal
      Get
        Return _mRequestId
      End Get
    End Property

    Protected Overrides ReadOnly Property ParentsIdPropertyName As String
      Get
        ' Paired with ParentsId, so the request id is matched against RQ.
        Return GetLocalizedPropertyName(Of RndvRqIc, Decimal)(Function(x) x.RQ)
      End Get
    End Property
  End Class
End Namespace
