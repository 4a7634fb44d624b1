Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Location

    ''' <summary>
    ''' Maintains which location types are linked to sample types, request templates, samples and
    ''' requests. Template and sample type lookups need id and version. Sample and request lookups
    ''' take only a nullable id. Update receives the new and old lists plus the parent.
    ''' aParentVersion defaults to -1 when omitted, so callers with versioned parents must pass the
    ''' real version.
    ''' </summary>
    Public Interface ILocationLinks

#Region "Methods"

        ''' <summary>
        ''' Gets all the LocationTypes for SampleType with given id DataTypeId
        ''' </summary>
        ''' <param name="aSampleTypeId">DataType used for filtering</param>
        ''' <returns>A list of LocationTypeDTOs</returns>
        ''' <remarks></remarks>
        Function GetSampleTypeLocations(aSampleTypeId As Decimal, aVersion As Decimal) As List(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets all the LocationTypes of RequestTemplate with id DataTypeId
        ''' </summary>
        ''' <param name="aRequestTemplateId">DataType used for filtering</param>
        ''' <returns>A list of LocationTypeDTOs</returns>
        ''' <remarks></remarks>
        Function GetRequestTemplateLocations(aRequestTemplateId As Decimal, aVersion As Decimal) As List(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets all the LocationTypes for Sample with id DataTypeId
        ''' </summary>
        ''' <returns>A list of LocationTypeDTOs</returns>
        ''' <remarks></remarks>
        Function GetSampleLocations(aSampleId As Decimal?) As List(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets all the LocationTypes for Request with id DataTypeId
        ''' </summary>
        ''' <returns>A list of LocationTypeDTOs</returns>
        ''' <remarks></remarks>
        Function GetRequestLocations(aRequestId As Decimal?) As List(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets all the LocationTypes for given tableName
        ''' </summary>
        ''' <returns>A list of LocationTypeDTOs</returns>
        ''' <remarks></remarks>
        Function GetLocationTypesForTaskKeys() As List(Of LocationTypeForTaskKeysDTO)

        ''' <summary>
        ''' Refreshes location for a sample in the database
        ''' </summary>
        ''' <param name="aNewLocationTypes"></param>
        ''' <param name="aOldLocationTypes"></param>
        ''' <param name="aParentId"></param>
        ''' <remarks></remarks>
        Sub UpdateSamplesLocations(aNewLocationTypes As List(Of LocationTypeDTO), aOldLocationTypes As List(Of LocationTypeDTO), aParentId As Decimal?)

        ''' <summary>
        ''' Refreshes locations for the given parent in the database
        ''' </summary>
        ''' <param name="aNewLocationTypes"></param>
        ''' <param name="aOldLocationTypes"></param>
        ''' <param name="aParentType"></param>
        ''' <param name="aParentId"></param>
        ''' <param name="aParentVersion"></param>
        ''' <remarks></remarks>
        Sub Update(aNewLocationTypes As List(Of LocationTypeDTO), aOldLocationTypes As List(Of LocationTypeDTO), aParentType As ObjectType,
                   aParentId As Decimal?, Optional aParentVersion As Decimal? = -1D)

#End Region

    End Interface

End Namespace
