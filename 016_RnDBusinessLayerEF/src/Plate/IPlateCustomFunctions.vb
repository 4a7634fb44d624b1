' Runs plate-related custom functions: assigning samples, requests or plates, finding plates,
' samples or requests, counting free wells, listing control values and removing samples. Callers
' first obtain a typed function object through the TryGet or Get members, mostly by name. They
' then pass it, with the entities to act on, to the matching execute member.
Namespace Plate
Public Interface IPlateCustomFunctions

    ''' <summary>
    ''' Sample assignment keyed by plate short description, given the samples and the function name.
    ''' </summary>
    Sub TryExecutePlateSampleAssignmentCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateSampleAssignment, ByVal lPlateShortDesc As String, ByVal lSampleEntitiesForCustomization As List(Of Global.RnD.Model.ISample), ByVal lCustomFunctionName As String)

    ''' <summary>
    ''' Validating variant: it acts on one well of a plate by id and returns an
    ''' ISampleToPlateValidationResult.
    ''' </summary>
    Function TryExecuteValidatedSampleAssignmentCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateSampleAssignment, ByVal lPlateId As Decimal, ByVal aWell As Global.RnD.Model.IPlateTypeWell, ByVal lSampleEntitiesForCustomization As List(Of Global.RnD.Model.ISample), ByVal lCustomFunctionName As String) As Global.RnD.Model.ISampleToPlateValidationResult

    ''' <summary>
    ''' Overload by plate id and well; its final argument is a single Decimal rather than a list.
    ''' </summary>
    Sub TryExecutePlateSampleAssignmentCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateSampleAssignment, ByVal lPlateId As Decimal, ByVal lWell As Global.RnD.Model.IPlateTypeWell, ByVal lSampleEntitiesForCustomization As Decimal)

    ''' <summary>
    ''' Request assignment keyed by plate short description.
    ''' </summary>
    Sub TryExecutePlateRequestAssignmentCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateRequestAssignment, ByVal lPlateShort As String, ByVal lRequestEntitiesForCustomization As List(Of Global.RnD.Model.IRequest), ByVal lCustomFunctionName As String)

    ''' <summary>
    ''' Works the other way: several plates are assigned to one request id.
    ''' </summary>
    Sub TryExecutePlatesToRequestAssignmentCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlatesToRequestAssignment, ByVal lRequestId As Decimal, ByVal lPlateEntitiesForCustomization As List(Of Global.RnD.Model.IPlate), ByVal lCustomFunctionName As String)

    ''' <summary>
    ''' Together with the next member, maps an ObjectType to a function name; this one gives the
    ''' general function and the next the assignment function.
    ''' </summary>
    Function GetCustomFunctionNameByObjectType(ByVal aObjectType As RnD.Common.Enums.ObjectType) As String

    Function GetAssignCustomFunctionNameByObjectType(ByVal aObjectType As RnD.Common.Enums.ObjectType) As String

    ''' <summary>
    ''' The GetPlateForMethodCustomFunction lookup takes no name either.
    ''' </summary>
    Function ExecuteGetPlateForMethodCustomFunction(ByVal aCustomFunction As CustomFunctionTypes.IGetPlateForMethods, ByVal lMethodEntitiesForCustomization As List(Of Global.RnD.Model.IMethod)) As CustomFunctionTypes.PlatesAndPlateTypes

    ''' <summary>
    ''' The two overloads differ only in function interface and entity list: samples here, requests
    ''' in the next.
    ''' </summary>
    Function ExecuteGetPlateCustomFunction(ByVal aCustomFunction As CustomFunctionTypes.IGetPlateForSamples, ByVal aCustomFunctionName As String, ByVal lSampleEntitiesForCustomization As List(Of Global.RnD.Model.ISample)) As CustomFunctionTypes.PlatesAndPlateTypes

    Function ExecuteGetPlateCustomFunction(ByVal aCustomFunction As CustomFunctionTypes.IGetPlateForRequests, ByVal aCustomFunctionName As String, ByVal lRequestEntitiesForCustomization As List(Of Global.RnD.Model.IRequest)) As CustomFunctionTypes.PlatesAndPlateTypes

    ''' <summary>
    ''' Inverse lookup: requests for a set of plates.
    ''' </summary>
    Function ExecuteGetRequestCustomFunction(ByVal aCustomFunction As CustomFunctionTypes.IGetRequestsForPlate, ByVal aCustomFunctionName As String, ByVal lPlateEntitiesForCustomization As List(Of Global.RnD.Model.IPlate)) As CustomFunctionTypes.RequestsAndRequestTypes

    ''' <summary>
    ''' Samples at one row and column of a plate; row and column are passed as Decimal.
    ''' </summary>
    Function ExecuteGetSamplesCustomFunction(ByVal aCustomFunction As CustomFunctionTypes.IGetSamplesForPlate,
                                             ByVal aCustomFunctionName As String,
                                             ByVal aPlateId As Decimal, ByVal aRowNumber As Decimal, ByVal aColumnNumber As Decimal) As CustomFunctionTypes.Samples

    ''' <summary>
    ''' Returns a list of Decimal values for a plate type id and version.
    ''' </summary>
    Function TryExecuteGetConfigControlSamplesCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateCommonFunctions, ByVal aCustomFunctionName As String, ByVal aPlateTYpeId As Decimal, ByVal aPlateTypeVersion As Decimal) As List(Of Decimal)

    ''' <summary>
    ''' These lookups resolve by name the function objects that the execute members above consume.
    ''' </summary>
    Function TryGetPlateRequestAsssignmentCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IPlateRequestAssignment

    Function TryGetPlateSampleAsssignmentCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IPlateSampleAssignment

    Function TryGetPlatesToRequestAssignmentCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IPlatesToRequestAssignment

    Function GetPlateForMethodCustomFunction() As CustomFunctionTypes.IGetPlateForMethods

    Function GetPlateForSampleCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IGetPlateForSamples

    Function GetPlateForRequestCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IGetPlateForRequests

    Function GetSamplesForPlateCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IGetSamplesForPlate

    Function GetRequestsForPlateCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IGetRequestsForPlate

    Function TryGetPlateCommonCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IPlateCommonFunctions

    ''' <summary>
    ''' Free-well count for a plate, its type and version, and a row and column position;
    ''' aIsManualAssign marks manual assignment.
    ''' </summary>
    Function TryExecuteGetPlateFreeWellsCountCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateCommonFunctions,
                                                            ByVal aCustomFunctionName As String, ByVal aPlateID As Decimal, ByVal aPlateType As Decimal, ByVal aPlateTypeVersion As Decimal, ByVal aRowNr As Decimal, ByVal aColNr As Decimal, ByVal aIsManualAssign As Boolean) As Integer
    ''' <summary>
    ''' Removal lookup by name, paired with TryExecutePlateSampleRemoveCustomFunction.
    ''' </summary>
    Function TryGetRemoveSampleCustomFunction(ByVal aCustomFunctionName As String) As CustomFunctionTypes.IPlateSampleRemoval

    ''' <summary>
    ''' Removes one sample id from a plate given as an RndvPl entity, not as an id.
    ''' </summary>
    Sub TryExecutePlateSampleRemoveCustomFunction(ByVal lCustomFunction As CustomFunctionTypes.IPlateSampleRemoval, ByVal lPlate As Global.RnD.Model.EF.RndvPl, ByVal lSampleId As Decimal, ByVal lCustomFunctionName As String)

End Interface
End Namespace
