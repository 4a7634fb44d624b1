' Converts bill-of-material headers and items, and material attribute rows, between entity classes
' (RndvBomHeader, RndvBomItem, RndvSpAu) and the business-layer DTOs, in both directions. Each Map
' overload copies values field by field into a destination that is created when Nothing is passed,
' and the ByRef overloads hand that new instance back to the caller. Flags kept as text columns on
' the entity side ("B"/"N", "1"/"0") become NullableBool or Boolean values on the DTO side, and
' are turned back into text when written to an entity. MapWithoutIds updates an existing item row
' without touching its SP, version, location or item number columns, and reports whether anything
' changed. Every method carries the PostSharp Log aspect, so calls are traced by that library's
' logging.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.Enums
Imports PostSharp.Patterns.Diagnostics

Namespace ModelAssemblers
Public Class BillOfMaterialAssembler

    ''' <summary>
    ''' Builds the full header DTO from a header entity, including LogHistory. When Nothing is
    ''' passed, the ByRef parameter returns a fresh DTO; otherwise the given one is overwritten.
    ''' Column names map to DTO names: LO to Location, UOM to Unit, IC/ICNODE to
    ''' InfoCard/InfoCardNodeNumber and LY/LY_VERSION to DefaultLayout/DefaultLayoutVersion.
    ''' </summary>
    <Log>
    Public Sub Map(aSource As RndvBomHeader, ByRef aDestination As BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO)

        If aDestination Is Nothing Then aDestination = New BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO

        aDestination.SP = aSource.SP
        aDestination.SP_Version = aSource.SP_VERSION
        aDestination.Location = aSource.LO
        aDestination.Alternative = aSource.ALTERNATIVE
        aDestination.BomUsage = aSource.BOM_USAGE
        aDestination.BaseQuantity = aSource.BASE_QUANTITY
        aDestination.Description = aSource.DESCRIPTION
        aDestination.ConversionFactor = aSource.CONV_FACTOR
        aDestination.ToUnit = aSource.TO_UNIT
        aDestination.Unit = aSource.UOM
        aDestination.CalculationFlag = aSource.CALC_FLAG
        aDestination.MinQuantity = aSource.MIN_QTY
        aDestination.MaxQuantity = aSource.MAX_QTY
        aDestination.InfoCard = aSource.IC
        aDestination.InfoCardNodeNumber = aSource.ICNODE
        aDestination.InfoField = aSource.II
        aDestination.InfoFieldNodeNumber = aSource.IINODE
        aDestination.DefaultLayout = aSource.LY
        aDestination.DefaultLayoutVersion = aSource.LY_VERSION
        aDestination.LogHistory = aSource.LOG_HS

    End Sub


    ''' <summary>
    ''' Does the same copy as the full-DTO overload above, but into the lighter header DTO, which
    ''' receives every column except LOG_HS.
    ''' </summary>
    <Log>
    Public Sub Map(aSource As RndvBomHeader, ByRef aDestination As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO)

        If aDestination Is Nothing Then aDestination = New BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO

        aDestination.SP = aSource.SP
        aDestination.SP_Version = aSource.SP_VERSION
        aDestination.Location = aSource.LO
        aDestination.Alternative = aSource.ALTERNATIVE
        aDestination.BomUsage = aSource.BOM_USAGE
        aDestination.BaseQuantity = aSource.BASE_QUANTITY
        aDestination.Description = aSource.DESCRIPTION
        aDestination.ConversionFactor = aSource.CONV_FACTOR
        aDestination.ToUnit = aSource.TO_UNIT
        aDestination.Unit = aSource.UOM
        aDestination.CalculationFlag = aSource.CALC_FLAG
        aDestination.MinQuantity = aSource.MIN_QTY
        aDestination.MaxQuantity = aSource.MAX_QTY
        aDestination.InfoCard = aSource.IC
        aDestination.InfoCardNodeNumber = aSource.ICNODE
        aDestination.InfoField = aSource.II
        aDestination.InfoFieldNodeNumber = aSource.IINODE
        aDestination.DefaultLayout = aSource.LY
        aDestination.DefaultLayoutVersion = aSource.LY_VERSION

    End Sub

    ''' <summary>
    ''' Widens a header DTO into a full DTO. Unlike the entity-based overloads, it carries
    ''' PlannedEffectiveDate and LogHistory but not DefaultLayout or DefaultLayoutVersion, so an
    ''' existing destination keeps whatever layout values it already held.
    ''' </summary>
    <Log>
    Public Sub Map(aSource As BusinessLayer.Interfaces.Model.BillOfMaterialHeaderDTO, ByRef aDestination As BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO)

        If aDestination Is Nothing Then aDestination = New BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO

        aDestination.SP = aSource.SP
        aDestination.SP_Version = aSource.SP_Version
        aDestination.Location = aSource.Location
        aDestination.Alternative = aSource.Alternative
        aDestination.BomUsage = aSource.BomUsage
        aDestination.BaseQuantity = aSource.BaseQuantity
        aDestination.Description = aSource.Description
        aDestination.ConversionFactor = aSource.ConversionFactor
        aDestination.Unit = aSource.Unit
        aDestination.ToUnit = aSource.ToUnit
        aDestination.CalculationFlag = aSource.CalculationFlag
        aDestination.MinQuantity = aSource.MinQuantity
        aDestination.MaxQuantity = aSource.MaxQuantity
        aDestination.PlannedEffectiveDate = aSource.PlannedEffectiveDate
        aDestination.InfoCard = aSource.InfoCard
        aDestination.InfoCardNodeNumber = aSource.InfoCardNodeNumber
        aDestination.InfoField = aSource.InfoField
        aDestination.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber
        aDestination.LogHistory = aSource.LogHistory

    End Sub


    ''' <summary>
    ''' Writes a full header DTO back into an entity and copies the same twenty fields as the first
    ''' overload in the opposite direction. SP, version, location, alternative, usage, base quantity
    ''' and the info card and info field numbers are converted with CType to Decimal to fit the
    ''' entity columns. Text, quantity, layout and log history values are assigned directly.
    ''' </summary>
    <Log>
    Public Sub Map(aSource As BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO, ByRef aDestination As RndvBomHeader)

        If aDestination Is Nothing Then aDestination = New RndvBomHeader

        aDestination.SP = CType(aSource.SP, Decimal)
        aDestination.SP_VERSION = CType(aSource.SP_Version, Decimal)
        aDestination.LO = CType(aSource.Location, Decimal)
        aDestination.ALTERNATIVE = CType(aSource.Alternative, Decimal)
        aDestination.BOM_USAGE = CType(aSource.BomUsage, Decimal)
        aDestination.BASE_QUANTITY = CType(aSource.BaseQuantity, Decimal)
        aDestination.DESCRIPTION = aSource.Description
        aDestination.CONV_FACTOR = aSource.ConversionFactor
        aDestination.UOM = aSource.Unit
        aDestination.TO_UNIT = aSource.ToUnit
        aDestination.CALC_FLAG = aSource.CalculationFlag
        aDestination.MIN_QTY = aSource.MinQuantity
        aDestination.MAX_QTY = aSource.MaxQuantity
        aDestination.IC = CType(aSource.InfoCard, Decimal)
        aDestination.ICNODE = CType(aSource.InfoCardNodeNumber, Decimal)
        aDestination.II = CType(aSource.InfoField, Decimal)
        aDestination.IINODE = CType(aSource.InfoFieldNodeNumber, Decimal)
        aDestination.LY = aSource.DefaultLayout
        aDestination.LY_VERSION = aSource.DefaultLayoutVersion
        aDestination.LOG_HS = aSource.LogHistory

    End Sub


    ''' <summary>
    ''' Reads one BOM item row into the full item DTO. The text flag columns are translated into
    ''' typed values, and every other column is copied as it is.
    ''' </summary>
    <Log>
    Public Sub [Map](aSource As RndvBomItem, ByRef aDestination As BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO)

        If aDestination Is Nothing Then aDestination = New BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO

        aDestination.SP = aSource.SP
        aDestination.SP_Version = aSource.SP_VERSION
        aDestination.MaterialValue = aSource.SP_VALUE
        aDestination.Location = aSource.LO
        aDestination.Alternative = aSource.ALTERNATIVE
        aDestination.BomUsage = aSource.BOM_USAGE
        aDestination.InfoCardNodeNumber = aSource.ICNODE
        aDestination.InfoCardId = aSource.IC
        aDestination.InfoFieldNodeNumber = aSource.IINODE
        aDestination.InfoFieldId = aSource.II
        aDestination.ItemNumber = aSource.ITEM_NUMBER
        aDestination.IssueLocation = aSource.ISSUE_LOCATION
        aDestination.ComponentSp = aSource.COMPONENT_SP
        aDestination.ComponentMaterialValue = aSource.COMPONENT_SP_VALUE
        aDestination.ComponentSpVersion = aSource.COMPONENT_VERSION
        aDestination.ComponentLocation = aSource.COMPONENT_LOCATION
        aDestination.Quantity = aSource.QUANTITY
        aDestination.Unit = aSource.UOM
        aDestination.ConversionFactor = aSource.CONV_FACTOR
        aDestination.ToUnit = aSource.TO_UNIT
        ' Only the exact text "B" gives NullableBool.True. "N", Nothing or any other code becomes
        ' NullableBool.False, so an unexpected code read here is stored as "N" if the DTO is
        ' mapped back with the reverse overload.
        aDestination.CalculationFlag = If(aSource.CALC_FLAG = "B", NullableBool.True, NullableBool.False)
        aDestination.AssemblyScrap = aSource.ASSEMBLY_SCRAP
        aDestination.ComponentScrap = aSource.COMPONENT_SCRAP
        aDestination.LeadTimeOffset = aSource.LEAD_TIME_OFFSET
        aDestination.ItemCategory = aSource.ITEM_CATEGORY
        aDestination.BomItemType = aSource.BOM_ITEM_TYPE
        aDestination.MinimumQuantity = aSource.MIN_QTY
        aDestination.MaximumQuantity = aSource.MAX_QTY
        aDestination.Code = aSource.CODE
        aDestination.AlternativeGroup = aSource.ALT_GROUP
        aDestination.AlternativePriority = aSource.ALT_PRIORITY
        ' The second "=" is a comparison. Only "1" yields True for costing relevance and bulk
        ' material, so both Nothing and "0" read as False.
        aDestination.RelevencyToCosting = aSource.RELEVENCY_TO_COSTING = "1"
        aDestination.BulkMaterial = aSource.BULK_MATERIAL = "1"
        ' This test is inverted, so anything except "0" counts as fixed. Under VB string
        ' comparison Nothing equals "", so a null FIXED_QTY reads as True here, while a null
        ' BULK_MATERIAL above reads as False. Mapping the DTO back then stores "1".
        aDestination.FixedQuantity = aSource.FIXED_QTY <> "0"
        aDestination.MakeUp = aSource.MAKE_UP
        aDestination.Notes = aSource.NOTES
        aDestination.Yield = aSource.YIELD

    End Sub


    ''' <summary>
    ''' Reverses the item read and fills every column of an item entity from the DTO, including SP,
    ''' version, SP_VALUE, location, alternative, usage, item number and the info card and info
    ''' field ids. MapWithoutIds below is the variant that leaves those columns alone.
    ''' </summary>
    <Log>
    Public Sub [Map](aSource As BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO, ByRef aDestination As RndvBomItem)

        If aDestination Is Nothing Then aDestination = New RndvBomItem

        aDestination.SP = aSource.SP
        aDestination.SP_VERSION = aSource.SP_version
        aDestination.SP_VALUE = aSource.MaterialValue
        aDestination.LO = aSource.Location
        aDestination.ALTERNATIVE = aSource.Alternative
        aDestination.BOM_USAGE = aSource.BomUsage
        aDestination.ITEM_NUMBER = aSource.ItemNumber
        aDestination.ICNODE = aSource.InfoCardNodeNumber
        aDestination.IC = aSource.InfoCardId
        aDestination.IINODE = aSource.InfoFieldNodeNumber
        aDestination.II = aSource.InfoFieldId
        aDestination.COMPONENT_SP = aSource.ComponentSp
        aDestination.COMPONENT_SP_VALUE = aSource.ComponentMaterialValue
        aDestination.COMPONENT_VERSION = aSource.ComponentSpVersion
        aDestination.COMPONENT_LOCATION = aSource.ComponentLocation
        aDestination.QUANTITY = aSource.Quantity
        aDestination.UOM = aSource.Unit
        aDestination.CONV_FACTOR = aSource.ConversionFactor
        aDestination.TO_UNIT = aSource.ToUnit
        ' Any CalculationFlag other than NullableBool.True, including False, is stored as "N". A
        ' flag read as "B" and mapped back unchanged therefore round-trips to "B".
        aDestination.CALC_FLAG = If(aSource.CalculationFlag = NullableBool.True, "B", "N")
        aDestination.ASSEMBLY_SCRAP = aSource.AssemblyScrap
        aDestination.COMPONENT_SCRAP = aSource.ComponentScrap
        aDestination.ISSUE_LOCATION = aSource.IssueLocation
        aDestination.LEAD_TIME_OFFSET = aSource.LeadTimeOffset
        aDestination.ITEM_CATEGORY = aSource.ItemCategory
        aDestination.BOM_ITEM_TYPE = aSource.BomItemType
        aDestination.MIN_QTY = aSource.MinimumQuantity
        aDestination.MAX_QTY = aSource.MaximumQuantity
        aDestination.CODE = aSource.Code
        aDestination.ALT_GROUP = aSource.AlternativeGroup
        aDestination.ALT_PRIORITY = aSource.AlternativePriority
        ' The three Boolean flags are stored as "1" or "0", and anything other than True writes
        ' "0". Because FIXED_QTY is read with a "not 0" test, a value such as "2" that is read
        ' into the DTO comes back as "1".
        aDestination.RELEVENCY_TO_COSTING = If(aSource.RelevencyToCosting = True, "1", "0")
        aDestination.BULK_MATERIAL = If(aSource.BulkMaterial = True, "1", "0")
        aDestination.FIXED_QTY = If(aSource.FixedQuantity = True, "1", "0")
        aDestination.MAKE_UP = aSource.MakeUp
        aDestination.NOTES = aSource.Notes
        aDestination.YIELD = aSource.Yield

    End Sub

    ''' <summary>
    ''' Updates an existing item entity only when the DTO differs from it. It returns True when
    ''' columns were written and False when the row was left as it was. SP, SP_VERSION, SP_VALUE,
    ''' LO, ALTERNATIVE, BOM_USAGE, ITEM_NUMBER, IC/ICNODE, II/IINODE and COMPONENT_VERSION are
    ''' never compared or assigned here.
    ''' </summary>
    <Log>
    Public Function MapWithoutIds(aSource As BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO, ByRef aDestination As RndvBomItem) As Boolean


        If aDestination Is Nothing Then aDestination = New RndvBomItem

        ' Each clause tests one column for a difference. Nullable decimals go through
        ' Utils.CompareNullabelDecimals, whose True result is taken as a difference. Flags are
        ' converted to their stored text before comparing, so CalculationFlag True against
        ' CALC_FLAG "B" counts as equal. OrElse stops at the first difference it finds.
        If aDestination.QUANTITY <> aSource.Quantity OrElse
            aDestination.UOM <> aSource.Unit OrElse
            Utils.CompareNullabelDecimals(aDestination.CONV_FACTOR, aSource.ConversionFactor) OrElse
            aDestination.TO_UNIT <> aSource.ToUnit OrElse
            aDestination.CALC_FLAG <> If(aSource.CalculationFlag = NullableBool.True, "B", "N") OrElse
            Utils.CompareNullabelDecimals(aDestination.ASSEMBLY_SCRAP, aSource.AssemblyScrap) OrElse
            Utils.CompareNullabelDecimals(aDestination.COMPONENT_SCRAP, aSource.ComponentScrap) OrElse
            aDestination.ISSUE_LOCATION <> aSource.IssueLocation OrElse
            Utils.CompareNullabelDecimals(aDestination.LEAD_TIME_OFFSET, aSource.LeadTimeOffset) OrElse
            aDestination.ITEM_CATEGORY <> aSource.ItemCategory OrElse
            aDestination.BOM_ITEM_TYPE <> aSource.BomItemType OrElse
            Utils.CompareNullabelDecimals(aDestination.MIN_QTY, aSource.MinimumQuantity) OrElse
            Utils.CompareNullabelDecimals(aDestination.MAX_QTY, aSource.MaximumQuantity) OrElse
            aDestination.CODE <> aSource.Code OrElse
            aDestination.ALT_GROUP <> aSource.AlternativeGroup OrElse
            aDestination.ALT_PRIORITY <> aSource.AlternativePriority OrElse
            aDestination.RELEVENCY_TO_COSTING <> If(aSource.RelevencyToCosting = True, "1", "0") OrElse
            aDestination.BULK_MATERIAL <> If(aSource.BulkMaterial = True, "1", "0") OrElse
            aDestination.FIXED_QTY <> If(aSource.FixedQuantity = True, "1", "0") OrElse
            aDestination.MAKE_UP <> aSource.MakeUp OrElse
            aDestination.NOTES <> aSource.Notes OrElse
            aDestination.COMPONENT_SP <> aSource.ComponentSp OrElse
            aDestination.COMPONENT_SP_VALUE <> aSource.ComponentMaterialValue OrElse
            aDestination.COMPONENT_LOCATION <> aSource.ComponentLocation Then

            ' Once any single column differs, every compared column is rewritten, not just the
            ' changed one, so the entity ends up matching the DTO on all of these fields.
            aDestination.QUANTITY = aSource.Quantity
            aDestination.UOM = aSource.Unit
            aDestination.CONV_FACTOR = aSource.ConversionFactor
            aDestination.TO_UNIT = aSource.ToUnit
            aDestination.CALC_FLAG = If(aSource.CalculationFlag = NullableBool.True, "B", "N")
            aDestination.ASSEMBLY_SCRAP = aSource.AssemblyScrap
            aDestination.COMPONENT_SCRAP = aSource.ComponentScrap
            aDestination.ISSUE_LOCATION = aSource.IssueLocation
            aDestination.LEAD_TIME_OFFSET = aSource.LeadTimeOffset
            aDestination.ITEM_CATEGORY = aSource.ItemCategory
            aDestination.BOM_ITEM_TYPE = aSource.BomItemType
            aDestination.MIN_QTY = aSource.MinimumQuantity
            aDestination.MAX_QTY = aSource.MaximumQuantity
            aDestination.CODE = aSource.Code
            aDestination.ALT_GROUP = aSource.AlternativeGroup
            aDestination.ALT_PRIORITY = aSource.AlternativePriority
            aDestination.RELEVENCY_TO_COSTING = If(aSource.RelevencyToCosting = True, "1", "0")
            aDestination.BULK_MATERIAL = If(aSource.BulkMaterial = True, "1", "0")
            aDestination.FIXED_QTY = If(aSource.FixedQuantity = True, "1", "0")
            aDestination.MAKE_UP = aSource.MakeUp
            aDestination.NOTES = aSource.Notes
            aDestination.COMPONENT_SP = aSource.ComponentSp
            aDestination.COMPONENT_SP_VALUE = aSource.ComponentMaterialValue
            aDestination.COMPONENT_LOCATION = aSource.ComponentLocation
            ' YIELD is copied along with the rest but is not among the compared columns. A DTO
            ' whose only change is Yield therefore returns False and leaves YIELD at its old
            ' value.
            aDestination.YIELD = aSource.Yield

            Return True
        End If
        ' This is reached only when all compared columns match. No assignment has been made, so
        ' the entity is returned exactly as it came in.
        Return False

    End Function


    ''' <summary>
    ''' Widens an item header DTO into the full item DTO, copying values unchanged because both
    ''' sides already use DTO types. ComponentLocationShortDescription is carried over, but Yield is
    ''' not among the copied fields.
    ''' </summary>
    <Log>
    Friend Sub Map(aSource As BusinessLayer.Interfaces.Model.BillOfMaterialItemHeaderDTO, aDestination As BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO)

        If aDestination Is Nothing Then aDestination = New BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO

        aDestination.SP = aSource.SP
        aDestination.SP_Version = aSource.SP_Version
        aDestination.MaterialValue = aSource.MaterialValue
        aDestination.Location = aSource.Location
        aDestination.Alternative = aSource.Alternative
        aDestination.BomUsage = aSource.BomUsage
        aDestination.ItemNumber = aSource.ItemNumber
        aDestination.InfoCardNodeNumber = aSource.InfoCardNodeNumber
        aDestination.InfoCardId = aSource.InfoCardId
        aDestination.InfoFieldNodeNumber = aSource.InfoFieldNodeNumber
        aDestination.InfoFieldId = aSource.InfoFieldId
        aDestination.ComponentSp = aSource.ComponentSp
        aDestination.ComponentMaterialValue = aSource.ComponentMaterialValue
        aDestination.ComponentSpVersion = aSource.ComponentSpVersion
        aDestination.ComponentLocation = aSource.ComponentLocation
        aDestination.ComponentLocationShortDescription = aSource.ComponentLocationShortDescription
        aDestination.Quantity = aSource.Quantity
        aDestination.Unit = aSource.Unit
        aDestination.ConversionFactor = aSource.ConversionFactor
        aDestination.ToUnit = aSource.ToUnit
        aDestination.CalculationFlag = aSource.CalculationFlag
        aDestination.AssemblyScrap = aSource.AssemblyScrap
        aDestination.ComponentScrap = aSource.ComponentScrap
        aDestination.LeadTimeOffset = aSource.LeadTimeOffset
        aDestination.ItemCategory = aSource.ItemCategory
        aDestination.BomItemType = aSource.BomItemType
        aDestination.MinimumQuantity = aSource.MinimumQuantity
        aDestination.MaximumQuantity = aSource.MaximumQuantity
        aDestination.Code = aSource.Code
        aDestination.AlternativeGroup = aSource.AlternativeGroup
        aDestination.AlternativePriority = aSource.AlternativePriority
        aDestination.RelevencyToCosting = aSource.RelevencyToCosting
        aDestination.BulkMaterial = aSource.BulkMaterial
        aDestination.FixedQuantity = aSource.FixedQuantity
        aDestination.MakeUp = aSource.MakeUp
        aDestination.Notes = aSource.Notes

    End Sub


    ''' <summary>
    ''' Fills an attribute DTO from a material-attribute row. SP and SP_VERSION become the parent id
    ''' and version, AUSEQ becomes the sequence, and AU and AU_VERSION become the attribute id and
    ''' object version.
    ''' </summary>
    <Log>
    Friend Sub Map(aSource As RndvSpAu, aDestination As BusinessLayer.Interfaces.Model.AttributeDTO)

        If aDestination Is Nothing Then aDestination = New BusinessLayer.Interfaces.Model.AttributeDTO

        aDestination.ParentId = aSource.SP
        aDestination.ParentVersion = aSource.SP_VERSION
        aDestination.Sequence = aSource.AUSEQ
        aDestination.ID = aSource.AU
        aDestination.ObjectVersion = aSource.AU_VERSION
        aDestination.Value = aSource.VALUE
        ' RndvAu is the related attribute record. When it is Nothing, both descriptions fall back
        ' to ConvertToString of the AU value, so the DTO still gets display text.
        aDestination.Description = If(aSource.RndvAu IsNot Nothing, aSource.RndvAu.DESCRIPTION, ConvertToString(aSource.AU))
        aDestination.ShortDescription = If(aSource.RndvAu IsNot Nothing, aSource.RndvAu.SHORT_DESC, ConvertToString(aSource.AU))
        ' Format has no fallback taken from the AU value and is set to an empty string when the
        ' related record is absent.
        aDestination.Format = If(aSource.RndvAu IsNot Nothing, aSource.RndvAu.FORMAT, "")

    End Sub

End Class
End Namespace
