' Converts BOM item rows and BOM header rows into one common explosion item DTO, so a header and
' its components can be carried in the same list. The two Map overloads are chosen by argument
' type, keep no state between calls and need no call order. Each call returns a new DTO built only
' from its argument.
Option Strict On

Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports PostSharp.Aspects

Namespace ModelAssemblers

    ''' <summary>
    ''' The class has no fields, so one instance can serve any number of calls. Passing Nothing to
    ''' either Map fails with a NullReferenceException on the first property read.
    ''' </summary>
    Public Class BomExplosionAssembler

        ''' <summary>
        ''' Map the Model BOM Item to a BOM Explosion Item DTO.
        ''' </summary>
        ''' <param name="aSource">The BOM item to map.</param>
        ''' <returns>The BOM explosion item DTO.</returns>
        <Log()>
        Public Function Map(aSource As RndvBomItem) As BillOfMaterialExplosionItemDTO
            ' Text flags become booleans by exact comparison. CALC_FLAG "B" gives Yes, and any
            ' other value, including Nothing, gives No. RELEVENCY_TO_COSTING and BULK_MATERIAL are
            ' True only for "1". FIXED_QTY is True for anything but "0", so "X" gives True. Both
            ' Alternative and ComponentAlternative take ALTERNATIVE.
            Return New BillOfMaterialExplosionItemDTO() With {
                .SP = aSource.SP,
                .SP_Version = aSource.SP_VERSION,
                .Alternative = aSource.ALTERNATIVE,
                .BomUsage = aSource.BOM_USAGE,
                .ItemNumber = aSource.ITEM_NUMBER,
                .IssueLocation = aSource.ISSUE_LOCATION,
                .ComponentSp = aSource.COMPONENT_SP,
                .ComponentMaterialValue = aSource.COMPONENT_SP_VALUE,
                .ComponentSpVersion = aSource.COMPONENT_VERSION,
                .ComponentLocation = aSource.COMPONENT_LOCATION,
                .Quantity = aSource.QUANTITY,
                .Unit = aSource.UOM,
                .ConversionFactor = aSource.CONV_FACTOR,
                .ToUnit = aSource.TO_UNIT,
                .CalculationFlag = If(aSource.CALC_FLAG = "B", NullableBool.Yes, NullableBool.No),
                .AssemblyScrap = aSource.ASSEMBLY_SCRAP,
                .ComponentScrap = aSource.COMPONENT_SCRAP,
                .LeadTimeOffset = aSource.LEAD_TIME_OFFSET,
                .ItemCategory = aSource.ITEM_CATEGORY,
                .BomItemType = aSource.BOM_ITEM_TYPE,
                .MinimumQuantity = aSource.MIN_QTY,
                .MaximumQuantity = aSource.MAX_QTY,
                .Code = aSource.CODE,
                .AlternativeGroup = aSource.ALT_GROUP,
                .AlternativePriority = aSource.ALT_PRIORITY,
                .RelevencyToCosting = aSource.RELEVENCY_TO_COSTING = "1",
                .BulkMaterial = aSource.BULK_MATERIAL = "1",
                .FixedQuantity = aSource.FIXED_QTY <> "0",
                .MakeUp = aSource.MAKE_UP,
                .Yield = aSource.YIELD,
                .ComponentAlternative = aSource.ALTERNATIVE
            }
        End Function

        ''' <summary>
        ''' Map the Model BOM Header to a BOM Explosion Item DTO.
        ''' </summary>
        ''' <param name="aSource">The BOM header to map.</param>
        ''' <returns>The BOM explosion item DTO.</returns>
        <Log()>
        Friend Function Map(aSource As RndvBomHeader) As BillOfMaterialExplosionItemDTO
            ' The header's own SP and SP_VERSION fill both the parent and the component fields,
            ' and LO fills ComponentLocation, so the header reads as an entry for itself.
            ' BASE_QUANTITY fills Quantity. Item-only fields such as ItemNumber and the scrap
            ' values keep their DTO defaults.
            Return New BillOfMaterialExplosionItemDTO() With {
                .SP = aSource.SP,
                .SP_Version = aSource.SP_VERSION,
                .Alternative = aSource.ALTERNATIVE,
                .BomUsage = aSource.BOM_USAGE,
                .ComponentSp = aSource.SP,
                .ComponentSpVersion = aSource.SP_VERSION,
                .ComponentLocation = aSource.LO,
                .Quantity = aSource.BASE_QUANTITY,
                .Unit = aSource.UOM,
                .ConversionFactor = aSource.CONV_FACTOR,
                .ToUnit = aSource.TO_UNIT,
                .CalculationFlag = If(aSource.CALC_FLAG = "B", NullableBool.Yes, NullableBool.No),
                .MinimumQuantity = aSource.MIN_QTY,
                .MaximumQuantity = aSource.MAX_QTY,
                .ComponentAlternative = aSource.ALTERNATIVE
            }
        End Function

    End Class

End Namespace
