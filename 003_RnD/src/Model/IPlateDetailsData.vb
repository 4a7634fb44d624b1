' Models plate details as rows of text-keyed wells, plus row and column labels.
Imports System
Imports System.Collections.Generic

Namespace Model

	Public Interface IPlateDetailsData
		Inherits IStandardCustomizationObject

		''' <summary>
		''' The property is read-only, yet the List itself stays changeable by callers.
		''' </summary>
		ReadOnly Property Rows As List(Of IPlateDetailsRow)
	End Interface

	Public Interface IPlateDetailsRow
		Inherits IStandardCustomizationObject

		ReadOnly Property Cells As Dictionary(Of String, IPlateWell)
	End Interface

	Public Interface IPlateHeader
		Property Rows As List(Of String)
		Property Columns As List(Of String)
	End Interface


End Namespace
