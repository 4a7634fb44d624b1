' Adds to the info-field definition header the data that hangs off it: calculation formulas,
' attributes marked as child objects, a parameter grid, layout details, and translations with
' their localizable properties. Attributes and LayoutDetails may arrive as deferred sequences, and
' EvaluateNestedTypes turns them into lists.
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports System.ComponentModel.DataAnnotations
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports KellermanSoftware.CompareNetObjects

Namespace Model
	Public Class InfoProfileInfoFieldDefinitionFullDTO
		Inherits InfoProfileInfoFieldDefinitionHeaderDTO
		Implements IConfigurationalDTOWithTranslations
		Implements IEnumeratorEvaluator

		Public Property CalculationFormulas As List(Of CalculationFormulaDTO)

		<ChildObject>
		Public Property Attributes As IEnumerable(Of AttributeDTO)

		Public Property ParameterSpecSetGrid As PPSGGridFullDTO

		Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)
		Public Property BomHeaderLayoutDetails As IEnumerable(Of BomHeaderLayoutDetailDTO)

		''' <summary>
		''' Translations belong to resp. configuration version
		''' </summary>
		''' <returns></returns>
		Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

		Public Property LocalizableProperties As List(Of Global.RnD.Common.Utilities.CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

		Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes

			' A null collection stays null. Any other is copied into a List, so later enumerations
			' read the same items instead of running a deferred query again.
			If Me.Attributes IsNot Nothing Then
				Me.Attributes = Me.Attributes.ToList
			End If

			If LayoutDetails IsNot Nothing Then
				LayoutDetails = LayoutDetails.ToList
			End If
		End Sub
	End Class
End Namespace
