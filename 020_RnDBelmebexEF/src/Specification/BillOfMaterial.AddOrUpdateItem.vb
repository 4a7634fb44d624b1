' Adds a bill-of-material item to the data context or updates the matching one, and returns
' whether the context needs saving. The item is looked up by its full key of specification,
' version, location, alternative, usage, item number and info-card and info-field node numbers. A
' new item may also create a plant entry on its component's material. Both paths then normalise
' the units, push the unit to the component specification and update the item's attributes. Saving
' is left to the caller.
Imports System.ComponentModel.Composition
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Security
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Model.EF
Imports RnD.Belmebex.EF.ModelAssemblers
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial

Namespace Specification

    Partial Public Class BillOfMaterial
        Inherits BusinessObject
        Implements IBillOfMaterial

#Region "Methods"

        Private Function AddOrUpdateBomItem(aNewBomItem As BillOfMaterialItemFullDTO, aOldBomItem As BillOfMaterialItemFullDTO) As Boolean
            Dim shouldSaveContext As Boolean = False

            ' No need of assigning Id's
            Dim existingBomItem = Session.Context.RndvBomItem.FindFast(Session.Context, aNewBomItem.SP, aNewBomItem.SP_Version, aNewBomItem.Location, aNewBomItem.Alternative, aNewBomItem.BomUsage, aNewBomItem.ItemNumber, aNewBomItem.InfoCardNodeNumber, aNewBomItem.InfoFieldNodeNumber)

            Dim spHeader = Session.Context.RndvSp.FindFast(Session.Context, aNewBomItem.SP, aNewBomItem.SP_Version)

            Dim spUnit As String = aNewBomItem.Unit

            ' add missing BomItem
            If IsNothing(existingBomItem) Then
                ' The component's material is needed only for the plant check below.
                Dim material = GetMaterialOfSpecification(aNewBomItem.ComponentSp)

                Dim dbBomItem = New RndvBomItem()
                ' Map copies the DTO fields, but UOM and TO_UNIT are then replaced by their
                ' main-property form.
                BomAssembler.Map(aNewBomItem, dbBomItem)
                spUnit = UnitPropertyHandler.GetUnitMainProperty(aNewBomItem.Unit)
                dbBomItem.UOM = spUnit
                dbBomItem.TO_UNIT = UnitPropertyHandler.GetUnitMainProperty(aNewBomItem.ToUnit)
                SetItemAuditMessage(dbBomItem, What.ADD_BOM_ITEM.GetDescription())
                ' The row is only added to the context here; nothing is saved.
                Session.Context.RndvBomItem.AddFast(Session.Context, dbBomItem)

                ' The component's material needs an entry for the item's plant. Only "ELRIVEL"
                ' materials get one created here; any other source raises an error.
                If Not material.RndvMaterialLo.Where(Function(item) item.LO = aNewBomItem.Location).Any Then
                    ' Location.Value requires the item to have a location. The plant record
                    ' supplies the description used in both the error text and the audit
                    ' parameters.
                    Dim lo = Session.Context.RndvLo.FindFast(Session.Context, aNewBomItem.Location.Value)
                    If material.MA_SOURCE <> "ELRIVEL" Then
                        Throw New BusinessException(String.Format(GetTranslatedException("BomItemCannotBeAddedNoPlantAssigned"), material.MA_VALUE, material.MA_SOURCE, lo.SHORT_DESC))
                    End If

                    ' The new plant entry starts as not costing-relevant and not bulk, with blank
                    ' item category and scrap-sync values.
                    Dim materialLO As New RndvMaterialLo With {.MA = material.MA, .LO = aNewBomItem.Location.Value, .RELEVENCY_TO_COSTING = "0", .BULK_MATERIAL = "0", .ITEM_CATEGORY = " ", .COMPONENT_SCRAP_SYNC = " "}

                    materialLO.WHAT = What.ADD_MATERIAL_LO.GetDescription
                    Dim parameters = New Dictionary(Of String, Object) From {
                                   {"LO_SHORT_DESC", lo.SHORT_DESC},
                                   {"MA_MA_VALUE", material.MA_VALUE}
                               }
                    ' The audit text is filled from the plant description and material value.
                    materialLO.SetAuditWhatDescription(materialLO.WHAT, Session, Nothing, parameters)
                    material.RndvMaterialLo.Add(materialLO)
                End If

                ' The attribute update below must target the newly added row.
                existingBomItem = dbBomItem
                shouldSaveContext = True
            Else
                ' The Boolean returned by MapWithoutIds becomes the save flag for updates.
                shouldSaveContext = BomAssembler.MapWithoutIds(aNewBomItem, existingBomItem)
                spUnit = UnitPropertyHandler.GetUnitMainProperty(aNewBomItem.Unit)
                existingBomItem.UOM = spUnit
                existingBomItem.TO_UNIT = UnitPropertyHandler.GetUnitMainProperty(aNewBomItem.ToUnit)
                SetItemAuditMessage(existingBomItem, What.UPDATE_BOM_ITEM.GetDescription())
            End If

            ' set same unit to component sp as parent
            SetMaterialUom(aNewBomItem.ComponentSp, spUnit)

            'Update attributes
            Dim attributeChanged = BomItemAttributes.Update(aNewBomItem.Attributes, If(IsNothing(aOldBomItem), New List(Of AttributeDTO), aOldBomItem.Attributes), existingBomItem)

            ' Without an old item, attributes are compared against an empty list. True means the
            ' caller must save the context.
            Return shouldSaveContext Or attributeChanged
        End Function

#End Region
    End Class

End Namespace
