' Filters a main entity by a column of a related entity set. Apply looks up the filter name in the
' subclass's definitions. If it finds one, it asks the loader to join the related set using the
' subclass's join conditions and gets back that set's alias. It then runs the definition with the
' alias and the raw value. Both subclasses join RndvContext on CONTEXT, one from RndvScPg and one
' from SampleSequenceRecord, and each defines a single description filter that goes through
' HandleStringParameter.
Imports System.Linq

Namespace Unilink.EntityLoaders.Filters.Navigation
	Friend MustInherit Class NavigationalFiltersBase(Of TEntity As {Class, RnD.Common.IEntity}, TNavigationalEntity As {Class, RnD.Common.IEntity})
		Implements IFilter(Of TEntity)

		''' <summary>
		''' The navigational type's class name is what EnsureEntitySet receives as the entity set to
		''' join.
		''' </summary>
		Private Shared sNavigationalEntity As String = GetType(TNavigationalEntity).Name

		Protected MustOverride ReadOnly Property JoinConditions As List(Of EntityLoaderBase(Of TEntity).JoinCondition)
		''' <summary>
		''' Keys are the filter names. Each action receives the loader, the alias of the joined set
		''' and the raw filter value, and builds its condition against that alias.
		''' </summary>
		Protected MustOverride ReadOnly Property FilterDefinitions As Dictionary(Of String, System.Action(Of EntityLoaderBase(Of TEntity), String, String))

		''' <summary>
		''' Joins the navigational entity set (once per query) and filters on its column through the
		''' filter's definition; a name without a definition is left to the next handler.
		''' </summary>
		Public Function Apply(aEntityLoader As EntityLoaderBase(Of TEntity), aFilterName As String, aFilterValue As String) As Boolean Implements IFilter(Of TEntity).Apply
			' The name is checked before joining, so an unknown filter adds no join to the query.
			If Not FilterDefinitions.ContainsKey(aFilterName) Then
				Return False
			End If
			' The join must come first, because the definition needs the returned alias to refer
			' to the joined columns.
			Dim lEntityAlias As String = aEntityLoader.EnsureEntitySet(sNavigationalEntity, JoinConditions)
			FilterDefinitions(aFilterName).Invoke(aEntityLoader, lEntityAlias, aFilterValue)
			Return True
		End Function
	End Class

	Friend Class ParameterGroupContextNavigationalFilter
		Inherits NavigationalFiltersBase(Of RnD.Model.EF.RndvScPg, RnD.Model.EF.RndvContext)

		''' <summary>
		''' The nullable CONTEXT column of the main entity is paired with the non-nullable CONTEXT
		''' key of RndvContext.
		''' </summary>
		Private Shared sJoinConditions As List(Of EntityLoaderBase(Of RnD.Model.EF.RndvScPg).JoinCondition) = New List(Of EntityLoaderBase(Of RnD.Model.EF.RndvScPg).JoinCondition) From {
			New EntityLoaderBase(Of RnD.Model.EF.RndvScPg).JoinCondition With {
				 .JoinColumnFromMainEntitySet = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvScPg, Nullable(Of Decimal))(Function(x) x.CONTEXT),
				 .JoinColumnFromJoinedEntitySet = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvContext, Decimal)(Function(x) x.CONTEXT)
			}
		}

		''' <summary>
		''' Despite its prefix, this dictionary is an instance field and is rebuilt for each filter
		''' object. The key is the resolved name of ParameterGroupFullDTO.ContextDescription, and
		''' the value is compared against RndvContext.DESCRIPTION under the joined alias.
		''' </summary>
		Private sFilterDefinitions As Dictionary(Of String, System.Action(Of EntityLoaderBase(Of RnD.Model.EF.RndvScPg), String, String)) = New Dictionary(Of String, System.Action(Of EntityLoaderBase(Of RnD.Model.EF.RndvScPg), String, String)) From {
		  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.ParameterGroupFullDTO, String)(Function(x) x.ContextDescription), Sub(aEntityLoader As EntityLoaderBase(Of RnD.Model.EF.RndvScPg), aEntityAlias As String, aValue As String) aEntityLoader.HandleStringParameter(aEntityAlias, RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvContext, String)(Function(x) x.DESCRIPTION), aValue)}
	 }

		Protected Overrides ReadOnly Property JoinConditions As List(Of EntityLoaderBase(Of RnD.Model.EF.RndvScPg).JoinCondition)
			Get
				Return sJoinConditions
			End Get
		End Property

		Protected Overrides ReadOnly Property FilterDefinitions As Dictionary(Of String, Action(Of EntityLoaderBase(Of RnD.Model.EF.RndvScPg), String, String))
			Get
				Return sFilterDefinitions
			End Get
		End Property
	End Class

	Friend Class SamplePpContextNavigationalFilter
		Inherits NavigationalFiltersBase(Of SampleSequenceRecord, RnD.Model.EF.RndvContext)

		Private Shared sJoinConditions As List(Of EntityLoaderBase(Of SampleSequenceRecord).JoinCondition) = New List(Of EntityLoaderBase(Of SampleSequenceRecord).JoinCondition) From {
				New EntityLoaderBase(Of SampleSequenceRecord).JoinCondition With {
					 .JoinColumnFromMainEntitySet = RnD.Common.Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, Nullable(Of Decimal))(Function(x) x.CONTEXT),
					 .JoinColumnFromJoinedEntitySet = RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvContext, Decimal)(Function(x) x.CONTEXT)
				}
		  }

		''' <summary>
		''' Here the filter name comes from SampleFullDTO.SampleContextDescription, but the compared
		''' column is the same RndvContext.DESCRIPTION.
		''' </summary>
		Private sFilterDefinitions As Dictionary(Of String, System.Action(Of EntityLoaderBase(Of SampleSequenceRecord), String, String)) = New Dictionary(Of String, System.Action(Of EntityLoaderBase(Of SampleSequenceRecord), String, String)) From {
			  {RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.BusinessLayer.Interfaces.Model.SampleFullDTO, String)(Function(x) x.SampleContextDescription), Sub(aEntityLoader As EntityLoaderBase(Of SampleSequenceRecord), aEntityAlias As String, aValue As String) aEntityLoader.HandleStringParameter(aEntityAlias, RnD.Common.Utils.GetLocalizedPropertyName(Of RnD.Model.EF.RndvContext, String)(Function(x) x.DESCRIPTION), aValue)}
	  }

		Protected Overrides ReadOnly Property FilterDefinitions As Dictionary(Of String, Action(Of EntityLoaderBase(Of SampleSequenceRecord), String, String))
			Get
				Return sFilterDefinitions
			End Get
		End Property

		Protected Overrides ReadOnly Property JoinConditions As List(Of EntityLoaderBase(Of SampleSequenceRecord).JoinCondition)
			Get
				Return sJoinConditions
			End Get
		End Property
	End Class

End Namespace
