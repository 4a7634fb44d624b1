' Supplies the specification-specific steps that the generic info-field base class calls while
' building info-field DTOs: mapping records, loading parameter spec sets, spreadsheets, formulas,
' component lists, bills of material and attached documents, mostly by handing off to other
' specification helpers. The component-list and bill-of-material setters fill the DTO passed by
' reference, using the card's SP, SP_VERSION and node keys. GetBillOfMaterial builds a header with
' its items, material value and planned effective date, then stamps it with the six keys it was
' called with.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports AutoMapper
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.ComponentList
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification
    Partial Public Class SpecificationInfoField
        Inherits BusinessLayer.EF.Base.InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
        Implements ISpecificationInfoField, IComparable

#Region "External functionality"
        Protected Overrides Function MapToDTO(ByVal aInfoField As SpecificationInfoItemRecord) As RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO
            Return SpecificationInfoFieldAssambler.Map(aInfoField)
        End Function
        Protected Overrides Function GetParameterSpecSet(ByVal aInfoField As InfoFieldFullDTO) As List(Of ParameterPPSGFullDTO)
            ' ParentId and ParentVersion must both be set, because reading Value on an empty
            ' nullable throws.
            Return SpecificationPPSG.GetAll(aInfoField.ParameterSpecSetGrid, aInfoField.ParentId.Value, aInfoField.ParentVersion.Value, False).ToList
        End Function
        Protected Overrides Function MapInfoFieldToPpsgGrid(ByVal aInfoField As SpecificationInfoItemRecord) As PPSGGridFullDTO
            Return ParameterSpecSetAssembler.Map(aInfoField)
        End Function
        Protected Overrides Function GetSpreadSheet(ByVal aInfoField As SpecificationInfoItemRecord) As SpreadSheetDTO
            Return SpreadSheetInfoField.GetSpreadSheet(aInfoField)
        End Function
        Protected Overrides Sub PopulateAdditionalInfoFieldProperties(ByVal aInfoFieldList As List(Of InfoFieldFullDTO))
            SpecificationInfoCard.PopulateAdditionalInfofieldProperties(aInfoFieldList)
        End Sub
        Protected Overrides Sub FillValueList(ByVal aInfoFieldList As List(Of InfoFieldFullDTO))
            SpecificationInfoCard.FillValueList(aInfoFieldList)
        End Sub
        Protected Overrides Function GetCalculationFormulas(ByVal aInfoFieldDTO As InfoFieldFullDTO) As List(Of CalculationFormulaDTO)
            Return InfoFieldFormulas.GetAll(aInfoFieldDTO).ToList
        End Function
        Protected Overrides Sub SetComponentListInformation(ByRef aSpecInfoFieldDTO As InfoFieldFullDTO, ByVal aSpecInfoCard As SpecificationInfoCardRecord, ByVal aSpecInfoField As SpecificationInfoItemRecord)
            ' Layout is the LY of the first layout row linked to the item, or the type's default
            ' when none is linked.
            aSpecInfoFieldDTO.ComponentList = New ComponentListFullDTO() With {
                .Layout = aSpecInfoField.RndvIe.RndvIeLy.Select(Function(x) x.LY).FirstOrDefault()}
            aSpecInfoFieldDTO.ComponentList.Format = aSpecInfoFieldDTO.Format
            ' This lookup depends on Layout being set by the initializer above, so the order of
            ' these steps matters.
            aSpecInfoFieldDTO.ComponentList.LayoutDetails = Layout.GetLayoutDetailsBasedOnId(aSpecInfoFieldDTO.ComponentList.Layout)
            aSpecInfoFieldDTO.ComponentList.Components = InfoFieldComponentList.GetComponentList(aSpecInfoCard.SP, aSpecInfoCard.SP_VERSION, aSpecInfoCard.ICNODE, aSpecInfoFieldDTO)
        End Sub
        Protected Overrides Sub SetBomInformation(ByRef aSpecInfoFieldDTO As InfoFieldFullDTO, ByVal aSpecInfoCard As SpecificationInfoCardRecord, ByVal aSpecInfoField As SpecificationInfoItemRecord, Optional ByVal aFetchValueList As Boolean = True)
            Dim vBillOfMaterial = GetBillOfMaterial(aSpecInfoCard.SP, aSpecInfoCard.SP_VERSION, aSpecInfoCard.IC, aSpecInfoCard.ICNODE, aSpecInfoField.II, aSpecInfoField.IINODE, aFetchValueList)
            ' Editing is enabled only when ComputedAllowModify equals AllowModify.Yes; any other
            ' setting leaves the grid read-only.
            vBillOfMaterial.EnableEditing = aSpecInfoFieldDTO.ComputedAllowModify = AllowModify.Yes
            ' GridHeight is DisplayRows less a fixed 190, so 500 display rows give 310; values
            ' under 190 give a negative height.
            vBillOfMaterial.GridHeight = aSpecInfoFieldDTO.DisplayRows - 190

            ' Format, both layouts and the plant are applied before the bill is attached to the
            ' DTO.
            SetFormat(vBillOfMaterial, aSpecInfoFieldDTO.Format)
            SetBomHeaderLayout(aSpecInfoField, vBillOfMaterial)
            SetBomItemGridLayout(aSpecInfoField, vBillOfMaterial)
            InitializePlant(vBillOfMaterial)
            aSpecInfoFieldDTO.BillOfMaterial = vBillOfMaterial
        End Sub
        Friend Overrides Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional ByVal aHeadersOnly As Boolean = False)
            ' The link record is found by parent id, parent version, info card, card node and
            ' field node.
            Dim vRndvInfoField = Me.Session.Context.RndvSpIi.FindFast(Me.Session.Context, lInfoFieldDto.ParentId, lInfoFieldDto.ParentVersion, lInfoFieldDto.InfoCard, lInfoFieldDto.InfoCardNodeNumber, lInfoFieldDto.InfoFieldNodeNumber)
            Dim vDocumentList = New List(Of DocumentDTO)
            Dim vDocumentHeaders = New List(Of DocumentHeaderDTO)

            If vRndvInfoField IsNot Nothing AndAlso vRndvInfoField.RndvSpIiDc IsNot Nothing Then
                For Each vItem As RndvSpIiDc In vRndvInfoField.RndvSpIiDc
                    Dim vAssignedDocument = Document.GetAssignedDocument(vItem.DC, vItem.DC_VERSION)
                    ' A linked document that cannot be resolved is skipped without error.
                    If vAssignedDocument Is Nothing Then
                    Else

                        ' Headers-only mode fills only DocumentHeaders and leaves Documents empty,
                        ' while the normal mode does the reverse.
                        If aHeadersOnly = True Then
                            Dim vDocumentHeader = Mapper.Map(Of DocumentDTO, DocumentHeaderDTO)(vAssignedDocument)
                            vDocumentHeaders.Add(vDocumentHeader)
                        Else
                            vDocumentList.Add(vAssignedDocument)
                        End If
                    End If
                Next
            End If
            ' Both lists are always assigned, empty when nothing is linked, and sorted by
            ' Description.
            lInfoFieldDto.Documents = vDocumentList.OrderBy(Function(x) x.Description).ToList
            lInfoFieldDto.DocumentHeaders = vDocumentHeaders.OrderBy(Function(x) x.Description).ToList
        End Sub
