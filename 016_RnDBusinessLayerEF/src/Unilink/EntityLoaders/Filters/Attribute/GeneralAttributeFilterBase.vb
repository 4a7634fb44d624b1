' Filters a main entity by its attributes by appending an Entity SQL EXISTS condition to the
' loader. The condition joins a link entity to the attribute entity RndvAu on both id and version,
' ties the link row to the current main entity, and matches the attribute's short description and
' the link's value. The base class resolves the RndvAu names. Two subclasses supply the link
' entity and its columns: requests through RndvRqAu on RQ, and samples through RndvScAu on SC.
' Filter values never enter the query text; they are added as ObjectParameters on the loader and
' referenced as @pN.
Imports RnD.BusinessLayer.EF.Unilink

Namespace Unilink.EntityLoaders.Filters.Attribute
	''' <summary>
	''' T is the main entity type of the loader. The six MustOverride names are pasted into the
	''' query text as they are, so each must be a valid entity set or property name in the model.
	''' </summary>
	Friend MustInherit Class GeneralAttributeFilterBase(Of T As {Class, RnD.Common.IEntity})
		Implements IFilter(Of T)

		''' <summary>
		''' Shared fields of a generic class exist once per closed type, so these names are resolved
		''' once for each T. Resolving them through lambdas means a renamed RndvAu property fails at
		''' compile time instead of producing a broken query string.
		''' </summary>
		Private Shared sAttributeEntity As String = GetType(RnD.Model.EF.RndvAu).Name
		Private Shared sAttributeEntityShortDescriptionColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvAu, String)(Function(x) x.SHORT_DESC)
		''' <summary>
		''' The id and version columns are used together, so a link row matches only the exact
		''' attribute version it references.
		''' </summary>
		Private Shared sAttributeEntityAttributeLinkEntityIdJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvAu, Decimal)(Function(x) x.AU)
		Private Shared sAttributeEntityAttributeLinkEntityVersionJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvAu, Decimal)(Function(x) x.VERSION)

		''' <summary>
		''' The link entity's value column is compared to the filter value, or tested for NULL when
		''' the value is empty.
		''' </summary>
		Protected MustOverride ReadOnly Property AttributeLinkValueColumnName As String
		Protected MustOverride ReadOnly Property AttributeLinkEntityAttributeEntityVersionJoinColumn As String
		Protected MustOverride ReadOnly Property AttributeLinkEntityAttributeEntityIdJoinColumn As String
		Protected MustOverride ReadOnly Property AttributeLinkEntity As String
		Protected MustOverride ReadOnly Property AttributeLinkEntityMainEntityJoinColumn As String
		''' <summary>
		''' This column is read from the main entity alias and must hold the same key that the link
		''' entity's main-entity column holds.
		''' </summary>
		Protected MustOverride ReadOnly Property MainEntityJoinColumn As String

		Protected ReadOnly Property AttributeEntity As String
			Get
				Return sAttributeEntity
			End Get
		End Property

		Protected ReadOnly Property AttributeEntityShortDescriptionColumn As String
			Get
				Return sAttributeEntityShortDescriptionColumn
			End Get
		End Property

		Protected ReadOnly Property AttributeEntityAttributeLinkEntityIdJoinColumn As String
			Get
				Return sAttributeEntityAttributeLinkEntityIdJoinColumn
			End Get
		End Property

		Protected ReadOnly Property AttributeEntityAttributeLinkEntityVersionJoinColumn As String
			Get
				Return sAttributeEntityAttributeLinkEntityVersionJoinColumn
			End Get
		End Property

		''' <summary>
		''' The filter name is the attribute's short description and the value its value: the main
		''' entity must have a link row to such an attribute with that value. Each filter is its own
		''' EXISTS condition, so several attribute filters may name different attributes.
		''' </summary>
		Public Function Apply(aEntityLoader As EntityLoaderBase(Of T), aFilterName As String, aFilterValue As String) As Boolean Implements IFilter(Of T).Apply
			' Each filter produces its own EXISTS subquery, and the aliases are scoped to that
			' subquery, so the fixed aliases do not clash when several attribute filters are
			' applied.
			Const lLinkAlias As String = "attrLink"
			Dim lAttributeAlias As String = EntityLoaderConstants.AttributeEntityAlias
			' Parameter names come from the current parameter count. With two parameters already
			' present, the short description binds as p2; a non-empty value then binds as p3.
			Dim lShortDescriptionParameter As String = $"p{aEntityLoader.ObjectParameters.Count}"
			aEntityLoader.ObjectParameters.Add(New Global.System.Data.Entity.Core.Objects.ObjectParameter(lShortDescriptionParameter, aFilterName))
			Dim lValueCondition As String
			' A Nothing or empty value matches link rows whose value is NULL and adds no second
			' parameter, so a stored empty string cannot be searched for this way.
			If String.IsNullOrEmpty(aFilterValue) Then
				lValueCondition = $"{lLinkAlias}.{AttributeLinkValueColumnName} IS NULL"
			Else
				' This is read after the first Add, so it is always one higher than the short
				' description parameter.
				Dim lValueParameter As String = $"p{aEntityLoader.ObjectParameters.Count}"
				aEntityLoader.ObjectParameters.Add(New Global.System.Data.Entity.Core.Objects.ObjectParameter(lValueParameter, aFilterValue))
				lValueCondition = $"{lLinkAlias}.{AttributeLinkValueColumnName} = @{lValueParameter}"
			End If
			aEntityLoader.AppendWhereClause($"EXISTS(SELECT VALUE 1 FROM {AttributeLinkEntity} AS {lLinkAlias} INNER JOIN {AttributeEntity} AS {lAttributeAlias}" &
											$" ON {lLinkAlias}.{AttributeLinkEntityAttributeEntityIdJoinColumn} = {lAttributeAlias}.{AttributeEntityAttributeLinkEntityIdJoinColumn}" &
											$" AND {lLinkAlias}.{AttributeLinkEntityAttributeEntityVersionJoinColumn} = {lAttributeAlias}.{AttributeEntityAttributeLinkEntityVersionJoinColumn}" &
											$" WHERE {lLinkAlias}.{AttributeLinkEntityMainEntityJoinColumn} = {EntityLoaderConstants.MainEntitySetAlias}.{MainEntityJoinColumn}" &
											$" AND {lAttributeAlias}.{AttributeEntityShortDescriptionColumn} = @{lShortDescriptionParameter} AND {lValueCondition})")
			' The navigational and property handlers return False for names they do not define.
			' This handler instead accepts any name and treats it as an attribute short
			' description.
			Return True
		End Function

	End Class

	''' <summary>
	''' Request attributes come from RndvRqAu, whose RQ column is matched against RequestRecord.RQ
	''' on the main entity.
	''' </summary>
	Friend Class RequestAttributeFilter
		Inherits GeneralAttributeFilterBase(Of RequestRecord)

		Private Shared sAttributeLinkEntity As String = GetType(RnD.Model.EF.RndvRqAu).Name
		Private Shared sAttributeLinkValueColumnName As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqAu, String)(Function(x) x.VALUE)
		Private Shared sAttributeLinkEntityAttributeEntityIdJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqAu, Decimal)(Function(x) x.AU)
		''' <summary>
		''' On the link side the attribute version is AU_VERSION, while on RndvAu it is VERSION; the
		''' join pairs them.
		''' </summary>
		Private Shared sAttributeLinkEntityAttributeEntityVersionJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqAu, Decimal)(Function(x) x.AU_VERSION)
		Private Shared sAttributeLinkEntityMainEntityJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvRqAu, Decimal)(Function(x) x.RQ)
		Private Shared sMainEntityJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RequestRecord, Decimal)(Function(x) x.RQ)

		Protected Overrides ReadOnly Property AttributeLinkValueColumnName As String
			Get
				Return sAttributeLinkValueColumnName
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntityAttributeEntityVersionJoinColumn As String
			Get
				Return sAttributeLinkEntityAttributeEntityVersionJoinColumn
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntityAttributeEntityIdJoinColumn As String
			Get
				Return sAttributeLinkEntityAttributeEntityIdJoinColumn
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntity As String
			Get
				Return sAttributeLinkEntity
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntityMainEntityJoinColumn As String
			Get
				Return sAttributeLinkEntityMainEntityJoinColumn
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntityJoinColumn As String
			Get
				Return sMainEntityJoinColumn
			End Get
		End Property

	End Class

	''' <summary>
	''' Sample attributes come from RndvScAu, whose SC column is matched against
	''' SampleSequenceRecord.SC on the main entity.
	''' </summary>
	Friend Class SampleAttributeFilter
		Inherits GeneralAttributeFilterBase(Of SampleSequenceRecord)

		Private Shared sAttributeLinkEntity As String = GetType(RnD.Model.EF.RndvScAu).Name
		Private Shared sAttributeLinkValueColumnName As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScAu, String)(Function(x) x.VALUE)
		Private Shared sAttributeLinkEntityAttributeEntityIdJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScAu, Decimal)(Function(x) x.AU)
		Private Shared sAttributeLinkEntityAttributeEntityVersionJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScAu, Decimal)(Function(x) x.AU_VERSION)
		Private Shared sAttributeLinkEntityMainEntityJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScAu, Decimal)(Function(x) x.SC)
		Private Shared sMainEntityJoinColumn As String = RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, Decimal)(Function(x) x.SC)

		Protected Overrides ReadOnly Property AttributeLinkValueColumnName As String
			Get
				Return sAttributeLinkValueColumnName
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntityAttributeEntityVersionJoinColumn As String
			Get
				Return sAttributeLinkEntityAttributeEntityVersionJoinColumn
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntityAttributeEntityIdJoinColumn As String
			Get
				Return sAttributeLinkEntityAttributeEntityIdJoinColumn
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntity As String
			Get
				Return sAttributeLinkEntity
			End Get
		End Property

		Protected Overrides ReadOnly Property AttributeLinkEntityMainEntityJoinColumn As String
			Get
				Return sAttributeLinkEntityMainEntityJoinColumn
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntityJoinColumn As String
			Get
				Return sMainEntityJoinColumn
			End Get
		End Property

	End Class

End Namespace
