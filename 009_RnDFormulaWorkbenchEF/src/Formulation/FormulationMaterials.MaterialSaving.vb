' Persists formulation materials through the Entity Framework session context and keeps their
' change markers up to date. A new material goes through SaveMaterial, which calls
' CreateNewMaterial and then saves each child collection of the DTO one item at a time. An
' existing row goes through UpdateMaterial, which flags a version change, copies the scalar fields
' and passes each child collection to its SaveOrUpdate helper. Recursive helpers walk the DTO's
' Children tree to set request ids or fill in calculation formulas. A separate query looks up an
' image link through a material's specification.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Unit
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.FormulaWorkbench.EF.Factory

Namespace Formulation
    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

        ''' <summary>
        ''' Sets WHAT only when a compared field differs and never clears it, so an earlier marker
        ''' survives an unchanged save. Shared Equals lets Nothing on either side compare without
        ''' throwing. Unit is compared in its main-property form because that form is what gets
        ''' stored.
        ''' </summary>
        Private Sub SetWhatIfRequired(ByRef aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)
            If Not Equals(aMaterialFromDb.QUANTITY, aMaterialDTO.Quantity) OrElse
               Not Equals(aMaterialFromDb.ORDER, aMaterialDTO.Order) OrElse
               Not Equals(aMaterialFromDb.LEVEL, aMaterialDTO.Level) OrElse
               Not Equals(aMaterialFromDb.DESCRIPTION, aMaterialDTO.Description) OrElse
               Not Equals(aMaterialFromDb.UNIT, UnitPropertyHandler.GetUnitMainProperty(aMaterialDTO.Unit)) OrElse
               Not Equals(aMaterialFromDb.IS_MAKEUP, aMaterialDTO.IsMakeUp) Then

                'formulation version want to be changed
                aMaterialFromDb.WHAT = What.FormulationVersionWantToBeChanged.GetDescription()
            End If
        End Sub

        ''' <summary>
        ''' SetWhatIfRequired must run before the assignments below, since it compares the stored
        ''' values with the DTO and would find no difference once they have been overwritten.
        ''' </summary>
        Private Sub UpdateMaterial(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO)
            SetWhatIfRequired(aMaterialFromDb, aMaterialDTO)

            aMaterialFromDb.ORDER = aMaterialDTO.Order
            aMaterialFromDb.PARENT = aMaterialDTO.ParentUniqueId
            aMaterialFromDb.LEVEL = aMaterialDTO.Level
            aMaterialFromDb.MATERIAL_VALUE = aMaterialDTO.MaterialValue
            aMaterialFromDb.DESCRIPTION = aMaterialDTO.Description
            aMaterialFromDb.QUANTITY = aMaterialDTO.Quantity
            aMaterialFromDb.RESCALED_QTY = aMaterialDTO.RescaledQuantity
            aMaterialFromDb.RELATIVE_QTY = aMaterialDTO.RelativeQuantity
            aMaterialFromDb.ROLLEDUP_QTY = aMaterialDTO.RolledupQuantity
            ' The DTO's unit is converted to its main property before storing, the same form
            ' SetWhatIfRequired and CreateNewMaterial use.
            aMaterialFromDb.UNIT = UnitPropertyHandler.GetUnitMainProperty(aMaterialDTO.Unit)
            aMaterialFromDb.IS_MAKEUP = aMaterialDTO.IsMakeUp

            aMaterialFromDb.IS_PINNED = aMaterialDTO.IsPinned

            aMaterialFromDb.ITEM_CHANGED = aMaterialDTO.ItemChanged
            aMaterialFromDb.SP = aMaterialDTO.Specification
            aMaterialFromDb.SP_VERSION = aMaterialDTO.SpecificationVersion

            ' Child collections are reconciled only after the parent row's fields are set, each
            ' through its own helper, which receives both the entity and the DTO.
            Parameters.SaveOrUpdate(aMaterialFromDb, aMaterialDTO)
            CalculatedParameters.SaveOrUpdate(aMaterialFromDb, aMaterialDTO)
            MaterialAttributes.SaveOrUpdate(aMaterialFromDb, aMaterialDTO)
            MaterialComponents.SaveOrUpdateComponentList(aMaterialFromDb, aMaterialDTO)
            MaterialComponents.SaveOrUpdateRolledupComponentList(aMaterialFromDb, aMaterialDTO)
            MaterialPrices.SaveOrUpdate(aMaterialFromDb, aMaterialDTO)
        End Sub

        Private Sub SaveMaterial(ByVal aMaterialDTO As FormulationMaterialDTO)
            Dim lInfoCard As Decimal
            Dim lInfoCardNode As Decimal
            Dim lInfoFieldNode As Decimal

            ' The material row is created first, and its child rows are saved after it.
            CreateNewMaterial(aMaterialDTO)

            If aMaterialDTO.Parameters IsNot Nothing Then
                For Each lParameter In aMaterialDTO.Parameters
                    Parameters.Save(lParameter)
                Next
            End If

            If aMaterialDTO.CalculatedParameters IsNot Nothing Then
                For Each lCalculatedParameter In aMaterialDTO.CalculatedParameters
                    CalculatedParameters.Save(lCalculatedParameter)
                Next
            End If

            If aMaterialDTO.Attributes IsNot Nothing Then
                For Each lAttribute In aMaterialDTO.Attributes
                    MaterialAttributes.Save(lAttribute)
                Next
            End If

            ' The info card values come from the first component whose InfoCard is non-zero and
            ' are then reused for every later component. Components before it get the Decimal
            ' default of 0. For InfoCard values [0, 5, 9], the first component is saved with 0, 0,
            ' 0 and the second and third with 5 and that component's nodes.
            Dim lInfoCardSet As Boolean = False
            If aMaterialDTO.Components IsNot Nothing Then
                ' Sequences are checked and updated in place before the loop, so each
                ' SaveComponent call sees the final sequence numbers.
                SequenceCalculator.VerifyAndUpdateSequences(aMaterialDTO.Components.AsEnumerable, True)
                For Each lComponent In aMaterialDTO.Components
                    If Not lInfoCardSet AndAlso lComponent.InfoCard <> 0 Then
                        lInfoCard = lComponent.InfoCard
                        lInfoCardNode = lComponent.InfoCardNode
                        lInfoFieldNode = lComponent.InfoFieldNode
                        lInfoCardSet = True
                    End If
                    MaterialComponents.SaveComponent(aMaterialDTO, lComponent, lInfoCard, lInfoCardNode, lInfoFieldNode)
                Next
            End If

            ' Only the flag is reset here. Until a rolled-up component with a non-zero InfoCard is
            ' reached, rolled-up components reuse the info card values left over from the
            ' components loop, or 0 if none were set.
            lInfoCardSet = False
            If aMaterialDTO.RolledupComponents IsNot Nothing Then
                SequenceCalculator.VerifyAndUpdateSequences(aMaterialDTO.RolledupComponents.AsEnumerable, True)
                For Each lRolledupComponentDTO In aMaterialDTO.RolledupComponents
                    If Not lInfoCardSet AndAlso lRolledupComponentDTO.InfoCard <> 0 Then
                        lInfoCard = lRolledupComponentDTO.InfoCard
                        lInfoCardNode = lRolledupComponentDTO.InfoCardNode
                        lInfoFieldNode = lRolledupComponentDTO.InfoFieldNode
                        lInfoCardSet = True
                    End If
                    MaterialComponents.SaveRolledupComponent(aMaterialDTO, lRolledupComponentDTO, lInfoCard, lInfoCardNode, lInfoFieldNode)
                Next
            End If

            If aMaterialDTO.Prices IsNot Nothing Then
                For Each lPrice In aMaterialDTO.Prices
                    ' Prices are keyed by the material's request and unique id, not by the
                    ' material entity.
                    MaterialPrices.Save(aMaterialDTO.Request, aMaterialDTO.MaterialUniqueID, lPrice)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Recurses depth-first through Children and changes the DTOs in place. When the formula
        ''' list is Nothing or empty the method returns at once, and the children are not visited
        ''' either.
        ''' </summary>
        Private Sub SyncCalculationFormulas(aMaterial As FormulationMaterialDTO, aCalculationFormulas As List(Of FormulationLayoutDetailFormulaDTO))
            If (aMaterial IsNot Nothing AndAlso Not aCalculationFormulas Is Nothing AndAlso aCalculationFormulas.Any()) Then

                If aMaterial.CalculatedParameters IsNot Nothing Then
                    For Each lCalculatedParam In aMaterial.CalculatedParameters
                        ' An existing formula is never overwritten. Only empty ones are filled,
                        ' from the first layout formula whose symbol matches its parameter.
                        If String.IsNullOrEmpty(lCalculatedParam.CalculationFormula) Then
                            ' When several layout formulas share a ParameterID, FirstOrDefault
                            ' takes the first one in list order.
                            Dim lCalcFormula = aCalculationFormulas.FirstOrDefault(
                                 Function(x) x.ParameterID = lCalculatedParam.ParameterID)
                            If lCalcFormula IsNot Nothing Then
                                lCalculatedParam.CalculationFormula = lCalcFormula.CalculationFormula
                            End If
                        End If
                    Next
                End If

                If aMaterial.Children IsNot Nothing Then
                    For Each lChild In aMaterial.Children
                        SyncCalculationFormulas(lChild, aCalculationFormulas)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' The mapper fills the new entity from the DTO. UNIT and LOG_HS are then overwritten, so
        ''' the mapped values for them do not count.
        ''' </summary>
        Private Sub CreateNewMaterial(aNewMaterialDTO As FormulationMaterialDTO)
            Dim lMaterialFromDb As New RndvFmMat
            lMaterialFromDb = CustomMapper.Map(aNewMaterialDTO, lMaterialFromDb)
            lMaterialFromDb.UNIT = UnitPropertyHandler.GetUnitMainProperty(aNewMaterialDTO.Unit)
            lMaterialFromDb.LOG_HS = DefaultLogHs
            ' AddedByUser takes priority over RefreshedByUser. If neither is set, WHAT keeps
            ' whatever the mapper copied.
            If aNewMaterialDTO.AddedByUser Then
                'New material has been added
                lMaterialFromDb.WHAT = What.NewMaterialHasBeenAdded.GetDescription()
            ElseIf aNewMaterialDTO.RefreshedByUser Then
                'Got Updated From Materials
                lMaterialFromDb.WHAT = What.GotUpdatedFromMaterials.GetDescription()
            End If
            Session.Context.RndvFmMat.AddFast(Session.Context, lMaterialFromDb)
        End Sub

        ''' <summary>
        ''' Walks the tree children-first and sets Request on each material and on its parameters,
        ''' calculated parameters and attributes. Components and prices are not changed here.
        ''' </summary>
        Private Sub UpdateFormulationMaterialRequestId(ByRef aFormulationMaterial As FormulationMaterialDTO, aNewRequestId As Decimal)

            If aFormulationMaterial.Children IsNot Nothing AndAlso
               aFormulationMaterial.Children.Count > 0 Then
                For Each lFormulationMaterialChild In aFormulationMaterial.Children
                    UpdateFormulationMaterialRequestId(lFormulationMaterialChild, aNewRequestId)
                Next
            End If

            aFormulationMaterial.Request = aNewRequestId

            If aFormulationMaterial.Parameters IsNot Nothing AndAlso
               aFormulationMaterial.Parameters.Count > 0 Then
                For Each lFormulationMaterialParameter In aFormulationMaterial.Parameters
                    lFormulationMaterialParameter.Request = aNewRequestId
                Next
            End If

            If aFormulationMaterial.CalculatedParameters IsNot Nothing AndAlso
                aFormulationMaterial.CalculatedParameters.Count > 0 Then
                For Each lFormulationMaterialCalculatedParameter In aFormulationMaterial.CalculatedParameters
                    lFormulationMaterialCalculatedParameter.Request = aNewRequestId
                Next
            End If

            If aFormulationMaterial.Attributes IsNot Nothing AndAlso
               aFormulationMaterial.Attributes.Count > 0 Then
                For Each lFormulationMaterialAttribute In aFormulationMaterial.Attributes
                    lFormulationMaterialAttribute.Request = aNewRequestId
                Next
            End If
        End Sub

        ''' <summary>
        ''' Cross-joins RndvFr with RndvSp and keeps only the specification row that matches the
        ''' DTO's SP and version and that points to this FR and FR_VERSION. It returns the first
        ''' IMG_LINK found, or Nothing if no row matches. The query has no ordering, so when several
        ''' rows match, which one is returned is not fixed.
        ''' </summary>
        Private Function GetFormulationMaterialImageLink(aFormulationMaterial As FormulationMaterialDTO) As String
            Return (From lFr In Session.Context.RndvFr
                    From lSp In Session.Context.RndvSp
                    Where
                        lSp.SP = aFormulationMaterial.Specification AndAlso
                        lSp.SP_VERSION = aFormulationMaterial.SpecificationVersion AndAlso
                        lSp.FR = lFr.FR AndAlso
                        lSp.FR_VERSION = lFr.FR_VERSION
                    Select lFr.IMG_LINK
                   ).FirstOrDefault
        End Function

    End Class

End Namespace
