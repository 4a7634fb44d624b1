Imports RnD.BusinessLayer.Interfaces.Model

Namespace PlateType
    ''' <summary>
    ''' Interface offered operation on a plate type like create/update/delete
    ''' Get methods - lazy, full, extra details and additional attributes
    ''' Get header information
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IPlateType
        ''' <summary>
        ''' Get all the plate type information.
        ''' </summary>
        ''' <returns>All the plate type information in the PlateTypePlateTypeFullDTO.</returns>
        ''' <remarks></remarks>

        Function GetFull(ByVal aPlateType As Decimal?, ByVal aPlateTypeVersion As Decimal? ) As PlateTypeFullDTO

        ''' <summary>
        ''' Get the plate type with defined ID and version; only the plate type header information.
        ''' </summary>
        ''' <param name="aPlateType">Gets or sets the PlateType of the current PlateType.</param>
        ''' <param name="aPlateTypeVersion">Gets or sets the Version of the current PlateType.</param>
        ''' <returns>plate type information in the PlateTypeHeaderDTO</returns>
        ''' <remarks></remarks>

        Function GetHeader(ByVal aPlateType As Decimal?, ByVal aPlateTypeVersion As Decimal? ) As PlateTypeHeaderDTO

        ''' <summary>
        ''' Validates and updates the current plate type with information from the aNewPlateType.
        ''' </summary>
        ''' <param name="aNewPlateType">Destination plate type.</param>
        ''' <param name="aOldPlateType">Source plate type - each property that was changed will be
        ''' copied from the source to the destination plate type.</param>
        ''' <remarks></remarks>
        Sub UpdatePlateType(ByVal aNewPlateType As PlateTypeFullDTO, ByVal aOldPlateType As PlateTypeFullDTO)

        ''' <summary>
        ''' Updates the current plate type details with information from the aModel.
        ''' </summary>
        ''' <param name="aPlateTypeID">ID of the plate type to be updated.</param>
        ''' <param name="aPlateTypeVersion">Version of the plate type to be updated.</param>
        ''' <param name="aModel">Destination plate type details.</param>
        ''' <remarks></remarks>
        Sub UpdateDetails(ByVal aPlateTypeID As Decimal, ByVal aPlateTypeVersion As Decimal, ByVal aModel As PlateTypeDetailsDataDTO)

        ''' <summary>
        ''' Create a new empty plate type. The plate type is not yet posted into the database (repository). This operation needs to occure
        ''' after the plate type is completed (all information are completed).
        ''' </summary>
        ''' <returns>The created plate type information in the plate type DTO.</returns>
        ''' <remarks></remarks>
        
        Function CreatePlateType() As PlateTypeFullDTO

        ''' <summary>
        ''' Create a new version of an existing plate type. The corresponding DTO is not yet posted into the database (repository). This operation needs to occure
        ''' after the plate type is completed (all information are completed).
        ''' </summary>
        ''' <param name="aId">Plate type ID</param>
        ''' <param name="aVersion">Plate type version</param>
        ''' <returns>The created plate type version information in the plate type DTO.</returns>
        ''' <remarks></remarks>
        
        Function CreateNewVersion(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As PlateTypeFullDTO

        ''' <summary>
        ''' Get editable version of a plate type specified by its ID.
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        
        Function GetEditableVersion(ByVal aId As Decimal?) As PlateTypeFullDTO

        
        ''' <summary>
        ''' Indicates whether at least one plate type has the specified info profile assigned,
        ''' in both its header and at least one detail InfoCard template in any of its versions.
        ''' </summary>
        ''' <param name="aInfoProfileId">Unique ID of the info profile to be tested.</param>
        ''' <returns>True if at least one plate type uses the info profile, false otherwise.</returns>
        ''' <remarks></remarks>
        
        Function HasInfoProfileAssigned(ByVal aInfoProfileId As Decimal?) As Boolean

        ''' <summary>
        ''' Returns the data for grid based on plate type's rows and columns intersections.
        ''' </summary>
        ''' <param name="aPlateTypeId">Plate type ID.</param>
        ''' <param name="aPlateTypeVersion">Plate type version.</param>
        ''' <returns>Grid definition.</returns>
        ''' <remarks>
        ''' 1) Get all wells as list of pairs row-column.
        ''' 2) Determine number of levels (grouping rows and columns).
        ''' 3) Define all headers of all levels - based on rows and columns.
        ''' 4) Link all wells into appropriate header cell - baed on row and column values.
        ''' </remarks>
        
        Function GetPlateTypeDetailsHeaders(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal) As RnDSuiteGrid.RnDSuiteMatrixHeaderDTO

        ''' <summary>
        ''' Provides the list of wells and related data for the given plate type
        ''' as a table with definition obtained from IRnDSuiteGrid.
        ''' </summary>
        ''' <param name="aPlateTypeId">Plate type ID.</param>
        ''' <param name="aPlateTypeVersion">Plate type version.</param>
        ''' <returns>Data in rows and columns.</returns>
        ''' <remarks></remarks>
        
        Function GetPlateTypeDetailsData(ByVal aPlateTypeId As Decimal, ByVal aPlateTypeVersion As Decimal) As PlateTypeDetailsDataDTO

    End Interface
End Namespace
