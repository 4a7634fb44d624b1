' Gathers the result of a component declaration: the explosion's root specification, validity and
' partial roll-up flags, merged components, cross-contaminants and the component level.
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace Model
	Public Class ComponentDeclarationDTO: Inherits BaseDTO
		Public Property ExplosionRoot As BusinessLayer.Interfaces.Belmebex.Model.RegulatorySpecificationHeaderDTO
		Public Property ExplosionIsValid As Boolean
		Public Property IsPartialRollUp As Boolean
		Public Property MergedComponents As List(Of BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO)
		Public Property CrossContaminants As List(Of CrossContaminantParameterDTO)
		Public Property ComponentLevel As ComponentLevel
	End Class
End Namespace
