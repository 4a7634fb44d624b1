' Helpers for task filters aimed at the BOM implosion view, where a filter counts only when its
' ColumnType equals that view's type name. They detect such filters, select those on the child
' spec value, rewrite a filter in place to select one implosion by ID, and summarise a
' specification's implosion levels as text.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Specification
	Friend Class ImplosionTaskHelpers
		<Log>
		Public Shared Function TaskNeedsImplosion(aTaskFilters As List(Of TaskFilterDTO)) As Boolean
			Return aTaskFilters IsNot Nothing AndAlso aTaskFilters.Any(Function(x) x.ColumnType = GetType(RndvBomImplosion).Name)
		End Function


		<Log>
		Public Shared Function GetImplosionRootFilters(aTaskFilters As List(Of TaskFilterDTO)) As List(Of TaskFilterDTO)
			If aTaskFilters Is Nothing OrElse Not aTaskFilters.Any Then
				Return Enumerable.Empty(Of TaskFilterDTO).ToList()
			Else
				' Both column and type must match, so other implosion-view filters are not treated
				' as roots.
				Return aTaskFilters.Where(Function(x) x.ColumnID = Common.Utils.GetPropertyName(Of RndvBomImplosion, String)(Function(y) y.CHILD_SP_VALUE) AndAlso x.ColumnType = GetType(RndvBomImplosion).Name).ToList()
			End If
		End Function

		<Log>
		Public Shared Sub ReplaceWithImplosionFilter(aTaskFilter As TaskFilterDTO, aImplosionResult As BillOfMaterialImplosionDTO)
			' Mutates the caller's filter, so any list holding it now filters on equality with
			' this implosion's ID.
			aTaskFilter.ColumnID = Common.Utils.GetPropertyName(Of RndvBomImplosion, Decimal)(Function(x) x.IMPLOSION_ID)
			aTaskFilter.ColumnType = GetType(RndvBomImplosion).Name
			aTaskFilter.Operator = "="
			aTaskFilter.Value = aImplosionResult.ImplosionId.ToString()
		End Sub

		<Log>
		Public Shared Sub MapImplosionLevel(aSpecification As SpecificationFullDTO, aImplosionData As List(Of BillOfMaterialImplosionDTO))
			If aSpecification IsNot Nothing AndAlso aImplosionData IsNot Nothing AndAlso aImplosionData.Any Then
				Dim lImplosions As List(Of BillOfMaterialImplosionDTO) = aImplosionData.Where(Function(imp) imp.Results.Any(Function(x) x.SP.Value = aSpecification.ID.Value AndAlso x.SP_Version.Value = aSpecification.Version.Value)).ToList()

				If lImplosions.Any Then
					' Level is cleared only when some implosion matches; otherwise its existing
					' value stays.
					aSpecification.Level = String.Empty

					For Each lImplosion As BillOfMaterialImplosionDTO In lImplosions
						Dim lLevels As Decimal() = lImplosion.Results.Where(Function(x) x.SP.Value = aSpecification.ID.Value AndAlso x.SP_Version.Value = aSpecification.Version.Value AndAlso x.Level.HasValue).Select(Function(x) x.Level.Value).Distinct().ToArray()
						' Roots "A" with levels 1, 2 and "B" with 3 give "A: [1, 2], B: [3]".
						aSpecification.Level &= $"{lImplosion.RootSpecValue}: [{String.Join(", ", lLevels)}]"
						' Reference comparison with the last item avoids a trailing separator.
						If lImplosion IsNot lImplosions.Last Then
							aSpecification.Level &= ", "
						End If
					Next
				End If
			End If
		End Sub

	End Class
End Namespace
