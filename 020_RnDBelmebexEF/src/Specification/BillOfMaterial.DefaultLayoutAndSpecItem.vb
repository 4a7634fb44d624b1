' Builds bill-of-material data from specifications: it picks the active layout for an info field
' definition, and it fills a new BOM item DTO from a BOM header, a parent spec and a component
' spec. The layout lookup tries, in order, a layout linked to the info field, then a layout named
' in a preference, then any active bill-of-material item-list layout. Item building draws on the
' component's material and its per-location data for the header's location. It also uses the info
' field definition of the header's info-card node, which supplies the number format for the string
' quantities.
Option Strict On
Imports DbEntry = RnD.Model.EF
Imports ClassEntity = RnD.BusinessLayer.EF

Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Material
Imports RnD.BusinessLayer.EF

Namespace Specification
    Partial Public Class BillOfMaterial
        Inherits ClassEntity.Base.BusinessObject

        ''' <summary>
        ''' get default layout of infofielddefinition(UiLy(U) only)
        ''' </summary>
        Public Function GetDefaultLayoutOfInfoFieldDefinition(ByVal aRndvIe As DbEntry.RndvIe, ByVal aLayoutType As LayoutType) As DbEntry.RndvLy
            ' The link is matched against the layout that Layout reports as the info-field default
            ' for the requested layout type. Only the first matching link is used.
            Dim lRndvIeLy = aRndvIe.RndvIeLy.Where(Function(x) x.LY = Me.Layout.GetDefaultLayoutOfInfoField(aLayoutType)).FirstOrDefault()

            Dim lRndvLy As DbEntry.RndvLy
            If lRndvIeLy Is Nothing Then
                Try
                    ' The preference key depends on the layout type: "bomitemlistLy" for
                    ' BomItemList and "bomheaderLy" for every other type.
                    Dim lLayoutHeader = Me.Layout.GetLayoutDefinitionFromPreference("us", If(aLayoutType = LayoutType.BomItemList, "bomitemlistLy", "bomheaderLy"))
                    ' An exception from the preference lookup or from reading ID.Value is caught
                    ' below. If the preferred layout is not active, no exception occurs and the
                    ' result is Nothing.
                    lRndvLy = (From x In Me.Session.Context.RndvLy
                            Where x.LY = lLayoutHeader.ID.Value AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault
                Catch ex As Exception
                    ' Takes the first active layout with LY_TP BomItemList, without regard to the info
                    ' field.
                    lRndvLy = (From x In Me.Session.Context.RndvLy Where x.LY_TP = LayoutType.BomItemList AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault
                End Try
            Else
                ' A linked layout is returned only while it is active. An inactive link yields
                ' Nothing, with no fallback.
                lRndvLy = (From x In Me.Session.Context.RndvLy Where x.LY = lRndvIeLy.LY AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault
            End If
            Return lRndvLy
        End Function

        Private Function GetBomItemFromSpecs(ByVal aBomHeader As BillOfMaterialHeaderKeyDTO, ByVal aParentSpec As DbEntry.RndvSp, ByVal aComponentSpec As DbEntry.RndvSp) As BillOfMaterialItemFullDTO
            Dim lComponentMaterial = GetMaterialOfSpecification(aComponentSpec.SP)

            ' Comparing a nullable location can yield Nothing. The If turns that into False, so
            ' rows with a null location never match.
            Dim lComponentMaterialLo = lComponentMaterial.RndvMaterialLo.Where(Function(x) If(x.LO = aBomHeader.Location, False)).FirstOrDefault

            ' This finds the info field definition stored at the header's spec, version, card node
            ' and field node. Its FORMAT drives the string formatting further down.
            Dim lComponentInfoIe = (From x In Me.Session.Context.RndvSpIi _
                Where x.SP = aBomHeader.SP.Value _
                AndAlso x.SP_VERSION = aBomHeader.SP_Version.Value _
                AndAlso x.ICNODE = aBomHeader.InfoCardNodeNumber.Value _
                AndAlso x.IINODE = aBomHeader.InfoFieldNodeNumber.Value Select x.RndvIe).FirstOrDefault

            Dim lBomItem = New BillOfMaterialItemFullDTO
            lBomItem.SP = aBomHeader.SP
            lBomItem.SP_Version = aBomHeader.SP_Version
            ' The material values come from different specs: the parent spec fills MaterialValue
            ' and the component spec fills ComponentMaterialValue.
            lBomItem.MaterialValue = aParentSpec.SP_VALUE
            lBomItem.Location = aBomHeader.Location
            lBomItem.Alternative = aBomHeader.Alternative
            lBomItem.BomUsage = aBomHeader.BomUsage
            lBomItem.ItemNumber = 0
            lBomItem.InfoCardId = aBomHeader.InfoCard
            lBomItem.InfoCardNodeNumber = aBomHeader.InfoCardNodeNumber
            lBomItem.InfoFieldId = aBomHeader.InfoField
            lBomItem.InfoFieldNodeNumber = aBomHeader.InfoFieldNodeNumber
            lBomItem.Quantity = lComponentMaterial.BASE_QUANTITY
            lBomItem.Unit = Me.UnitPropertyHandler.GetTranslatedUnit(lComponentMaterial.BASE_UOM)
            lBomItem.ConversionFactor = lComponentMaterial.BASE_CONV_FACTOR
            lBomItem.ToUnit = lComponentMaterial.BASE_TO_UNIT
            ' This zero is a default. It is replaced below when location data exists for the
            ' component material.
            lBomItem.AssemblyScrap = 0
            lBomItem.MinimumQuantity = 0
            lBomItem.MaximumQuantity = 0
            lBomItem.ComponentSp = aComponentSpec.SP
            lBomItem.ComponentLocation = aBomHeader.Location.Value
            lBomItem.ComponentMaterialValue = aComponentSpec.SP_VALUE
            lBomItem.ComponentSpVersion = aComponentSpec.SP_VERSION
            lBomItem.ComponentDescription = aComponentSpec.DESCRIPTION
            If lComponentMaterialLo IsNot Nothing Then
                lBomItem.IssueLocation = lComponentMaterialLo.ISSUE_LOCATION
                lBomItem.AssemblyScrap = lComponentMaterialLo.ASSEMBLY_SCRAP
                lBomItem.ComponentScrap = lComponentMaterialLo.COMPONENT_SCRAP
                lBomItem.LeadTimeOffset = lComponentMaterialLo.LEAD_TIME_OFFSET
                ' An item category of Nothing falls back to "L", the same value used when no
                ' location data exists.
                lBomItem.ItemCategory = If(lComponentMaterialLo.ITEM_CATEGORY, "L")
                ' These flags are stored as strings. Any non-null value other than "0" counts as
                ' True, so "1" gives True, while "0" or Nothing gives False.
                lBomItem.RelevencyToCosting = lComponentMaterialLo.RELEVENCY_TO_COSTING IsNot Nothing AndAlso lComponentMaterialLo.RELEVENCY_TO_COSTING <> "0"
                lBomItem.BulkMaterial = lComponentMaterialLo.BULK_MATERIAL IsNot Nothing AndAlso lComponentMaterialLo.BULK_MATERIAL <> "0"
            Else
                lBomItem.ItemCategory = "L"
                lBomItem.RelevencyToCosting = False
                lBomItem.BulkMaterial = False
            End If
            lBomItem.AlternativePriority = 1
            lBomItem.MakeUp = NullableBool.Undefined
            lBomItem.FixedQuantity = False
            lBomItem.Notes = ""
            lBomItem.Yield = 100

            ' The string fields are filled only when an info field definition was found; otherwise
            ' they stay unassigned. ConversionQuantity is not set in this method, so its string
            ' depends on the DTO's own value.
            If lComponentInfoIe IsNot Nothing Then
                lBomItem.Format = lComponentInfoIe.FORMAT
                lBomItem.StringQuantity = If(lBomItem.Quantity.HasValue, Me.ValueFormatter.FormatResult(lBomItem.Quantity, Nothing, lBomItem.Format).StringValue, Nothing)
                lBomItem.StringConversionFactor = If(lBomItem.ConversionFactor.HasValue, Me.ValueFormatter.FormatResult(lBomItem.ConversionFactor, Nothing, lBomItem.Format).StringValue, Nothing)
                lBomItem.StringConversionQuantity = If(lBomItem.ConversionQuantity.HasValue, Me.ValueFormatter.FormatResult(lBomItem.ConversionQuantity, Nothing, lBomItem.Format).StringValue, Nothing)
                lBomItem.StringMinimumQuantity = If(lBomItem.MinimumQuantity.HasValue, Me.ValueFormatter.FormatResult(lBomItem.MinimumQuantity, Nothing, lBomItem.Format).StringValue, Nothing)
                lBomItem.StringMaximumQuantity = If(lBomItem.MaximumQuantity.HasValue, Me.ValueFormatter.FormatResult(lBomItem.MaximumQuantity, Nothing, lBomItem.Format).StringValue, Nothing)
                ' Component scrap is formatted with the fixed format "F.2" rather than the info
                ' field's format.
                lBomItem.StringComponentScrap = If(lBomItem.ComponentScrap.HasValue, Me.ValueFormatter.FormatResult(lBomItem.ComponentScrap, Nothing, "F.2").StringValue, Nothing)
            End If

            ' The attributes come from the component spec, not from the parent spec.
            lBomItem.Attributes = GetAttributesFromSpecification(aComponentSpec)
            lBomItem.Attributes.ToList.ForEach(Sub(x)
                                               End Sub)
            Return lBomItem
        End Function

    End Class

End Namespace