#End Region

#Region "Internal functionality"
        Public Function GetBillOfMaterial(ByVal aSp As Decimal, ByVal aSpVersion As Decimal, ByVal aIc As Decimal, ByVal aIcNode As Decimal, ByVal aIi As Decimal, ByVal aIiNode As Decimal, Optional ByVal aFetchValueList As Boolean = True) As BillOfMaterialFullDTO Implements ISpecificationInfoField.GetBillOfMaterial
            Dim vBillOfMaterialHeader = BoM.GetBomHeader(aSp, aSpVersion, aIc, aIcNode, aIi, aIiNode)
            ' Items are requested before the null check below, so this call receives the header
            ' even when no header was found.
            Dim vBomItemDtoList = BoM.GetBomItemsOfBomHeader(vBillOfMaterialHeader, aFetchValueList)

            ' When no header exists, an empty DTO is created so the items, material data and keys
            ' can still be returned.
            If vBillOfMaterialHeader Is Nothing Then vBillOfMaterialHeader = New BillOfMaterialFullDTO()
            vBillOfMaterialHeader.BomItems = vBomItemDtoList

            ' Takes the first SP row matching the specification and version; only SP_VALUE and
            ' EFFECTIVE_FROM of the projected columns are used below.
            Dim vMaterialVersion = (From x In Session.Context.RndvSp.Include("RndvSpContext").Include("RndvMaterial") Where x.SP = aSp AndAlso x.SP_VERSION = aSpVersion Select x.SP_VALUE, x.EFFECTIVE_FROM, x.RndvSpContext.RndvMaterial.MA_SOURCE, x.RndvSpContext.RndvMaterial.BASE_UOM).FirstOrDefault


            ' The null-conditional leaves MaterialValue and PlannedEffectiveDate empty when no
            ' specification row matched.
            vBillOfMaterialHeader.MaterialValue = vMaterialVersion?.SP_VALUE
            vBillOfMaterialHeader.PlannedEffectiveDate = vMaterialVersion?.EFFECTIVE_FROM

            ' The keys are always overwritten from the arguments, whatever the stored header held.
            vBillOfMaterialHeader.SP = aSp
            vBillOfMaterialHeader.SP_Version = aSpVersion
            vBillOfMaterialHeader.InfoCard = aIc
            vBillOfMaterialHeader.InfoCardNodeNumber = aIcNode
            vBillOfMaterialHeader.InfoField = aIi
            vBillOfMaterialHeader.InfoFieldNodeNumber = aIiNode


            Return vBillOfMaterialHeader
        End Function
#End Region
    End Class
End Namespace
