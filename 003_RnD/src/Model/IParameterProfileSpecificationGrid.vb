' Holds parameter specifications under change tracking; entries are added as objects and removed
' by their Decimal Sequence value.
Imports System.Collections.Generic
Imports RnD.Model.BaseTypes

Namespace Model
	Public Interface IParameterProfileSpecificationGrid
		Inherits IHasChangeTracking

		ReadOnly Property ParameterSpecifications As IReadOnlyCollection(Of IParameterSpecification)

		Sub AddParameterSpecification(aParameterSpecification As IParameterSpecification)
		Sub RemoveParameterSpecification(aSequence As Decimal)
	End Interface
End Namespace
