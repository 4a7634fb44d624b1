Imports RnD.BusinessLayer.Interfaces.InfoCard

Imports RnD.BusinessLayer.Interfaces.Model

Namespace Plate

    ''' <summary>
    ''' Adding info cards to plate
    ''' Remove info cards from plate
    ''' Reading infocards of current plate
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IPlate
        Inherits IAssignRemoveInfoCard

        ''' <summary>
        ''' Create a new empty plate with information about the Task from which it comes; If the plate can not be assigned to any task
        ''' the plate type and the plate type version will be assigned and assembly will assign the default task and default step to the task;
        ''' The plate is not yet posted into the database (repository). This operation needs to occure after the plate is completed (all
        ''' information are completed)
        ''' </summary>
        ''' <param name="taskType">taskType CHAR; The type of the Task from which the plate comes.</param>
        ''' <param name="task"> task OBJECT_GUID; The ID of the task from which the plate comes.</param>
        ''' <param name="taskFilterDtos"> taskFilterDto LIST OF IDENTIFIER_PAIR; Filter information regarding the plate </param>
        ''' <param name="aPlateType">IDENTIFIER; The type of the plate</param>
        ''' <param name="aPlateTypeVersion">"IDENTIFIER; The type of the plate version</param>
        ''' <returns>The created plate information in the plate DTO</returns>
        ''' <remarks></remarks>
        Function CreatePlate(ByVal aPlateType  As decimal?, ByVal aPlateTypeVersion  As decimal?, ByVal taskType As String, ByVal task As String, ByVal taskFilterDtos As List(Of TaskFilterDTO)) As PlateFullDTO
        ''' <summary>
        ''' Unlike CreatePlate, no separate plate type and version are passed. Only a nullable id,
        ''' the task type and the task are given, and there is no task filter list.
        ''' </summary>
        Function CreatePlateWithSamePlateType(ByVal id  As decimal?, ByVal taskType As String, ByVal task As String) As PlateFullDTO
        ''' <summary>
        ''' Get all the plate information.
        ''' </summary>
        ''' <returns>All the plate information in the PlateFullDTO.</returns>
        ''' <remarks></remarks>
        Function GetFull(ByVal aPlateId As decimal?) As PlateFullDTO

        ''' <summary>
        ''' Get the plate with defined Id together with the InfoCards that corresponds to Details InfoProfile.
        ''' The InfoCards will be fully loaded.
        ''' </summary>
        ''' <param name="aPlateId">Gets or sets the ID of the current Plate. If the Plate Id exists in the database (repository) this means that we want update the existing plate otherwise it is a new plate (create)</param>
        ''' <returns>The Plate with the infoCards of the Details InfoProfile</returns>
        ''' <remarks></remarks>
        Function GetInfoDetailsLazy(ByVal aPlateId As Decimal) As PlateFullDTO

        ''' <summary>
        ''' Get the plate with defined ID; only the plate header information
        ''' </summary>
        ''' <param name="aPlateId"> returns the plate information.</param>
        ''' <returns>plate information in the PlateHeaderDTO</returns>
        ''' <remarks></remarks>
        Function GetHeader(ByVal aPlateId As Decimal) As PlateHeaderDTO

        ''' <summary>
        ''' Returns the data for grid based on plate's type rows and columns intersections.
        ''' </summary>
        ''' <param name="aPlateId">Plate id</param>
        ''' <returns>Grid definition</returns>
        ''' <remarks>
        ''' 1) Get all wells as list of pairs row-column.
        ''' 2) Determine number of levels (grouping rows and columns).
        ''' 3) Define all headers of all levels - based on rows and columns.
        ''' 4) Link all wells into appropriate header cell - baed on row and column values.
        ''' </remarks>
        Function GetPlateDetailsHeaders(ByVal aPlateId As decimal) As RnDSuiteGrid.RnDSuiteMatrixHeaderDTO
        ''' <summary>
        ''' Returns only the row and column labels as two string lists. The grouping levels and well
        ''' links that GetPlateDetailsHeaders builds are not included.
        ''' </summary>
        Function GetPlateHeadersPlain(ByVal aPlateId As decimal) As IPlateHeader

        ''' <summary>
        ''' Both the plate id and the well layout id are required, and neither is nullable, unlike
        ''' the plate id of GetFull.
        ''' </summary>
        Function GetPlateDetailsData(ByVal aPlateId As decimal, ByVal aWellLayoutId As decimal) As PlateDetailsDataDTO

        ''' <summary>
        ''' Update an Existing Plate in the Database (Repository).
        ''' </summary>
        ''' <param name="lPlateFullDTO">Gets or sets the newly values for the plate If the Plate Id exists in the database (repository).</param>
        ''' <remarks></remarks>
        Sub UpdatePlate(ByVal lPlateFullDTO As RnD.BusinessLayer.Interfaces.Model.PlateFullDTO, ByVal lOldPlateFullDTO As RnD.BusinessLayer.Interfaces.Model.PlateFullDTO)
        ''' <summary>
        ''' Takes the same new and old DTO pair as UpdatePlate. Info cards, attributes and access
        ''' rights have their own update methods in IPlateInfoCards, IPlateAttributes and
        ''' IPlateAccessRights.
        ''' </summary>
        Sub UpdatePlateStandardProperties(ByVal lPlateFullDTO As RnD.BusinessLayer.Interfaces.Model.PlateFullDTO, ByVal lOldPlateFullDTO As RnD.BusinessLayer.Interfaces.Model.PlateFullDTO)

        ''' <summary>
        ''' Validates that all required comments are filled in when necessary.
        ''' </summary>
        ''' <param name="aNewPlate">PlateFullDTO (new version to be updated)</param>
        ''' <param name="aPlId">PlateId (for attributes)</param>
        ''' <remarks></remarks>
        Sub CheckRequiredComments(ByVal aNewPlate As PlateFullDTO, ByVal aPlId As Decimal?)

        ''' <summary>
        ''' Removes by sample id. RemoveSample removes by well position instead.
        ''' </summary>
        Sub RemoveSampleFromPlate(ByVal aPlateId As Decimal, ByVal aSampleId As Decimal)

        ''' <summary>
        ''' The well is addressed by row and column number, not by sample id.
        ''' </summary>
        Sub RemoveSample(ByVal aPlateId As Decimal, ByVal aRowNr As Decimal, ByVal aColNr As Decimal)

        ''' <summary>
        ''' The well is given as a sample id plus row and column numbers, not as the
        ''' PlateTypeWellDTO that AssignSampleMethodCells takes.
        ''' </summary>
        Sub RemoveMethodCellsFromPlate(ByVal aPlateId As Decimal, ByVal aSampleId As Decimal, ByVal aRowNr As Decimal, ByVal aColumnNr As Decimal)
        ''' <summary>
        ''' The plate type and version are passed explicitly next to the plate id. The result is an
        ''' Integer count, while all keys are Decimal.
        ''' </summary>
        Function GetPlateFreeWellsCount(ByVal aPlateId As Decimal, ByVal aPlateType As Decimal, ByVal aPlateTypeVersion As Decimal, ByVal aRowNr As Decimal, ByVal aColNr As Decimal, ByVal aManualAssign As Boolean) As Integer
        ''' <summary>
        ''' Looks up a well of a plate type version, not of a plate. The result is the
        ''' PlateTypeWellDTO that AssignSingleSample and AssignSampleMethodCells take.
        ''' </summary>
        Function GetPlateTypeWell(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVeriosn As Decimal, ByVal aRowNr As Decimal, ByVal aColumnNr As Decimal) As PlateTypeWellDTO
        ''' <summary>
        ''' Returns sample ids only, not sample DTOs, and the plate id is nullable.
        ''' </summary>
        Function GetSamples(ByVal aPlateId As Decimal?) As IEnumerable(Of Decimal)
    End Interface
End Namespace
