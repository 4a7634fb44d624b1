' Entity loaders for requests, samples and sample parameters, all built on one generic base. Each
' constructor first runs the base constructor and then adds unique-key, property and attribute
' filter handlers to lists that the base owns. Each loader also supplies an object name and an
' order-by clause. It returns the same DbSet selector twice: once as a delegate and once as an
' expression tree. The parameter loader always limits results to one sample, and to a parameter
' group or node when those are given. It applies these limits as decimal parameters before handing
' over to the base GetEntity.
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.[Property]
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.UniqueKey
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.Attribute
Imports RnD.BusinessLayer.EF.Unilink.EntityLoaders.Filters.Navigation
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Linq.Expressions
Imports RnD.Common


Namespace Unilink.EntityLoaders
	Class RequestEntityLoader
		Inherits EntityLoaderBase(Of RequestRecord)

		''' <summary>
		''' The handlers are added after MyBase.New, so they join whatever the base sets up; the
		''' unique-key handler gets the raw property-filter dictionary.
		''' </summary>
		Public Sub New(aObjectContext As ObjectContext, aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String))
			MyBase.New(aObjectContext, aPropertyFilters, aAttributeFilters)

			UniqueKeyFilterHandlers.Add(New RequestUniqueKeyFilter(aPropertyFilters))
			PropertyFilterHandlers.Add(New RequestPropertyFilter)
			AttributeFilterHandlers.Add(New RequestAttributeFilter)
		End Sub

		Protected Overrides ReadOnly Property ObjectName As String
			Get
				Return "Request"
			End Get
		End Property

		Protected Overrides ReadOnly Property OrderByClause As String
			Get
				' The property name comes from a lambda, so renaming RQ keeps the clause in step;
				' "entity." is the alias that the clause is written against.
				Return $"entity.{Utils.GetPropertyName(Of RequestRecord, Decimal)(Function(x) x.RQ)}"
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, DbSet(Of RequestRecord))
			Get
				Return Function(x) x.RndvRq
			End Get
		End Property

		''' <summary>
		''' The same set as the delegate above, but as an expression tree, so a query provider can
		''' translate it instead of running it in memory.
		''' </summary>
		Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expression(Of Func(Of RnDConnection, DbSet(Of RequestRecord)))
			Get
				Return Function(x) x.RndvRq
			End Get
		End Property
	End Class

	Class SampleEntityLoader
		Inherits EntityLoaderBase(Of SampleSequenceRecord)

		Public Sub New(aObjectContext As ObjectContext, aPropertyFilters As Dictionary(Of String, String), aAttributeFilters As Dictionary(Of String, String))
			MyBase.New(aObjectContext, aPropertyFilters, aAttributeFilters)

			UniqueKeyFilterHandlers.Add(New SampleUniqueKeyFilter(aPropertyFilters))
			PropertyFilterHandlers.Add(New SamplePropertyFilter)
			' The navigational handler is registered after the plain property handler, so both see
			' the property filters in that order.
			PropertyFilterHandlers.Add(New SamplePpContextNavigationalFilter)
			AttributeFilterHandlers.Add(New SampleAttributeFilter)
		End Sub

		Protected Overrides ReadOnly Property ObjectName As String
			Get
				Return "Sample"
			End Get
		End Property

		Protected Overrides ReadOnly Property OrderByClause As String
			Get
				Return $"entity.{Utils.GetPropertyName(Of SampleSequenceRecord, Decimal)(Function(x) x.SC)}"
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, DbSet(Of SampleSequenceRecord))
			Get
				Return Function(x) x.RndvSc
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expression(Of Func(Of RnDConnection, DbSet(Of SampleSequenceRecord)))
			Get
				Return Function(x) x.RndvSc
			End Get
		End Property
	End Class

	Class ParameterEntityLoader
		Inherits EntityLoaderBase(Of RndvScPa)

		Private ReadOnly _mSampleId As Decimal
		Private ReadOnly _mParameterGroupId As Decimal?
		Private ReadOnly _mParameterGroupNode As Decimal?

		''' <summary>
		''' Attribute filters are passed as Nothing, and no attribute handler is registered, so
		''' parameters can only be filtered by unique key, property and index.
		''' </summary>
		Public Sub New(aObjectContext As ObjectContext, aPropertyFilters As Dictionary(Of String, String), aSampleId As Decimal, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?)
			MyBase.New(aObjectContext, aPropertyFilters, Nothing)

			_mSampleId = aSampleId
			_mParameterGroupId = aParameterGroupId
			_mParameterGroupNode = aParameterGroupNode

			' Uses the base's PropertyFilters rather than the constructor argument.
			UniqueKeyFilterHandlers.Add(New ParameterUniqueKeyFilter(PropertyFilters))
			PropertyFilterHandlers.Add(New ParameterPropertyFilter)
			PropertyFilterHandlers.Add(New IndexFilter(Of RndvScPa))
			'NOTE: no filter for LANGLEN_AN
			'NOTE: no filter for PARATYPE
		End Sub

		Friend Overrides Function GetEntity() As RndvScPa
			' The sample limit always applies, while the group and node limits apply only when
			' given; leaving both out returns parameters from every group of the sample. These run
			' before MyBase.GetEntity so they are part of the query it builds.
			HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, Decimal)(Function(x) x.SC), _mSampleId)
			If _mParameterGroupId IsNot Nothing Then HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, Decimal)(Function(x) x.PG), _mParameterGroupId)
			If _mParameterGroupNode IsNot Nothing Then HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, Decimal)(Function(x) x.PGNODE), _mParameterGroupNode)
			Return MyBase.GetEntity()
		End Function

		Protected Overrides ReadOnly Property ObjectName As String
			Get
				Return "Parameter"
			End Get
		End Property

		Protected Overrides ReadOnly Property OrderByClause As String
			Get
				' Parameters are ordered by node number through the localized property name,
				' unlike the request and sample loaders, which use the plain name.
				Return $"entity.{Utils.GetLocalizedPropertyName(Of RndvScPa, Decimal)(Function(x) x.PANODE)}"
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntitySelectorFunc As Func(Of RnDConnection, DbSet(Of RndvScPa))
			Get
				Return Function(x) x.RndvScPa
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expression(Of Func(Of RnDConnection, DbSet(Of RndvScPa)))
			Get
				Return Function(x) x.RndvScPa
			End Get
		End Property
	End Class
End Namespace
