Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace FWB.Formulation
    ''' <summary>
    ''' Calculation triggers each take a dedicated parameters object. The single and remove-single
    ''' variants return FormulationBuilderResultDTO, while remove and move return
    ''' FormulationBuilderResultForAllDTO.
    ''' </summary>
    Public Interface IFormulationBuilder

#Region "Calculations"

        ''' <summary>
        ''' Triggers formula backend calculation
        ''' </summary>
        ''' <param name="aCalculationParameters">Calculation parameters</param>
        Function TriggerCalculations(aCalculationParameters As FormulationBuilderTriggerCalculationsParameters) As FormulationBuilderResultDTO

        ''' <summary>
        ''' Triggers formula backend calculation for all materials for deleted material if requested
        ''' </summary>
        Function TriggerCalculationsOnRemove(aParameters As FormulationBuilderTriggerCalculationsOnRemoveParameters) As FormulationBuilderResultForAllDTO

        ''' <summary>
        ''' Triggers formula backend calculation for all deleted materials after a new formulation(column) is removed
        ''' and return the new mean and quantity for each material
        ''' </summary>
        Function TriggerCalculationsOnRemoveSingle(aParameters As FormulationBuilderTriggerCalculationsOnRemoveSingleParameters) As FormulationBuilderResultDTO

        ''' <summary>
        ''' Triggers formula backend calculation for all materials for moved material if requested
        ''' </summary>
        Function TriggerCalculationsOnMaterialMove(aParameters As FormulationBuilderTriggerCalculationsOnMaterialMoveParameters) As FormulationBuilderResultForAllDTO

#End Region

        ''' <summary>
        ''' Invokes the method in order to load materials for the selected sheet.
        ''' </summary>
        Function LoadFormulationBuilder(aSheetId As Decimal) As FormulationBuilderDTO

        ''' <summary>
        ''' Loads all materials having or not BOM (or BOM above) in correct order
        ''' </summary>
        ''' <param name="aExplosionParameters">explosion parameters used for BOM explosion</param>
        ''' <param name="aMaterials">list of materials that contains parent</param>
        ''' <param name="aParentId">Parent identifier</param>
        ''' <param name="aParentLvl">identifier of parent material in BOM</param>
        Function LoadMaterialWithBOM(aExplosionParameters As RnD.BusinessLayer.Interfaces.Model.BillOfMaterialExplosionParametersDTO,
                                     aMaterials As List(Of FormulationBuilderRowDTO),
                                     aParentId As Decimal?,
                                     aParentLvl As Decimal,
                                     aFormulations As List(Of FormulationBuilderColumnDTO),
                                     aIsLoadAsSpec As Boolean,
                                     aCells As Integer) As FormulationBuilderLoadResultDTO

        ''' <summary>
        ''' Loads the material with all underlaying components without BOM
        ''' </summary>
        ''' <param name="aParent">Parent material</param>
        ''' <param name="aMaterial">Material</param>
        Function LoadMaterialWithoutBOM(aParent As FormulationBuilderRowDTO,
                                        aMaterial As FormulationBuilderRowDTO,
                                        aFormulations As List(Of FormulationBuilderColumnDTO),
                                        aIsLoadAsSpec As Boolean,
                                        aCells As Integer) As FormulationBuilderLoadResultDTO

        ''' <summary>
        ''' Load formula workbench data for grid
        ''' </summary>
        Function LoadFormulaWorkbench(aRequest As Decimal,
                                      aCells As Integer,
                                      aFormulations As List(Of FormulationBuilderColumnDTO)) As FormulationBuilderLoadResultDTO

        ''' <summary>
        ''' Returns generated ID for FormulationBuilderRowDTO object.
        ''' </summary>
        Function GetFormulationBuilderMaterialUniqueID() As Decimal

        ''' <summary>
        ''' Returns generated ID for FormulationBuilderColumnDTO object.
        ''' </summary>
        Function GetFormulationBuilderFormulationUniqueID() As Decimal

        ''' <summary>
        ''' Returns new formulation column masterdata
        ''' </summary>
        Function GetNewFormulationColumn(aSheetId As Decimal, aCells As Integer) As NewFormulationResultDTO

        ''' <summary>
        ''' Loads the sheets
        ''' </summary>
        ''' <param name="aFilter">The filter</param>
        ''' <param name="aTake">Return X number of items</param>
        ''' <param name="aSkip">The number of items to be skipped</param>
        Function GetFormulationBuilderSheets(aFilter As String, aTake As Integer, aSkip As Integer) As FormulationBuilderData

        ''' <summary>
        ''' Takes no arguments and returns a String.
        ''' </summary>
        Function GetAttributeDescription() As String

        ''' <summary>
        ''' Saves formulation builder data
        ''' </summary>
        ''' <param name="aBuilderSaveData">Data from builder to save</param>
        ''' <returns>Recalculation and re-triggering of the server calculations, if the validate parameter is set to true</returns>
        Function Save(aBuilderSaveData As FormulationBuilderSaveDTO) As FormulationBuilderSaveResult

        ''' <summary>
        ''' Saves formulation builder data for a single formula workbench
        ''' </summary>
        ''' <param name="aBuilderSaveData">Data from builder to save</param>
        ''' <param name="aDbMaterials">the list of materials from database</param>
        ''' <param name="aIndex">the index of the current cell from aBuilderSaveData.FormulationBuilderColumn list</param>
        ''' <param name="aToLoadData">dictionary containing for each request a list with materials</param>
        Function SaveFormulaWorkbench(aBuilderSaveData As FormulationBuilderSaveDTO, aDbMaterials As List(Of RndvFmMat), aIndex As Integer, aToLoadData As Concurrent.ConcurrentDictionary(Of Decimal, List(Of decimal))) As FormulaWorkbenchSaveResult

    End Interface
End Namespace
