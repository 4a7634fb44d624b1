Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    ''' <summary>
    ''' The members of BillOfMaterial that its save and read paths call: the header saved from
    ''' its DTO, the items of a header, the removal of items the new bill no longer holds, and the
    ''' component's unit.
    ''' </summary>
    Partial Public Class BillOfMaterial

        ''' <summary>
        ''' A header missing under the new bill's key is added (with the info field's history
        ''' setting); a stored one takes the new bill's values.
        ''' </summary>
        Private Sub UpdateOrCreateBillOfMaterial(aNewBillOfMaterial As BillOfMaterialFullDTO, aOldBillOfMaterial As BillOfMaterialFullDTO, aComparisonResult As ComparisonResult)
            Dim lHeader = Session.Context.RndvBomHeader.FindFast(Session.Context, aNewBillOfMaterial.SP, aNewBillOfMaterial.SP_Version, aNewBillOfMaterial.Location, aNewBillOfMaterial.Alternative, aNewBillOfMaterial.BomUsage, aNewBillOfMaterial.InfoCardNodeNumber, aNewBillOfMaterial.InfoFieldNodeNumber)
            If lHeader Is Nothing Then
                BomAssembler.Map(aNewBillOfMaterial, lHeader)
                SetDefaultValues(lHeader)
                SetAuditMessage(lHeader, What.BomHeaderAdded.GetDescription())
                Session.Context.RndvBomHeader.AddFast(Session.Context, lHeader)
            Else
                BomAssembler.Map(aNewBillOfMaterial, lHeader)
                SetAuditMessage(lHeader, What.BomHeaderUpdated.GetDescription())
            End If
        End Sub

        ''' <summary>
        ''' The items of a header with their attributes (none for no header).
        ''' </summary>
        Public Function GetBomItemsOfBomHeader(aHeader As BillOfMaterialFullDTO, Optional aFetchValueList As Boolean = True) As List(Of BillOfMaterialItemFullDTO)
            Dim lItems As New List(Of BillOfMaterialItemFullDTO)
            If aHeader Is Nothing Then Return lItems
            Dim lSp = aHeader.SP.Value, lVersion = aHeader.SP_Version.Value, lLo = aHeader.Location.Value, lAlternative = aHeader.Alternative.Value
            Dim lUsage = aHeader.BomUsage.Value, lIcNode = aHeader.InfoCardNodeNumber.Value, lIiNode = aHeader.InfoFieldNodeNumber.Value
            For Each lEntity In Session.Context.RndvBomItem.Where(Function(x) x.SP = lSp AndAlso x.SP_VERSION = lVersion AndAlso x.LO = lLo AndAlso x.ALTERNATIVE = lAlternative AndAlso
                                                                      x.BOM_USAGE = lUsage AndAlso x.ICNODE = lIcNode AndAlso x.IINODE = lIiNode).OrderBy(Function(x) x.ITEM_NUMBER).ToList()
                Dim lItem As New BillOfMaterialItemFullDTO()
                BomAssembler.Map(lEntity, lItem)
                lItem.Attributes = GetAttributesOfBomItem(lEntity, aFetchValueList)
                lItems.Add(lItem)
            Next
            Return lItems
        End Function

        ''' <summary>
        ''' Removes the stored items of the old bill that the new one no longer holds; True when
        ''' any was removed.
        ''' </summary>
        Private Function RemoveBomItems(aOldBomItems As ICollection(Of BillOfMaterialItemFullDTO)) As Boolean
            Dim lRemoved As New List(Of RndvBomItem)
            For Each lOldItem In aOldBomItems
                Dim lEntity = Session.Context.RndvBomItem.FindFast(Session.Context, lOldItem.SP, lOldItem.SP_Version, lOldItem.Location, lOldItem.Alternative, lOldItem.BomUsage, lOldItem.ItemNumber, lOldItem.InfoCardNodeNumber, lOldItem.InfoFieldNodeNumber)
                If lEntity Is Nothing Then Continue For
                SetItemAuditMessage(lEntity, What.bomItemHasBeenDeleted.GetDescription())
                lRemoved.Add(lEntity)
            Next
            Session.Context.RndvBomItem.RemoveRange(lRemoved)
            Return lRemoved.Any()
        End Function

        ''' <summary>
        ''' The component specification's material takes the unit of the item that holds it.
        ''' </summary>
        Private Sub SetMaterialUom(aComponentSp As Decimal, aUnit As String)
            Dim lMaterial = GetMaterialOfSpecification(aComponentSp)
            If lMaterial.BASE_UOM <> aUnit Then lMaterial.BASE_UOM = aUnit
        End Sub

        ''' <summary>
        ''' After a frame change: the info field's bill-of-material header layout link (the one
        ''' GetBomHeaderLayout reads) moves to the current version of its layout.
        ''' </summary>
        Public Sub UpdateBomHeaderLayoutToCurrentVersion(aInfoField As SpecificationInfoItemRecord, aHeader As RndvBomHeader)
            Dim lLink = Session.Context.RndvSpIiLy.FirstOrDefault(Function(x) x.SP = aInfoField.SP AndAlso x.SP_VERSION = aInfoField.SP_VERSION AndAlso x.ICNODE = aInfoField.ICNODE AndAlso x.IINODE = aInfoField.IINODE)
            If lLink Is Nothing Then Return
            Dim lVersion = GetActiveLayoutVersion(lLink.LY, -1)
            If lLink.LY_VERSION <> lVersion Then lLink.LY_VERSION = lVersion
        End Sub

        ''' <summary>
        ''' After a frame change: the items of the header take their component specification's
        ''' attributes, keeping the values the items held (GetSpecAttributesWithValues), and are saved.
        ''' </summary>
        Public Sub UpdateBomItemAttributes(aHeader As RndvBomHeader)
            For Each lItem In aHeader.RndvBomItem.ToList()
                Dim lOld = GetAttributesOfBomItem(lItem, False).ToList()
                Dim lNew = GetComponentAttributes(lItem.COMPONENT_SP, lItem.COMPONENT_VERSION, lOld, lItem.SP, lItem.SP_VERSION)
                If lNew IsNot Nothing Then BomItemAttributes.Update(lNew, lOld, lItem)
            Next
        End Sub

        ''' <summary>
        ''' The same for item DTOs (copied items): their attribute lists are replaced.
        ''' </summary>
        Public Sub UpdateBomItemAttributes(aBomItems As List(Of BillOfMaterialItemFullDTO))
            For Each lItem In aBomItems
                Dim lNew = GetComponentAttributes(lItem.ComponentSp, lItem.ComponentSpVersion, If(lItem.Attributes, New List(Of AttributeDTO)).ToList(), lItem.SP, lItem.SP_Version)
                If lNew IsNot Nothing Then lItem.Attributes = lNew
            Next
        End Sub

        ''' <summary>
        ''' The component specification's attributes with the item's values; Nothing when the
        ''' component version is not found.
        ''' </summary>
        Private Function GetComponentAttributes(aComponentSp As Decimal, aComponentVersion As Decimal?, aItemAttributes As List(Of AttributeDTO), aSp As Decimal?, aSpVersion As Decimal?) As List(Of AttributeDTO)
            Dim lSpec = Session.Context.RndvSp.FirstOrDefault(Function(x) x.SP = aComponentSp AndAlso x.SP_VERSION = aComponentVersion)
            If lSpec Is Nothing Then Return Nothing
            Return GetSpecAttributesWithValues(GetAttributesFromSpecification(lSpec), aItemAttributes, aSp, aSpVersion)
        End Function

    End Class
End Namespace
