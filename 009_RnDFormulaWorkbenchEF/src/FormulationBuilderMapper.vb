' Copies formulation data into formulation builder DTOs. The two Map overloads set the same row
' fields, one from a formulation material DTO and one from an EF material row. MapCell copies one
' material's ids and quantities into a cell tagged with the given formulation id.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Public Module FormulationBuilderMapper
	Public Function Map(aFormulation As FormulationMaterialDTO) As FormulationBuilderRowDTO
		Return New FormulationBuilderRowDTO With {
			.Description = aFormulation.Description,
			.MaterialValue = aFormulation.MaterialValue,
			.SP = aFormulation.Specification,
			.SP_Version = aFormulation.SpecificationVersion,
			.parentId = aFormulation.ParentUniqueId,
			.id = aFormulation.MaterialUniqueID,
			.Level = aFormulation.Level,
			.Order = aFormulation.Order
		}
	End Function

	Public Function Map(aMaterial As RndvFmMat) As FormulationBuilderRowDTO
		Return New FormulationBuilderRowDTO With {
			.Description = aMaterial.DESCRIPTION,
			.MaterialValue = aMaterial.MATERIAL_VALUE,
			.SP = aMaterial.SP,
			.SP_Version = aMaterial.SP_VERSION,
			.parentId = aMaterial.PARENT,
			.id = aMaterial.UNIQUE_ID,
			.Level = aMaterial.LEVEL,
			.Order = aMaterial.ORDER
		}
	End Function

	Public Function MapCell(
		aFormulation As FormulationMaterialDTO, aFmId As Decimal) As FormulationBuilderRowCellDTO

		Dim rowCellDTO = New FormulationBuilderRowCellDTO With {
			.FormulationId = aFmId
		}
		With rowCellDTO
			.MaterialUniqueId = aFormulation.MaterialUniqueID
			.ParentUniqueId = aFormulation.ParentUniqueId
			' Only the relative quantity goes through CDbl; the other quantities are assigned as
			' they are.
			.RelativeQuantity = CDbl(aFormulation.RelativeQuantity)
			.Quantity = aFormulation.Quantity
			.RescaledQuantity = aFormulation.RescaledQuantity
			.RolledupQuantity = aFormulation.RolledupQuantity
		End With

		Return rowCellDTO
	End Function

End Module
