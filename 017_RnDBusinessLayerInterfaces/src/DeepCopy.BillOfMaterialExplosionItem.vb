' Produces copies of a bill-of-material explosion item, either as a new instance or by overwriting
' an existing one. The single-argument Copy builds a fresh object and assigns each property from
' source. GroupBy is the only property it sends through another Copy overload; members such as
' Items and Components are assigned as is. The two-argument Copy first passes counter through
' HandleCounter and ShouldBreak, then writes the same set of properties into the caller's target
' and returns that target. Both overloads return Nothing for a Nothing source, so callers can pass
' absent children without checking first.
Partial Public Class DeepCopy 
    ''' <summary>
    ''' Returns a new object, so setting a property on the result does not change source; whether
    ''' nested members are shared depends on how each property is handled below.
    ''' </summary>
    Public Shared Function Copy(ByVal source As Model.BillOfMaterialExplosionItemDTO) As Model.BillOfMaterialExplosionItemDTO
        ' A Nothing source yields Nothing rather than an empty DTO, which lets nested Copy calls
        ' pass absent children straight through.
        If source Is Nothing Then Return Nothing
        Dim result As New Model.BillOfMaterialExplosionItemDTO
        result.SP = source.SP
        result.MaterialValue = source.MaterialValue
        result.SP_Version = source.SP_Version
        result.Alternative = source.Alternative
        result.BomUsage = source.BomUsage
        result.ItemNumber = source.ItemNumber
        result.ComponentSp = source.ComponentSp
        result.ComponentMaterialValue = source.ComponentMaterialValue
        result.ComponentSpVersion = source.ComponentSpVersion
        result.ComponentLocation = source.ComponentLocation
        result.ComponentLocationShortDescription = source.ComponentLocationShortDescription
        result.ComponentDescription = source.ComponentDescription
        result.ComponentUniqueId = source.ComponentUniqueId
        result.Quantity = source.Quantity
        result.StringQuantity = source.StringQuantity
        result.StringConversionQuantity = source.StringConversionQuantity
        result.StringMinimumQuantity = source.StringMinimumQuantity
        result.StringMaximumQuantity = source.StringMaximumQuantity
        result.StringComponentScrap = source.StringComponentScrap
        result.Format = source.Format
        result.Unit = source.Unit
        result.EnableUnitEditing = source.EnableUnitEditing
        result.ConversionFactor = source.ConversionFactor
        result.ToUnit = source.ToUnit
        result.AssemblyScrap = source.AssemblyScrap
        result.ComponentScrap = source.ComponentScrap
        result.LeadTimeOffset = source.LeadTimeOffset
        result.ItemCategory = source.ItemCategory
        result.IssueLocation = source.IssueLocation
        result.CalculationFlag = source.CalculationFlag
        result.BomItemType = source.BomItemType
        result.OperationalStep = source.OperationalStep
        result.MinimumQuantity = source.MinimumQuantity
        result.MaximumQuantity = source.MaximumQuantity
        result.Code = source.Code
        result.AlternativeGroup = source.AlternativeGroup
        result.AlternativePriority = source.AlternativePriority
        result.RelevencyToCosting = source.RelevencyToCosting
        result.BulkMaterial = source.BulkMaterial
        result.FixedQuantity = source.FixedQuantity
        result.Yield = source.Yield
        result.MakeUp = source.MakeUp
        result.ConversionQuantity = source.ConversionQuantity
        result.StringConversionFactor = source.StringConversionFactor
        result.ComponentSpSType = source.ComponentSpSType
        result.StringQuantity = source.StringQuantity
        result.QuantityFormat = source.QuantityFormat
        result.ExplosionError = source.ExplosionError
        result.ExplosionWarning = source.ExplosionWarning
        result.BomLevel = source.BomLevel
        result.ImageLink = source.ImageLink
        ' Items is assigned directly rather than through Copy, so the result holds the same value
        ' source holds; Path and Components below are handled the same way.
        result.Items = source.Items
        result.IsRecursive = source.IsRecursive
        result.Path = source.Path
        ' GroupBy is the only member here routed through Copy, with the overload chosen at compile
        ' time from GroupBy's declared type.
        result.GroupBy = Copy(source.GroupBy)
        result.ComponentAlternative = source.ComponentAlternative
        result.IsAccessible = source.IsAccessible
        result.Components = source.Components
        Return result
    End Function

	''' <summary>
	''' Overwrites target in place instead of allocating; counter is a ParamArray, so callers may
	''' omit it, and it then arrives as an empty array.
	''' </summary>
	Public Shared Function Copy(ByVal source As Model.BillOfMaterialExplosionItemDTO, ByVal target As Model.BillOfMaterialExplosionItemDTO, ParamArray counter() As Integer) As Model.BillOfMaterialExplosionItemDTO
		' counter is reassigned to what HandleCounter returns, and that result is what ShouldBreak
		' checks.
		counter = HandleCounter(counter)
		' When ShouldBreak says so, the method returns Nothing before any property of target is
		' written, so target keeps its old values.
		If ShouldBreak(counter) Then Return Nothing

        ' If either argument is Nothing the result is also Nothing and target is left unchanged;
        ' the return value alone does not tell this case apart from the ShouldBreak exit.
        If source Is Nothing OrElse target Is Nothing Then Return Nothing
        target.SP = source.SP
        target.MaterialValue = source.MaterialValue
        target.SP_Version = source.SP_Version
        target.Alternative = source.Alternative
        target.BomUsage = source.BomUsage
        target.ItemNumber = source.ItemNumber
        target.ComponentSp = source.ComponentSp
        target.ComponentMaterialValue = source.ComponentMaterialValue
        target.ComponentSpVersion = source.ComponentSpVersion
        target.ComponentLocation = source.ComponentLocation
        target.ComponentLocationShortDescription = source.ComponentLocationShortDescription
        target.ComponentDescription = source.ComponentDescription
        target.ComponentUniqueId = source.ComponentUniqueId
        target.Quantity = source.Quantity
        target.StringQuantity = source.StringQuantity
        target.StringConversionQuantity = source.StringConversionQuantity
        target.StringMinimumQuantity = source.StringMinimumQuantity
        target.StringMaximumQuantity = source.StringMaximumQuantity
        target.StringComponentScrap = source.StringComponentScrap
        target.Format = source.Format
        target.Unit = source.Unit
        target.EnableUnitEditing = source.EnableUnitEditing
        target.ConversionFactor = source.ConversionFactor
        target.ToUnit = source.ToUnit
        target.AssemblyScrap = source.AssemblyScrap
        target.ComponentScrap = source.ComponentScrap
        target.LeadTimeOffset = source.LeadTimeOffset
        target.ItemCategory = source.ItemCategory
        target.IssueLocation = source.IssueLocation
        target.CalculationFlag = source.CalculationFlag
        target.BomItemType = source.BomItemType
        target.OperationalStep = source.OperationalStep
        target.MinimumQuantity = source.MinimumQuantity
        target.MaximumQuantity = source.MaximumQuantity
        target.Code = source.Code
        target.AlternativeGroup = source.AlternativeGroup
        target.AlternativePriority = source.AlternativePriority
        target.RelevencyToCosting = source.RelevencyToCosting
        target.BulkMaterial = source.BulkMaterial
        target.FixedQuantity = source.FixedQuantity
        target.Yield = source.Yield
        target.MakeUp = source.MakeUp
        target.ConversionQuantity = source.ConversionQuantity
        target.StringConversionFactor = source.StringConversionFactor
        target.ComponentSpSType = source.ComponentSpSType
        target.StringQuantity = source.StringQuantity
        target.QuantityFormat = source.QuantityFormat
        target.ExplosionError = source.ExplosionError
        target.ExplosionWarning = source.ExplosionWarning
        target.BomLevel = source.BomLevel
        target.ImageLink = source.ImageLink
        target.Items = source.Items
        target.IsRecursive = source.IsRecursive
        target.Path = source.Path
        ' Unlike the single-argument overload, GroupBy is assigned directly here rather than
        ' passed through Copy, so target ends up with the same GroupBy value source holds.
        target.GroupBy = source.GroupBy
        target.ComponentAlternative = source.ComponentAlternative
        target.IsAccessible = source.IsAccessible
        target.Components = source.Components
        ' The returned object is the same target the caller passed in, so the return value matters
        ' only for detecting the Nothing exits above.
        Return target
    End Function

End Class
