Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace Belmebex.Material
''' <summary>
''' Defines the methods used for performing data operations on the IMaterial domain model.
''' </summary>
Public Interface IMaterial

    ''' <summary>
    ''' Get material header by id.
    ''' </summary>
    ''' <param name="aMaterialId"></param>
    ''' <returns></returns>
    Function GetHeader(ByVal aMaterialId As Decimal) As MaterialDTO

    ''' <summary>
    ''' Get material header by id.
    ''' </summary>
    ''' <param name="aTaskFilters">Optional paramter(it will be filled only if we have inbox filter selected for spec grid) if it`s passed method filter specifications in specification grid related to selected filter in Inbox</param>
    ''' <param name="aLayoutFields">List of fields that are needed to be filled from layout</param>
    ''' <param name="aOrderBy">Order by expression </param>
    ''' <param name="aSkip">Count of rows from latest loaded row data to be skipped</param>
    ''' <param name="aTake">Count of rows for paging</param>
    ''' <param name="aIncludeCount">Optional parameter which indicate if count parameter for OData object should bee filled,the default value is false</param>
    ''' <param name="workspaceIds">Used to filter for workspace</param>
    ''' <param name="aFilterExpression">SOFT Filter on grid</param>
    ''' <returns></returns>
    Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO),
                        aLayoutFields As List(Of String),
                        aOrderBy As String,
                        aSkip As Integer,
                        aTake As Integer,
                        Optional aIncludeCount As Boolean = False,
                        Optional workspaceIds As List(Of Decimal) = Nothing,
                        Optional aFilterExpression As String = Nothing
                        ) As ODataWrapper(Of MaterialDTO)

    ''' <summary>
    ''' Get material detail by material code.
    ''' </summary>
    ''' <param name="aMaterialCode"></param>
    ''' <returns></returns>
    Function GetFull(ByVal aMaterialCode As String) As MaterialDTO

    ''' <summary>
    ''' Get material detail by id.
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Function GetFull(ByVal id As Decimal) As MaterialDTO

    ''' <summary>
    ''' Update material.
    ''' </summary>
    ''' <param name="aNewMaterial">The new material state.</param>
    ''' <param name="aOldMaterial">The old material state.</param>
    ''' <param name="aParentObject">The parent object if the entity is not directly attached to DbContext.</param>
    ''' <remarks></remarks>
    Sub UpdateMaterial(ByVal aNewMaterial As MaterialDTO,
                       ByVal aOldMaterial As MaterialDTO,
                       Optional aParentObject As IEntity = Nothing)

    ''' <summary>
    ''' Create a new material.
    ''' </summary>
    ''' <param name="aMaterialValue"></param>
    Function CreateMaterial(Optional aMaterialValue As String = "",
                            Optional aMaterialDescription As String = "") As MaterialDTO

    ''' <summary>
    ''' Make material active.
    ''' </summary>
    ''' <param name="aMaterialId"></param>
    Sub MakeActive(aMaterialId As Decimal)

    ''' <summary>
    ''' Make material historic.
    ''' </summary>
    ''' <param name="aMaterialId"></param>
    Sub MakeHistoric(aMaterialId As Decimal)

    ''' <summary>
    ''' get the specification plants of a certain material
    ''' </summary>
    ''' <param name="aMaterialId"></param>
    Function GetSpecPlants(aMaterialId As Decimal) As IEnumerable(Of LocationHeaderDTO)

    ''' <summary>
    ''' Fetches the count of materials which can be returned from the filter given a set of criteria defined by the parameters
    ''' </summary>
    ''' <param name="aTaskFilterDtos"></param>
    ''' <param name="aOrderBy"></param>
    ''' <param name="aScannedElements"></param>
    ''' <param name="aFilterExpression">SOFT Filter on grid</param>
    ''' <returns></returns>
    Function GetCount(ByVal aTaskFilterDtos As List(Of TaskFilterDTO),
                      ByVal aOrderBy As String,
                      ByVal aScannedElements As Decimal(),
                      Optional aFilterExpression As String = Nothing) As Integer

    ''' <summary>
    ''' Updates the specification plants of the material given by aMaterialId. Pass both the edited
    ''' plants and the plants as originally loaded, as with UpdateMaterial, and keep aOldPlants
    ''' unchanged. GetSpecPlants returns the same element type for the same id, so its result fits
    ''' aOldPlants. Unlike IMaterialPlants.Update, both sets are typed IEnumerable, so any sequence
    ''' can be passed. No material DTO or parent object is taken; only the id says which material is
    ''' meant.
    ''' </summary>
    Sub UpdateSpecificationPlants(aMaterialId As Decimal, aNewPlants As IEnumerable(Of LocationHeaderDTO), aOldPlants As IEnumerable(Of LocationHeaderDTO))

    ''' <summary>
    ''' (used in ERP Interface) Imports a new material based on the information gotten from ERP , creates complete EH and Spec + materials from BoM .
    ''' </summary>
    ''' <param name="aMaterialShortDesc"></param>
    ''' <param name="aNewMaterial"></param>
    ''' <returns></returns>
    Function ImportMaterialFromERP(aMaterialShortDesc As String, aNewMaterial As ERPMaterialDTO) As MaterialDTO

    ''' <summary>
    ''' Filter out locations which have active specification
    ''' </summary>
    Function GetPlantsForCreateExternalMaterial(aPlantLocations As List(Of MaterialLocationFullDTO)) As List(Of LocationHeaderDTO)

End Interface

End Namespace
