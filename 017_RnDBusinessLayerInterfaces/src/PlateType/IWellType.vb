Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Model

Namespace PlateType
    ''' <summary>
    ''' Interface definition for well type objects - getters, setters
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IWellType

        ''' <summary>
        ''' Get all the well type information.
        ''' </summary>
        ''' <returns>All the well type information in the WellTypeDTO.</returns>
        ''' <remarks></remarks>
        
        Function GetFull(ByVal aWellType As Decimal?) As WellTypeDTO

        ''' <summary>
        ''' Create a new empty well type. The corresponding DTO is not yet posted into the database (repository). This operation needs to occure
        ''' after the well type is completed (all information are completed).
        ''' </summary>
        ''' <returns>The created well type information in the WellTypeDTO.</returns>
        ''' <remarks></remarks>
        
        Function CreateWellType() As WellTypeDTO

        
        ''' <summary>
        ''' Returns a list of Decimal ids, not WellTypeDTOs, and the list can hold more than one id.
        ''' </summary>
        Function GetSampleWellType() As List(Of Decimal)

        ''' <summary>
        ''' Validates and updates the current wellType with information from the aNewWellType.
        ''' </summary>
        ''' <param name="aNewWellType">Destination WellType.</param>
        ''' <param name="aOldWellType">Source WellType - each property that was changed will be
        ''' copied from the source to the destination.</param>
        ''' <remarks></remarks>
        
        Sub UpdateWellType(ByVal aNewWellType As WellTypeDTO, ByVal aOldWellType As WellTypeDTO)

        ''' <summary>
        ''' Remove the assignment between the calling well type (this) and an existing well type with defined ID.
        ''' </summary>
        ''' <param name="aWellType">The well type ID.</param>
        ''' <remarks></remarks>
        
        Sub RemoveWellType(ByVal aWellType As Decimal?)

    End Interface

End Namespace
