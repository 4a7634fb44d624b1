' Provides the layout lookups and the update entry point of the partial BillOfMaterial business
' object. The layout lookups start from a specification info item, or from an info field
' definition resolved to its active version. They find the matching layout records in
' Session.Context and pass the layout key and version to the Layout object to get the detail rows.
' UpdateBillOfMaterial compares the new and old full DTOs, sends header differences to
' UpdateBillOfMaterialHeader and the item lists to UpdateBillOfMaterialItems, and reports whether
' either one changed something. Every method here carries the Intercept attribute with
' ManufacturingLogger.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Customizations
Imports RnD.BusinessLayer.Interfaces.GenericDocument
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Base
Imports LorriVio.Common
Imports LorriVio.Logger
Imports LorriVio.Common.Entities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Utilities
Imports RnD.BusinessLayer.EF.Belmebex.BomItemGrid


Namespace Specification

    ''' <summary>
    ''' Manage BillOfMaterial
    ''' </summary>
    Partial Public Class BillOfMaterial
        Inherits BusinessObject
        Implements IBillOfMaterial

#Region " Methods "

        ''' <summary>
        ''' Get layout of one bom-header especially an info-item of a bom-header
        ''' </summary>
        <Intercept(GetType(ManufacturingLogger))>
        Public Function GetBomHeaderLayout(aRndvSpIi As SpecificationInfoItemRecord) As RndvLy

            ' Finds the info item layout link by the full four-part key of the info item (SP,
            ' SP_VERSION, ICNODE, IINODE); when several rows match, the first one is used.
            Dim vRndvSpIiLy As SpecificationInfoItemLayoutRecord = Session.Context.RndvSpIiLy.Where(Function(x) x.SP = aRndvSpIi.SP AndAlso x.SP_VERSION = aRndvSpIi.SP_VERSION AndAlso x.ICNODE = aRndvSpIi.ICNODE AndAlso x.IINODE = aRndvSpIi.IINODE).FirstOrDefault
            If vRndvSpIiLy IsNot Nothing Then
                ' The second lookup matches both the layout key and the version stored on the
                ' link, so a link to a version that no longer exists gives Nothing instead of
                ' another version.
                Return Session.Context.RndvLy.FirstOrDefault(Function(x) x.LY = vRndvSpIiLy.LY AndAlso x.VERSION = vRndvSpIiLy.LY_VERSION)
            Else
            End If

            ' Reached when the info item has no layout link, so the caller must handle Nothing.
            Return Nothing
        End Function

        <Intercept(GetType(ManufacturingLogger))>
        Public Function GetLayoutsOfBomHeaderItems(aBomHeader As BillOfMaterialHeaderKeyDTO) As List(Of LayoutHeaderDTO) Implements IBillOfMaterial.GetLayoutsOfBomHeaderItems
            Dim vInfoField As SpecificationInfoItemRecord = Session.Context.RndvSpIi.FindFast(Session.Context, aBomHeader.SP, aBomHeader.SP_Version, aBomHeader.InfoCard, aBomHeader.InfoCardNodeNumber, aBomHeader.InfoFieldNodeNumber)
            Dim vResult As New List(Of LayoutHeaderDTO)

            ' The exception is raised only when the info field, its definition or the link
            ' collection is missing; an existing but empty collection returns an empty list.
            If vInfoField IsNot Nothing AndAlso vInfoField.RndvIe IsNot Nothing AndAlso vInfoField.RndvIe.RndvIeLy IsNot Nothing Then
                For Each vRndvIeLy In vInfoField.RndvIe.RndvIeLy
                    ' The loop variable is copied to a local so that the query lambda captures the
                    ' link of this iteration.
                    Dim vLayoutLink = vRndvIeLy
                    ' Only the first active layout row with LY_TP BomItemList is taken for each
                    ' linked LY, so each link adds at most one header.
                    Dim vRes = Session.Context.RndvLy.Where(Function(x) x.LY = vLayoutLink.LY _
                                                     AndAlso x.ACTIVE = NullableBool.True _
                                                     AndAlso x.LY_TP = LayoutType.BomItemList).Select(CustomMapper.RndvLyHeaders_Dto).FirstOrDefault
                    If vRes IsNot Nothing Then
                        vResult.Add(vRes)
                    End If
                Next
                ' The list keeps the order of the definition's links, and links without an active
                ' BomItemList layout are skipped, so it can be shorter than the link collection.
                Return vResult
            Else
                Throw New BusinessException(GetTranslatedException("InfoFieldDefLayout"))
            End If
        End Function

        '----------------------------------------------


        ''' <summary>
        ''' Get layout detail of BomHeaderItem from the current default layout
        ''' </summary>
        <Intercept(GetType(ManufacturingLogger))>
        Public Function GetBomItemLayoutDetailsOfDefaultLayout(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal) As List(Of LayoutDetailDTO) Implements IBillOfMaterial.GetBomItemLayoutDetailsOfDefaultLayout
            ' The requested version is first turned into the active version, so callers may pass
            ' any version of the info field.
            Dim vInfoFieldVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion)
            Dim vInfoField As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldId, vInfoFieldVersion)

            ' The same path is used as for the header details, but with LayoutType.BomItemList, so
            ' only the item grid layout is chosen.
            Dim vDefaultLayout As RndvLy = GetDefaultLayoutOfInfoFieldDefinition(vInfoField, Common.Enums.LayoutType.BomItemList)
            If vDefaultLayout IsNot Nothing Then
                ' When no default layout exists, the If block has no Return and the function
                ' returns Nothing.
                Return Layout.GetLayoutDetails(vDefaultLayout.LY, vDefaultLayout.VERSION)
            Else
            End If
        End Function

        ''' <summary>
        ''' Get layout detail of BomHeader from the current default layout
        ''' </summary>
        <Intercept(GetType(ManufacturingLogger))>
        Public Function GetBomHeaderLayoutDetailsOfDefaultLayout(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal) As List(Of BomHeaderLayoutDetailDTO) Implements IBillOfMaterial.GetBomHeaderLayoutDetailsOfDefaultLayout
            Dim vInfoFieldVersion As Decimal = VersionValidator.GetActiveVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion)
            Dim vInfoField As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aInfoFieldId, vInfoFieldVersion)

            ' LayoutType.BomHeader selects the header layout; the result comes from
            ' GetBomHeaderLayoutDetails and has its own DTO type.
            Dim vDefaultLayout As RndvLy = GetDefaultLayoutOfInfoFieldDefinition(vInfoField, Common.Enums.LayoutType.BomHeader)
            If vDefaultLayout IsNot Nothing Then
                Return Layout.GetBomHeaderLayoutDetails(vDefaultLayout.LY, vDefaultLayout.VERSION)
            Else
            End If
        End Function

        ''' <summary>
        ''' Update a bill of material
        ''' </summary>
        ''' <param name="aNewBillOfMaterial">new value of the bill of material to update</param>
        ''' <param name="aOldBillOfMaterial">old value of the bill of material to update</param>
        ''' <returns>Flag that define if the object is updated or not</returns>
        <Intercept(GetType(ManufacturingLogger))>
        Public Function UpdateBillOfMaterial(aNewBillOfMaterial As BillOfMaterialFullDTO, aOldBillOfMaterial As BillOfMaterialFullDTO) As Boolean Implements IBillOfMaterial.UpdateBillOfMaterial
            Dim vHasUpdate As Boolean = False

            ' The comparer is built for the BillOfMaterialFullDTO type, and its differences are
            ' passed on so that the header update can use the detected changes.
            Dim vBomComparer As KellermanSoftware.CompareNetObjects.CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(BillOfMaterialFullDTO))
            Dim vBomComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult = vBomComparer.Compare(aNewBillOfMaterial, aOldBillOfMaterial)
            ' Any difference counts as a header update, even one only in BomItems, because the
            ' whole DTO is compared.
            If vBomComparisonResult.Differences.Any Then
                UpdateBillOfMaterialHeader(aNewBillOfMaterial, aOldBillOfMaterial, vBomComparisonResult)
                vHasUpdate = True
            End If

            ' update the material items
            Dim vUpdateBomItemsPosition As Boolean

            Dim vNewBomList As List(Of BillOfMaterialItemFullDTO)

            ' When the new bill or its Location is Nothing, an empty list is passed as the new
            ' items to UpdateBillOfMaterialItems.
            If aNewBillOfMaterial IsNot Nothing AndAlso aNewBillOfMaterial.Location IsNot Nothing Then
                vNewBomList = aNewBillOfMaterial.BomItems
            Else
                vNewBomList = New List(Of BillOfMaterialItemFullDTO)
            End If

            ' A missing old bill is treated the same as one with no items.
            vUpdateBomItemsPosition = UpdateBillOfMaterialItems(vNewBomList, If(aOldBillOfMaterial IsNot Nothing, aOldBillOfMaterial.BomItems, New List(Of BillOfMaterialItemFullDTO)))

            ' This works like vHasUpdate OrElse the item result: a header change with no item
            ' change gives True, and no header change with an item change also gives True.
            UpdateBillOfMaterial = If(vHasUpdate, True, vUpdateBomItemsPosition)

        End Function

        <Intercept(GetType(ManufacturingLogger))>
        Public Sub UpdateBomItemGridLayoutToCurrentVersion(aHeader As RndvBomHeader)

            ' get current version of the layout
            Dim vBomHeaderVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvLy)(aHeader.LY, -1, True)
            ' The value is written only when it differs, so a header already on the returned
            ' version is left as it is; the method does not save the change.
            If aHeader.LY_VERSION <> vBomHeaderVersion.Version Then
                aHeader.LY_VERSION = vBomHeaderVersion.Version
            End If
        End Sub

#End Region


    End Class


End Namespace
