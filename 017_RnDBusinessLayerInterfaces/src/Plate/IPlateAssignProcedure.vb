Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums


Namespace Plate

    ''' <summary>
    ''' Finds candidates for assignment between plates, samples, requests and methods, and performs
    ''' the assignments. Lookups take lists of key objects, so several items are handled in one
    ''' call.
    ''' </summary>
    Public Interface IPlateAssignProcedure

        'Return a list of plates from which can be assigned samples

        Function GetPlatesForSampleAssignment(ByVal aObjectType As String, ByVal sampleIdSets As List(Of SampleKeys)) As PlatesPlateTypes

        'Return a list of plates (with the result cells) from which can be assigned requests

        Function GetPlatesForMethodAssignment(ByVal methodIdSets As List(Of MethodKeys)) As PlatesPlateTypes

        'Return a list of requests which can be assigned to the plates
        Function GetRequestsForPlateAssignment(ByVal aPlateIdSets As List(Of PlateKeys)) As RequestsAndRequestTypes

        'Return a list of plates to which can be assigned requests
        Function GetPlatesForRequestAssignment(ByVal aRequestIdSets As List(Of RequestKeys)) As PlatesPlateTypes

        ' get list of samples which can be assigned on the given plate-well
        Function GetSamplesForPlateAssignment(ByVal aPlateID As Decimal,
                                              ByVal aRowNumber As Decimal,
                                              ByVal aColumnNumber As Decimal) As SamplesToAssign

        ''' <summary>
        ''' Assign selected samples to the plate
        ''' </summary>
        ''' <param name="aPlateId"></param>
        ''' <param name="aPlateTypeWell"></param>
        ''' <param name="aSampleId"></param>
        ''' <remarks></remarks>
        Sub AssignSampleToPlate(aPlateId As Decimal, ByVal aPlateTypeWell As PlateTypeWellDTO, ByVal aSampleId As Decimal)

        ''' <summary>
        ''' The super procedure for assigning samples on plate
        ''' </summary>
        ''' <param name="aPlateId">The target plate id</param>
        ''' <param name="aObjectType">The type of the object (can be SMPL or REQU)</param>
        ''' <param name="aSamples">The objects to be assigned, each object is array with possibly two elements (currently)</param>
        ''' <remarks></remarks>
        Sub AssignSamples(aPlateId As Decimal, aObjectType As String, ByVal aSamples As List(Of SampleKeys))

        ''' <summary>
        ''' Assign validated samples to the plate
        ''' </summary>
        ''' <param name="aPlateId">The target plate id</param>
        ''' <param name="aRowNumber">The target row</param>
        ''' <param name="aColumnNumber">The target column</param>
        ''' <param name="aSamples">The samples to be assigned, each object is array with possibly two elements (currently)</param>
        ''' <remarks></remarks>
        Function AssignValidatedSamples(aPlateId As Decimal, aRowNumber As Decimal, aColumnNumber As Decimal, ByVal aSamples As List(Of SampleKeys)) As SampleToPlateAssignmentValidation


        ''' <param name="aPlateId">The target plate id</param>
        ''' <param name="aRequests">The requests to be assigned</param>
        ''' <remarks></remarks>
        Sub AssignRequests(aPlateId As Decimal, ByVal aRequests As List(Of RequestKeys))

        ''' <summary>
        ''' Takes the same plate id, well and sample id as AssignSampleToPlate, in the same order.
        ''' </summary>
        Sub AssignSingleSample(ByVal aPlateId As Decimal, ByVal aPlateWell As PlateTypeWellDTO, ByVal aSampleID As Decimal)

        ''' <summary>
        ''' Assigns one request by id. AssignRequests takes a list of RequestKeys instead.
        ''' </summary>
        Sub AssignRequestToPlate(ByVal aPlateId As Decimal, ByVal aRequestId As Decimal)

        ''' <summary>
        ''' Takes a full MethodHeaderDTO rather than a method id.
        ''' </summary>
        Sub AssignSampleMethodCells(ByVal aPlateId As Decimal, ByVal aPlateWell As PlateTypeWellDTO, ByVal aMethod As MethodHeaderDTO)

        ''' <summary>
        ''' Works in the other direction from AssignRequestToPlate: many plates go to one request.
        ''' </summary>
        Sub AssignPlatesToRequest(ByVal aPlates As List(Of PlateKeys), ByVal aRequestId As Decimal)

    End Interface
End Namespace
