' Declares the contract for building, editing, calculating and saving the material tree of a
' formulation for a request. Most operations come as overload pairs: one works from a request id
' with a FormulationLayoutDTO and FormulationBomHeaderDTO, the other from a RequestFullDTO with an
' optional parent material id that defaults to -1. Edits act on a parent FormulationMaterialDTO
' and one of its children. Calculations can be switched off and on, and results come back as
' FwbCalculationsResultsDTO. Auto persistence of changes is a flag with a setter and a getter.
Imports RnD.Common.Enums
Imports RnD.Common.Model
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace FWB.Formulation
    Public Interface IFormulationMaterials
        ''' <summary>
        ''' Returns one FormulationMaterialDTO for the request, the type UpdateMaterials takes as a
        ''' root; the Flat variant below returns a list of the same DTO type.
        ''' </summary>
        Function GetFormulationMaterials(ByVal aRequestId As Decimal) As FormulationMaterialDTO
        Function GetFormulationMaterialsFlat(ByVal aRequestId As Decimal) As List(Of FormulationMaterialDTO)

        Function CopyFormulationMaterial(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As FormulationMaterialDTO
        Function GetFormulationMaterialUniqueID() As Decimal
        ''' <summary>
        ''' Batch form of GetFormulationMaterialUniqueID: takes a count and returns a list of
        ''' decimal ids instead of one.
        ''' </summary>
        Function GetFormulationMaterialUniqueIDs(aCount As Integer) As List(Of Decimal)
        Function GetPlantLocationTypeID() As Decimal

        ''' <summary>
        ''' Layout-context overload; aSyncMaterial defaults to Nothing, the same optional argument
        ''' BuildFormulation and CreateMaterial accept in this context.
        ''' </summary>
        Function LoadDataForFormulationMaterial(aMaterial As FormulationMaterialDTO, ByVal aCurrentLayout As FormulationLayoutDTO, ByVal aFormulationBomHeader As FormulationBomHeaderDTO, Optional aSyncMaterial As FormulationMaterialDTO = Nothing) As FormulationMaterialDTO

        ''' <summary>
        ''' Request-context overload; callers that omit aParentMaterialId pass -1, the same default
        ''' used by BuildFormulation and CreateMaterial in this context.
        ''' </summary>
        Function LoadDataForFormulationMaterial(ByVal aRequest As RequestFullDTO, ByVal aMaterial As FormulationMaterialDTO, Optional ByVal aParentMaterialId As Decimal = -1) As FormulationMaterialDTO

        Function SaveToSpecification(aMaterial As FormulationMaterialDTO, ByVal aFormulationHeader As FormulationBomHeaderDTO) As Boolean
        Sub RemoveMaterial(ByVal aRequest As RequestFullDTO, ByVal aParentMaterial As FormulationMaterialDTO, ByVal aMaterialToRemove As FormulationMaterialDTO)
        ''' <summary>
        ''' aAt defaults to -1 and aDoLoadData defaults to True, so a caller must pass False
        ''' explicitly to skip loading.
        ''' </summary>
        Sub AddMaterial(ByVal aRequest As RequestFullDTO, ByVal aCurrentLayout As FormulationLayoutDTO, ByVal aParentMaterial As FormulationMaterialDTO, ByVal aMaterialToAdd As FormulationMaterialDTO, Optional aAt As Integer = -1, Optional ByVal aDoLoadData As Boolean = True)
        ''' <summary>
        ''' Overload that identifies the new material by a string value and an optional version
        ''' instead of a DTO; aAt defaults to -1 as in the DTO overload.
        ''' </summary>
        Sub AddMaterial(ByVal aRequest As RequestFullDTO, ByVal aCurrentLayout As FormulationLayoutDTO, ByVal aParentMaterial As FormulationMaterialDTO, ByVal aMaterialValue As String, Optional ByVal aVersion As Nullable(Of Decimal) = Nothing, Optional aAt As Integer = -1) 'Adds a material or a component to the FWB

        ''' <summary>
        ''' Paired with EnableCalculations; the interface offers no query for the current state, so
        ''' the caller has to track whether it disabled calculations.
        ''' </summary>
        Sub DisableCalculations()
        Sub EnableCalculations()

        ''' <summary>
        ''' aAlternative and aUsage default to Decimal.Zero when omitted.
        ''' </summary>
        Sub InitializeFromulationLocationAndHeader(ByVal aRequest As RequestFullDTO, ByVal aPlantId As Decimal, Optional ByVal aAlternative As Decimal = Decimal.Zero, Optional ByVal aUsage As Decimal = Decimal.Zero)

        ''' <summary>
        ''' Receives both the new and the old root for the request, unlike
        ''' UpdateCalculatedParameters, which takes only the new root.
        ''' </summary>
        Sub UpdateMaterials(ByVal aRequestId As Decimal, ByVal aNewRootMaterial As FormulationMaterialDTO, ByVal aOldRootMaterial As FormulationMaterialDTO)

        Sub UpdateCalculatedParameters(ByVal aRequestId As Decimal, ByVal aNewRootMaterial As FormulationMaterialDTO)

        ''' <summary>
        ''' Layout-context overload; the formulation BOM header and sync material are optional here
        ''' but required or absent in the request-context overload below.
        ''' </summary>
        Function BuildFormulation(ByVal aRequestId As Decimal, ByVal aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, ByVal aCurrentLayout As FormulationLayoutDTO, Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing, Optional aSyncMaterial As FormulationMaterialDTO = Nothing) As FormulationMaterialDTO
        Function BuildFormulation(ByVal aRequest As RequestFullDTO, ByVal aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, Optional ByVal aParentMaterialId As Decimal = -1) As FormulationMaterialDTO

        ''' <summary>
        ''' Layout-context overload; a specification id and version pair is required, while the BOM
        ''' header, formulation BOM header and sync material default to Nothing.
        ''' </summary>
        Function CreateMaterial(aRequestId As Decimal, aSpecificationId As Decimal, aSpecVersion As Decimal, ByVal aCurrentLayout As FormulationLayoutDTO, Optional aBomHeader As BillOfMaterialHeaderDTO = Nothing, Optional aFormulationBomHeader As FormulationBomHeaderDTO = Nothing, Optional aSyncMaterial As FormulationMaterialDTO = Nothing) As FormulationMaterialDTO
        Function CreateMaterial(aRequest As RequestFullDTO, aSpecificationId As Decimal, aSpecVersion As Decimal, aBomHeader As BillOfMaterialHeaderDTO, Optional ByVal aParentMaterialId As Decimal = -1) As FormulationMaterialDTO

        ''' <summary>
        ''' Takes no request or layout, only the parent, the child and an integer target index
        ''' within that parent.
        ''' </summary>
        Sub MoveMaterial(ByVal aParentMaterial As FormulationMaterialDTO, ByVal aMaterialToMove As FormulationMaterialDTO, ByVal aNewIndex As Integer)

        ''' <summary>
        ''' aSynchronizeOldMaterialsWithNewMaterial defaults to False and aLoadDataOnAddMaterial
        ''' defaults to True.
        ''' </summary>
        Sub ReplaceMaterial(ByVal aRequest As RequestFullDTO, ByVal aCurrentLayout As FormulationLayoutDTO, ByVal aParentMaterial As FormulationMaterialDTO, ByVal aMaterialToReplace As FormulationMaterialDTO, ByVal aNewMaterial As FormulationMaterialDTO, Optional ByVal aSynchronizeOldMaterialsWithNewMaterial As Boolean = False, Optional ByVal aLoadDataOnAddMaterial As Boolean = True)
        Sub ReplaceMaterial(ByVal aRequest As RequestFullDTO, ByVal aCurrentLayout As FormulationLayoutDTO, ByVal aParentMaterial As FormulationMaterialDTO, ByVal aMaterialToReplace As FormulationMaterialDTO, ByVal aMaterialValue As String, Optional ByVal aVersion As Nullable(Of Decimal) = Nothing)

        ''' <summary>
        ''' Takes a specification and version and returns a MaterialRefreshPossibility value;
        ''' RefreshVersion below returns a dictionary of materials keyed by decimal id.
        ''' </summary>
        Function CheckMaterialRefreshState(ByVal aSpecification As Decimal, ByVal aSpecificationVersion As Decimal) As MaterialRefreshPossibility
        Function RefreshVersion(ByVal aRequest As RequestFullDTO, ByVal aMaterialToRefreshId As Decimal, ByVal aSpecification As Decimal) As Dictionary(Of Decimal, FormulationMaterialDTO)

        ''' <summary>
        ''' aReferenceRolledupComponentsList has the type GetRolledupComponentsReferenceList
        ''' returns; aSkipForMaterials is an optional list of material ids.
        ''' </summary>
        Function GetCalculationResults(ByVal aMaterial As FormulationMaterialDTO, ByVal aGetResultsFor As CalculationsFor, ByVal aReferenceRolledupComponentsList As List(Of RolledupComponentsListHelperDTO), Optional aSkipForMaterials As List(Of Decimal) = Nothing) As FwbCalculationsResultsDTO

        ''' <summary>
        ''' aDoCalculationsFor defaults to the CalculationsFor value 0, and calculated parameters
        ''' are included unless False is passed.
        ''' </summary>
        Function TriggerCalculations(ByVal aRequest As RequestFullDTO, Optional aDoCalculationsFor As CalculationsFor = 0, Optional aIncludeCalculatedParameters As Boolean = True, Optional ByVal aSkipResultsForMaterials As List(Of Decimal) = Nothing) As FwbCalculationsResultsDTO

        Function ComputeCalculatedParameters(aRequest As RequestFullDTO) As List(Of FwbCalculationResultDTO)

        ''' <summary>
        ''' Maps a string column identifier to the CalculationsFor value that TriggerCalculations
        ''' and GetCalculationResults take.
        ''' </summary>
        Function DecodeColumnIdentifier(aColumnIdentifier As String) As CalculationsFor

        Function GetRolledupComponentsReferenceList(aMaterial As FormulationMaterialDTO) As List(Of RolledupComponentsListHelperDTO)


        ''' <summary>
        ''' Accepts any object implementing IHasSpecificationInfo, not only material DTOs.
        ''' </summary>
        Sub SetSpecificationStatus(aHasSpecificationInfo As IHasSpecificationInfo)

        ''' <summary>
        ''' Works on a given list of materials instead of the whole request; the layout is optional.
        ''' </summary>
        Sub LoadAllDataPartial(ByVal aRequestId As Decimal, ByVal aMaterials As List(Of FormulationMaterialDTO), ByVal aFormulationBomHeader As FormulationBomHeaderDTO, Optional ByVal aCurrentLayout As FormulationLayoutDTO = Nothing)

        ''' Methods to propagate changes to all the materials of a specific type over all the modified FWBs

        ''''' Synchronize material hierarchy
        Sub SynchronizeMaterialsHierarchy(aReferenceMaterial As FormulationMaterialDTO, aMaterialToSynchronize As FormulationMaterialDTO, ByVal aFormulationBomHeader As FormulationBomHeaderDTO)
        ''''' Synchronize basic/specific definitions of the material (components, material properties, material header attributes + Material prices)
        Sub SynchronizeMaterialDefinitions(aReferenceMaterial As FormulationMaterialDTO, aMaterialToSynchronize As FormulationMaterialDTO, ByVal aFormulationBomHeader As FormulationBomHeaderDTO)
        ''' <summary>
        ''' aSetStatus defaults to True.
        ''' </summary>
        Sub BuildMaterialHierarchy(ByVal aParentMaterial As FormulationMaterialDTO, aMaterials As List(Of FormulationMaterialDTO), Optional aSetStatus As Boolean = True)


        ''' <summary>
        ''' Takes the EF entity RndvSp rather than a DTO, together with the formulation BOM header.
        ''' </summary>
        Function TryGetBomHeaderForSpec(aSpecification As RndvSp, ByVal aFormulationBomHeader As FormulationBomHeaderDTO) As BillOfMaterialHeaderDTO

        ''' <summary>
        ''' Takes a BillOfMaterialHeaderDTO and returns a FormulationBomHeaderDTO for the request,
        ''' the header type the layout-context members take.
        ''' </summary>
        Function GetFormulationBomHeader(ByVal aRequestId As Decimal, ByVal aBomHeader As BillOfMaterialHeaderDTO) As FormulationBomHeaderDTO

        Sub ResequenceOrder(aMaterial As FormulationMaterialDTO)

        ''' <summary>
        ''' Works on the EF entity RndvFmMat, not on a FormulationMaterialDTO.
        ''' </summary>
        Sub RemoveAllChildEntities(ByVal aMaterial As RndvFmMat)

        ''' <summary>
        ''' Explosion-parameter variant of AddIntermediateLevel below; both take the parent id and a
        ''' list of selected material ids.
        ''' </summary>
        Function AddIntermediateLevelFromExplosion(ByVal aRequest As RequestFullDTO, ByVal aBillOfMaterialKey As BillOfMaterialExplosionParametersDTO, aParentMaterialId As Decimal, ByVal aSelectedMaterials As List(Of Decimal)) As FormulationMaterialDTO

        Function AddIntermediateLevel(ByVal aRequest As RequestFullDTO, ByVal aBomHeader As BillOfMaterialHeaderDTO, aParentMaterialId As Decimal, ByVal aSelectedMaterials As List(Of Decimal)) As FormulationMaterialDTO

        'Auto persist changes value
        Sub SetAutoPersistChangesValue(ByVal aValue As Boolean)
        ''' <summary>
        ''' Getter matching SetAutoPersistChangesValue.
        ''' </summary>
        Function GetAutoPersistChangesValue() As Boolean
    End Interface
End Namespace
