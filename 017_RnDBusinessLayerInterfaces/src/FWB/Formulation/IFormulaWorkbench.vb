Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace FWB.Formulation
    ''' <summary>
    ''' A formula workbench is addressed by its request id.
    ''' </summary>
    Public Interface IFormulaWorkbench

        ''' <summary>
        ''' Loads full version of Formula Workbench object
        ''' </summary>
        ''' <param name="aRequestId">Id of request to load data for</param>
        Function GetFull(aRequestId As Decimal) As FormulaWorkbenchDTO

        ''' <summary>
        ''' Updates calculations for Material, Part Rows and MeanScaledUp values
        ''' </summary>
        ''' <param name="aNewRequest">Request Data</param>
        Sub UpdateCalculations(aNewRequest As RequestFullDTO)

        ''' <summary>
        ''' Updates the calculation formulas of the info fields of a request
        ''' </summary>
        ''' <param name="aRequest">Request Data</param>
        ''' <param name="aOldInfoCardDTOs">Old info cards of the request</param>
        Sub UpdateInfoFieldCalculationFormulas(aRequest As RequestFullDTO, aOldInfoCardDTOs As List(Of InfoCardFullDTO))

        ''' <summary>
        ''' Updates and saves Formulation properties, formulas and materials
        ''' </summary>
        ''' <param name="aNewRequest">New version of request</param>
        ''' <param name="aOldRequest">Old version of request</param>
        ''' <param name="aRecalculate">Indication for recalculation </param>
        Sub Update(aNewRequest As RequestFullDTO, aOldRequest As RequestFullDTO, Optional aRecalculate As Boolean = True)

        ''' <summary>
        ''' Updates formula workbench inside request
        ''' </summary>
        ''' <param name="aNewRequest">Request Data</param>
        ''' <param name="aOldRequest">Old Request Data</param>
        Sub UpdateMaterials(aNewRequest As RequestFullDTO, aOldRequest As RequestFullDTO)

        ''' <summary>
        ''' Copies formula workbench from source request to destination request
        ''' </summary>
        ''' <param name="aSourceRequestId">Id of request to copy formula workbench from</param>
        ''' <param name="aDestinationRequestId">Id of request to copy formula workbench to</param>
        Function Copy(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As FormulaWorkbenchDTO

        ''' <summary>
        ''' Handles the linkage in the structure tables ( RnDVFmStr 'LEVEL' property ) based on the order 
        ''' of materials in the grid
        ''' </summary>
        ''' <param name="aRequestId">Id of request where the rearrangement was done</param>
        Sub HandleMaterialsDataAfterBuilderSave(aRequestId As Decimal, aAddedMaterials As List(Of Decimal))
    End Interface
End Namespace
