' Runs plate assignment and assignment lookups through custom functions that are resolved by file
' name. The assign methods load the plate, resolve the custom function, check authorization, turn
' the incoming keys into customization objects through the session's factory, run the function and
' then record an event. AssignPlatesToRequest skips the authorization check and the event. The
' lookup methods run a custom function that returns IDs grouped by type, then rebuild display DTOs
' by reading each type and item back from the context. The Plate, Sample, SampleParameterMethods
' and PlateCustomFunctions helpers are created on first use and share this object's session.
Imports RnD.Model.EF.ExtensionMethods

Namespace Plate
''' <summary>
''' Plate Assign Procedures
''' </summary>
Partial Public Class PlateAssignProcedures
    Inherits RnD.BusinessLayer.EF.Base.BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure

    ''' <summary>
    ''' Set once for the whole class by the shared constructor below. It is keyed by the Plate type,
    ''' not by PlateAssignProcedures, so entries appear under the Plate logger name.
    ''' </summary>
    Private Shared Log As LorriVio.Logger.ILog

    Shared Sub New()
        Log = LorriVio.Logger.LogManager.GetLogger(GetType(Plate))
    End Sub

    ''' <summary>
    ''' Backing field for the Plate helper. It stays Nothing until first read, after which the same
    ''' instance serves every call made on this object.
    ''' </summary>
    Private mPlate As Plate
    ''' <summary>
    ''' The Plate object
    ''' </summary>
    Private ReadOnly Property Plate As Plate
        Get
            ' Created on first access with this object's Session, so plate reads and authorization
            ' checks use the same context as the rest of the class.
            If mPlate Is Nothing Then
                mPlate = New Plate(Session)
            End If
            Return mPlate
        End Get
    End Property

    ''' <summary>
    ''' Backing field for the Sample helper. GetSampleEntitiesForCustomization and GetSampleIds use
    ''' it to read sample records and build sample DTOs.
    ''' </summary>
    Private mSample As RnD.BusinessLayer.EF.Sample.Sample
    ''' <summary>
    ''' The Sample object
    ''' </summary>
    Private ReadOnly Property Sample() As RnD.BusinessLayer.EF.Sample.Sample
        Get
            ' Created on first read and bound to this object's Session, like the other helpers.
            If mSample Is Nothing Then
                mSample = New RnD.BusinessLayer.EF.Sample.Sample(Session)
            End If
            Return mSample
        End Get
    End Property

    ''' <summary>
    ''' Backing field for the sample parameter method helper. Only GetMethodEntitiesForCustomization
    ''' reads it, to load full method DTOs by their seven-part key.
    ''' </summary>
    Private mMethod As RnD.BusinessLayer.EF.Sample.SampleParameterMethods
    ''' <summary>
    ''' The SampleMethod object
    ''' </summary>
    Private ReadOnly Property SampleMethods() As RnD.BusinessLayer.EF.Sample.SampleParameterMethods
        Get
            If mMethod Is Nothing Then
                mMethod = New RnD.BusinessLayer.EF.Sample.SampleParameterMethods(Session)
            End If
            Return mMethod
        End Get
    End Property

    ''' <summary>
    ''' Backing field for the helper that resolves custom functions by file name and executes them.
    ''' Every assign and lookup method that runs a custom function goes through it.
    ''' </summary>
    Private mPlateCustomFunctions As PlateCustomFunctions
    Private ReadOnly Property PlateCustomFunctions() As PlateCustomFunctions
        Get
            If mPlateCustomFunctions Is Nothing Then
                mPlateCustomFunctions = New PlateCustomFunctions(Session)
            End If
            Return mPlateCustomFunctions
        End Get
    End Property

    ''' <summary>
    ''' The session supplies the data Context and the CustomizationObjectFactory that every method
    ''' here relies on, and it is passed to each helper created above.
    ''' </summary>
    Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub
#Region "Plate Assignemnt"
    Private mPlateListCustomFunctionName As String = "GetPlatesForSample.vb"
    ''' <summary>
    ''' Custom function file name used by AssignSampleToPlate. The other sample assign methods get
    ''' their name from the object type instead.
    ''' </summary>
    Private mSampleAssignmentCustomFunctionName As String = "AssignSamplesToPlate.vb"
    ''' <summary>
    ''' Assign Plates to Request
    ''' </summary>
    Public Sub AssignPlatesToRequest(ByVal aPlates As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.PlateKeys), ByVal aRequestId As Decimal) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignPlatesToRequest
        ' The name is fixed here, unlike the sample methods, where it depends on the object type.
        Dim lAssignmentCustomFunctionName As String = "AssignPlatesToRequest.vb"
        ' The custom function is resolved before any plate is loaded, so any failure
        ' PlateCustomFunctions raises while resolving the name happens before the plate list is
        ' built.
        Dim lPlatesToRequestAssignmentCustomFunction As RnD.CustomFunctionTypes.IPlatesToRequestAssignment = PlateCustomFunctions.TryGetPlatesToRequestAssignmentCustomFunction(lAssignmentCustomFunctionName)
        ' Each plate key is loaded, mapped to a header DTO and wrapped by the factory. The list
        ' keeps the caller's order, and an empty input gives an empty list.
        Dim lPlatesToAssign As List(Of RnD.Model.IPlate) = GetPlateEntitiesForCustomization(aPlates)
        ' The plate list and request ID go straight to the custom function. No authorization check
        ' or event insert happens in this method.
        PlateCustomFunctions.TryExecutePlatesToRequestAssignmentCustomFunction(lPlatesToRequestAssignmentCustomFunction, aRequestId, lPlatesToAssign, lAssignmentCustomFunctionName)
    End Sub

    ''' <summary>
    ''' Assign Sample to Plate
    ''' </summary>
    Public Sub AssignSampleToPlate(ByVal aPlateId As Decimal, ByVal aPlateTypeWell As RnD.BusinessLayer.Interfaces.Model.PlateTypeWellDTO, ByVal aSampleId As Decimal) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignSampleToPlate
        ' The plate record is loaded first because its PL value is needed both by the custom
        ' function and by the event written afterwards.
        Dim lPlate As RnD.Model.EF.RndvPl = Plate.GetPlate(aPlateId)
        ' The caller's well DTO is wrapped by the customization factory so the custom function
        ' receives the model interface, not the transport DTO.
        Dim lPlateTypeWell As RnD.Model.IPlateTypeWell = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aPlateTypeWell)
        Dim lPlateSampleAssignmentCustomFunction As RnD.CustomFunctionTypes.IPlateSampleAssignment = PlateCustomFunctions.TryGetPlateSampleAsssignmentCustomFunction(mSampleAssignmentCustomFunctionName)
        ' Authorization is checked after the function is resolved but before it runs, so a refused
        ' caller never reaches the custom function.
        Plate.CheckAuthorization(aPlateId, "Cannot assign Sample to Plate")
        ' This overload receives the single well and sample ID and is passed lPlate.PL.
        ' AssignSamples and AssignRequests pass lPlate.PL_VALUE instead.
        PlateCustomFunctions.TryExecutePlateSampleAssignmentCustomFunction(lPlateSampleAssignmentCustomFunction, lPlate.PL, lPlateTypeWell, aSampleId)
        ' Written only after the custom function returns without throwing, so the event records a
        ' completed assignment keyed by the plate's PL value.
        InsertEvent(lPlate, RnD.Common.Enums.EventType.PlateSampleAssigned, New RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)("PL", lPlate.PL))
    End Sub

    ''' <summary>
    ''' Assign samples to Plate
    ''' </summary>
    Public Sub AssignSamples(ByVal aPlateId As Decimal, ByVal aObjectType As String, ByVal aSamples As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.SampleKeys)) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignSamples
        Dim lPlate As RnD.Model.EF.RndvPl = Plate.GetPlate(aPlateId)
        ' The caller's string chooses which assign custom function runs. An unrecognized string
        ' maps to Undefined, and the name lookup decides how to handle that.
        Dim lObjectType As RnD.Common.Enums.ObjectType = GetObjectType(aObjectType)
        Dim lAssignmentCustomFunctionName As String = PlateCustomFunctions.GetAssignCustomFunctionNameByObjectType(lObjectType)
        Dim lPlateSampleAssignmentCustomFunction As RnD.CustomFunctionTypes.IPlateSampleAssignment = PlateCustomFunctions.TryGetPlateSampleAsssignmentCustomFunction(lAssignmentCustomFunctionName)
        ' The same authorization message as AssignSampleToPlate. The check runs before any sample
        ' records are read.
        Plate.CheckAuthorization(aPlateId, "Cannot assign Sample to Plate")
        ' Each sample key is resolved and wrapped in order. A null SampleId makes .Value throw
        ' before the custom function runs.
        Dim lSamplesToAssign As List(Of RnD.Model.ISample) = GetSampleEntitiesForCustomization(aSamples)
        ' The whole sample list goes to the custom function in one call, with PL_VALUE identifying
        ' the plate.
        PlateCustomFunctions.TryExecutePlateSampleAssignmentCustomFunction(lPlateSampleAssignmentCustomFunction, lPlate.PL_VALUE, lSamplesToAssign, lAssignmentCustomFunctionName)
        InsertEvent(lPlate, RnD.Common.Enums.EventType.PlateSamplesAssigned, New RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)("PL", lPlate.PL))
    End Sub

    ''' <summary>
    ''' Assign validated samples to Plate
    ''' </summary>
    Public Function AssignValidatedSamples(ByVal aPlateId As Decimal, ByVal aRowNumber As Decimal, ByVal aColumnNumber As Decimal, ByVal aSamples As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.SampleKeys)) As RnD.BusinessLayer.Interfaces.Model.SampleToPlateAssignmentValidation Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignValidatedSamples
        Dim lPlate As RnD.Model.EF.RndvPl = Plate.GetPlate(aPlateId)
        ' The object type is fixed to Sample, so this method always uses the sample assign custom
        ' function whatever the caller holds.
        Dim lAssignmentCustomFunctionName As String = PlateCustomFunctions.GetAssignCustomFunctionNameByObjectType(RnD.Common.Enums.ObjectType.Sample)
        Dim lPlateSampleAssignmentCustomFunction As RnD.CustomFunctionTypes.IPlateSampleAssignment = PlateCustomFunctions.TryGetPlateSampleAsssignmentCustomFunction(lAssignmentCustomFunctionName)
        Plate.CheckAuthorization(aPlateId, "Cannot assign Sample to Plate")
        Dim lSamplesToAssign As List(Of RnD.Model.ISample) = GetSampleEntitiesForCustomization(aSamples)
        ' The well is looked up by the plate's own type and version plus the given row and column.
        ' .Value throws if the plate has no type or version, and GetWellEntityForCustomization
        ' throws WellNotFound if no well matches. Both happen before the custom function runs.
        Dim lPlateTypeWell As RnD.Model.IPlateTypeWell = GetWellEntityForCustomization(lPlate.PT.Value, lPlate.PT_VERSION.Value, aRowNumber, aColumnNumber)
        ' Unlike the other assign methods, this custom function returns a validation result. It
        ' reports which samples were assigned and which failed.
        Dim lCustomResult As RnD.Model.ISampleToPlateValidationResult = PlateCustomFunctions.TryExecuteValidatedSampleAssignmentCustomFunction(lPlateSampleAssignmentCustomFunction, lPlate.PL, lPlateTypeWell, lSamplesToAssign, lAssignmentCustomFunctionName)
        ' Turns the custom result into the interface DTO. Failed IDs are folded into the message
        ' text, as traced in ProcessValidationResult.
        Dim lResult As RnD.BusinessLayer.Interfaces.Model.SampleToPlateAssignmentValidation = ProcessValidationResult(lCustomResult)
        ' The event is inserted even when some samples failed validation, as long as the custom
        ' function itself did not throw.
        InsertEvent(lPlate, RnD.Common.Enums.EventType.PlateSamplesAssigned, New RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)("PL", lPlate.PL))
        Return lResult
    End Function
    ''' <summary>
    ''' Custom function file name used by AssignRequests.
    ''' </summary>
    Private mRequestAssignmentCustomFunctionName As String = "AssignRequestsToPlate.vb"

    ''' <summary>
    ''' Assign requests to Plate
    ''' </summary>
    Public Sub AssignRequests(ByVal aPlateId As Decimal, ByVal aRequests As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.RequestKeys)) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignRequests
        Dim lPlate As RnD.Model.EF.RndvPl = Plate.GetPlate(aPlateId)
        Dim lRequestAssignmentCustomFunctionName As String = mRequestAssignmentCustomFunctionName
        Dim lPlateRequestAssignmentCustomFunction As RnD.CustomFunctionTypes.IPlateRequestAssignment = PlateCustomFunctions.TryGetPlateRequestAsssignmentCustomFunction(lRequestAssignmentCustomFunctionName)
        ' Uses its own refusal message, distinct from the sample methods, so the caller can tell
        ' which kind of assignment was denied.
        Plate.CheckAuthorization(aPlateId, "Cannot assign Request to Plate")
        ' Each request ID goes through GetRequest, which throws RequestNotExists for an unknown
        ' ID. The whole call stops before the custom function runs.
        Dim lRequestsForAssignment As List(Of RnD.Model.IRequest) = GetRequestEntitiesForCustomization(aRequests)
        PlateCustomFunctions.TryExecutePlateRequestAssignmentCustomFunction(lPlateRequestAssignmentCustomFunction, lPlate.PL_VALUE, lRequestsForAssignment, lRequestAssignmentCustomFunctionName)
        InsertEvent(lPlate, RnD.Common.Enums.EventType.PlateRequestsAssigned, New RnD.Common.Utilities.CustomKeyValuePair(Of String, Object)("PL", lPlate.PL))
    End Sub

    ''' <summary>
    ''' Assign a Sample to the Well
    ''' </summary>
    Public Sub AssignSingleSample(ByVal aPlateId As Decimal, ByVal aPlateWell As RnD.BusinessLayer.Interfaces.Model.PlateTypeWellDTO, ByVal aSampleID As Decimal) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignSingleSample
        ' Delegates to the Plate helper. No custom function, authorization call or event is issued
        ' from this class for a single-sample assignment.
        Plate.AssignSample(aPlateId, aPlateWell, aSampleID)
    End Sub

    ''' <summary>
    ''' Assign a Request to the Plate
    ''' </summary>
    Public Sub AssignRequestToPlate(ByVal aPlateId As Decimal, ByVal aRequestId As Decimal) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignRequestToPlate
        ' Delegates to the Plate helper with no custom function step here, unlike AssignRequests.
        Plate.AssignRequest(aPlateId, aRequestId)
    End Sub

    ''' <summary>
    ''' Assign a Sample Method to the well
    ''' </summary>
    Public Sub AssignSampleMethodCells(ByVal aPlateId As Decimal, ByVal aPLateWell As RnD.BusinessLayer.Interfaces.Model.PlateTypeWellDTO, ByVal aMethod As RnD.BusinessLayer.Interfaces.Model.MethodHeaderDTO) Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.AssignSampleMethodCells
        ' Finds the sample method row matching all seven key parts of the DTO. Each .Value throws
        ' if that part of the DTO is empty, and a missing row yields Nothing rather than an
        ' exception.
        Dim lMethod As RnD.Model.EF.RndvScMe = RnD.Common.Enums.EnumExtensions.FirstOrDefault(Session.Context.RndvScMe,
                                            Function(x) x.SC = aMethod.SampleId.Value _
                                            AndAlso x.PG = aMethod.ParameterGroup.Value _
                                            AndAlso x.PGNODE = aMethod.ParameterGroupNode.Value _
                                            AndAlso x.PA = aMethod.Parameter.Value _
                                            AndAlso x.PANODE = aMethod.ParameterNode.Value _
                                            AndAlso x.ME = aMethod.ID.Value _
                                            AndAlso x.MENODE = aMethod.MethodNode.Value)
        If lMethod IsNot Nothing Then
            ' The located method row and the sample ID from the DTO are handed to the Plate
            ' helper, which assigns the method to the given well.
            Plate.AssignMethodsCells(aPlateId, aMethod.SampleId.Value, aPLateWell, lMethod)
        Else
            ' A missing method row becomes a translated business exception, so nothing is
            ' assigned.
            Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("MethodNotFound")))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Custom function file name used by GetPlatesForRequestAssignment.
    ''' </summary>
    Private mPlateListForRequestCustomFunctionName As String = "GetPlatesForRequest.vb"
    ''' <summary>
    ''' Method used for selecting the set of plates where the samples of a specified request could be assigned 
    ''' </summary>
    Public Function GetPlatesForSampleAssignment(aObjectType As String, aSampleIdSets As List(Of RnD.BusinessLayer.Interfaces.Model.SampleKeys)) As RnD.BusinessLayer.Interfaces.Model.PlatesPlateTypes Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.GetPlatesForSampleAssignment
        Dim lObjectType As RnD.Common.Enums.ObjectType = GetObjectType(aObjectType)
        ' The object type string chooses the lookup custom function, parsed by the same
        ' exact-match rules as AssignSamples.
        Dim lCustomFunctionName As String = PlateCustomFunctions.GetCustomFunctionNameByObjectType(lObjectType)
        Dim lPlatesAssignmentCustomFunction As RnD.CustomFunctionTypes.IGetPlateForSamples = PlateCustomFunctions.GetPlateForSampleCustomFunction(lCustomFunctionName)
        Dim lSamplesForAssignment As List(Of RnD.Model.ISample) = GetSampleEntitiesForCustomization(aSampleIdSets)
        ' The custom function returns plate IDs grouped by plate type and version.
        Dim lPlatesAndPlateTypes As RnD.CustomFunctionTypes.PlatesAndPlateTypes = PlateCustomFunctions.ExecuteGetPlateCustomFunction(lPlatesAssignmentCustomFunction, lCustomFunctionName, lSamplesForAssignment)
        Dim lPlatesPlateTypes As New RnD.BusinessLayer.Interfaces.Model.PlatesPlateTypes
        ' Only the plate type groups are carried into the result. Each type DTO holds its own
        ' plate DTOs, including free well counts, built by GetPlateTypeIds.
        lPlatesPlateTypes.PlateTypes = GetPlateTypeIds(lPlatesAndPlateTypes.PlateTypes)
        Return lPlatesPlateTypes
    End Function
    ''' <summary>
    ''' Method used for selecting the set of plates where the method results of a specified sample could be assigned 
    ''' </summary>
    Public Function GetPlatesForMethodAssignment(aMethodIdSets As List(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys)) As RnD.BusinessLayer.Interfaces.Model.PlatesPlateTypes Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.GetPlatesForMethodAssignment
        ' This resolver takes no name, unlike the sample and request variants, so the method
        ' lookup always uses one fixed function.
        Dim lPlatesAssignmentCustomFunction As RnD.CustomFunctionTypes.IGetPlateForMethods = PlateCustomFunctions.GetPlateForMethodCustomFunction()
        ' Each key is passed to GetMethod as-is, without .Value, so null handling for the key
        ' parts is left to SampleParameterMethods.
        Dim lMethodForAssignment As List(Of RnD.Model.IMethod) = GetMethodEntitiesForCustomization(aMethodIdSets)
        Dim lPlatesAndPlateTypes As RnD.CustomFunctionTypes.PlatesAndPlateTypes = PlateCustomFunctions.ExecuteGetPlateForMethodCustomFunction(lPlatesAssignmentCustomFunction, lMethodForAssignment)
        Dim lPlatesPlateTypes As New RnD.BusinessLayer.Interfaces.Model.PlatesPlateTypes
        ' Builds the same nested type-then-plate structure as the sample variant.
        lPlatesPlateTypes.PlateTypes = GetPlateTypeIds(lPlatesAndPlateTypes.PlateTypes)
        Return lPlatesPlateTypes
    End Function


    Public Function GetPlatesForRequestAssignment(aRequestIdSets As List(Of RnD.BusinessLayer.Interfaces.Model.RequestKeys)) As RnD.BusinessLayer.Interfaces.Model.PlatesPlateTypes Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.GetPlatesForRequestAssignment
        Dim lCustomFunctionName As String = mPlateListForRequestCustomFunctionName
        Dim lPlatesAssignmentCustomFunction As RnD.CustomFunctionTypes.IGetPlateForRequests = PlateCustomFunctions.GetPlateForRequestCustomFunction(lCustomFunctionName)
        ' Fails with RequestNotExists on the first unknown request ID, before the custom function
        ' is run.
        Dim lRequestsForAssignment As List(Of RnD.Model.IRequest) = GetRequestEntitiesForCustomization(aRequestIdSets)
        Dim lPlatesAndPlateTypes As RnD.CustomFunctionTypes.PlatesAndPlateTypes = PlateCustomFunctions.ExecuteGetPlateCustomFunction(lPlatesAssignmentCustomFunction, lCustomFunctionName, lRequestsForAssignment)
        Dim lPlatesPlateTypes As New RnD.BusinessLayer.Interfaces.Model.PlatesPlateTypes
        ' Plate types and their plates are rebuilt from the database, one read per type and per
        ' plate.
        lPlatesPlateTypes.PlateTypes = GetPlateTypeIds(lPlatesAndPlateTypes.PlateTypes)
        Return lPlatesPlateTypes
    End Function

    ''' <summary>
    ''' Custom function file name used by GetSamplesForPlateAssignment.
    ''' </summary>
    Private mSampleListForPlateCustomFunctionName As String = "GetSamplesForPlate.vb"
    ''' <summary>
    ''' Method used for selecting the set of samples of a specified request that could be assigned in the plate
    ''' </summary>
    Public Function GetSamplesForPlateAssignment(aPlateId As Decimal, aRowNumber As Decimal, aColumnNumber As Decimal) As RnD.BusinessLayer.Interfaces.Model.SamplesToAssign Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.GetSamplesForPlateAssignment
        Dim lCustomFunctionName As String = mSampleListForPlateCustomFunctionName
        Dim lSamplesAssignmentCustomFunction As RnD.CustomFunctionTypes.IGetSamplesForPlate = PlateCustomFunctions.GetSamplesForPlateCustomFunction(lCustomFunctionName)
        ' The custom function receives only the plate ID and well position and returns a flat list
        ' of sample IDs. No authorization check is made here.
        Dim lSamples As RnD.CustomFunctionTypes.Samples = PlateCustomFunctions.ExecuteGetSamplesCustomFunction(lSamplesAssignmentCustomFunction, lCustomFunctionName, aPlateId, aRowNumber, aColumnNumber)
        Dim lSamplesToAssign As New RnD.BusinessLayer.Interfaces.Model.SamplesToAssign
        ' The IDs are turned into assignment DTOs by the Sample helper.
        lSamplesToAssign.Samples = GetSampleIds(lSamples.SampleIds)
        Return lSamplesToAssign
    End Function

    ''' <summary>
    ''' Custom function file name used by GetRequestsForPlateAssignment.
    ''' </summary>
    Private mRequestListCustomFunctionName As String = "GetRequestsForPlate.vb"
    ''' <summary>
    ''' Method used for selecting the set of requests that could be assigned in the specified plate
    ''' </summary>
    Friend Function GetRequestsForPlateAssignment(aPlateIdSets As List(Of RnD.BusinessLayer.Interfaces.Model.PlateKeys)) As RnD.BusinessLayer.Interfaces.Model.RequestsAndRequestTypes Implements RnD.BusinessLayer.Interfaces.Plate.IPlateAssignProcedure.GetRequestsForPlateAssignment
        Dim lCustomFunctionName As String = mRequestListCustomFunctionName
        Dim lRequestsAssignmentCustomFunction As RnD.CustomFunctionTypes.IGetRequestsForPlate = PlateCustomFunctions.GetRequestsForPlateCustomFunction(lCustomFunctionName)
        ' Each plate key is loaded and wrapped in order, as in AssignPlatesToRequest.
        Dim lPlates As List(Of RnD.Model.IPlate) = GetPlateEntitiesForCustomization(aPlateIdSets)
        Dim lRequestAndRequestType As RnD.CustomFunctionTypes.RequestsAndRequestTypes = PlateCustomFunctions.ExecuteGetRequestCustomFunction(lRequestsAssignmentCustomFunction, lCustomFunctionName, lPlates)
        ' The result groups requests by request type, and each group is rebuilt from the database
        ' by PrepareRequestsAndRequestTypes.
        Return PrepareRequestsAndRequestTypes(lRequestAndRequestType)
    End Function

    ''' <summary>
    ''' Maps the caller's object type string to the enum by exact, case-sensitive match. "Sample"
    ''' gives Sample, while "sample" or Nothing gives Undefined. "SampleMethod" maps to Method, not
    ''' to a separate value.
    ''' </summary>
    Private Function GetObjectType(ByVal aObjectType As String) As RnD.Common.Enums.ObjectType
        Dim lObjectType As RnD.Common.Enums.ObjectType
        Select Case aObjectType
            Case "Sample"
                lObjectType = RnD.Common.Enums.ObjectType.Sample
            Case "Request"
                lObjectType = RnD.Common.Enums.ObjectType.REQUEST
            Case "SampleMethod"
                lObjectType = RnD.Common.Enums.ObjectType.Method
            Case Else
                lObjectType = RnD.Common.Enums.ObjectType.Undefined
        End Select

        Return lObjectType
    End Function
    ''' <summary>
    ''' Copies only the request type groups from the custom result. Each group is resolved to its
    ''' type record and request records by GetRequestTypeIds.
    ''' </summary>
    Private Function PrepareRequestsAndRequestTypes(ByVal aRequestIdsToAssign As RnD.CustomFunctionTypes.RequestsAndRequestTypes) As RnD.BusinessLayer.Interfaces.Model.RequestsAndRequestTypes
        Dim result As New RnD.BusinessLayer.Interfaces.Model.RequestsAndRequestTypes
        result.RequestTypes = GetRequestTypeIds(aRequestIdsToAssign.RequestTypes)
        Return result
    End Function
    ''' <summary>
    ''' Turns plate keys into customization objects, keeping input order. Each key's PlateId.Value
    ''' throws if the key has no ID.
    ''' </summary>
    Private Function GetPlateEntitiesForCustomization(ByVal aPlateIds As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.PlateKeys)) As List(Of RnD.Model.IPlate)
        Dim lPlates As New List(Of RnD.Model.IPlate)
        For Each lKeys As RnD.BusinessLayer.Interfaces.Model.PlateKeys In aPlateIds
            Dim lPlate As RnD.Model.EF.RndvPl = Plate.GetPlate(lKeys.PlateId.Value)
            Dim lPlateHeaderDTO As New RnD.BusinessLayer.Interfaces.Model.PlateHeaderDTO
            ' The plate record is first mapped onto a header DTO because the customization factory
            ' works from DTOs, not entity records.
            Call RnD.BusinessLayer.EF.Common.CustomMapper.Map(lPlate, lPlateHeaderDTO)
            Dim lCustomizationObject As RnD.Model.ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lPlateHeaderDTO)
            ' The factory returns ICustomizationObject, and adding it to a List(Of IPlate) relies
            ' on a runtime conversion. It succeeds only if the returned object also implements
            ' IPlate.
            lPlates.Add(lCustomizationObject)
        Next
        Return lPlates
    End Function
    ''' <summary>
    ''' Finds the plate type well by its four-part key: type, version, row and column. It throws the
    ''' translated WellNotFound exception when there is no match.
    ''' </summary>
    Private Function GetWellEntityForCustomization(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNumber As Decimal, aColumnNumber As Decimal) As RnD.Model.IPlateTypeWell
        Dim lTypeWell As RnD.Model.EF.RndvPltWell = Session.Context.RndvPltWell.FindFast(Session.Context, aPlateTypeId, aPlateTypeVersion, aRowNumber, aColumnNumber)
        If lTypeWell Is Nothing Then
            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("WellNotFound"))
        End If
        Dim lPlateTypeWellDTO As New RnD.BusinessLayer.Interfaces.Model.PlateTypeWellDTO
        Call RnD.BusinessLayer.EF.Common.CustomMapper.Map(lTypeWell, lPlateTypeWellDTO)
        ' The well record is mapped to a DTO and then wrapped, the same two-step path used for
        ' plates, samples and requests.
        Return Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lPlateTypeWellDTO)
    End Function
    ''' <summary>
    ''' Builds sample customization objects in input order. An empty key list gives an empty list,
    ''' and a missing SampleId makes .Value throw.
    ''' </summary>
    Private Function GetSampleEntitiesForCustomization(ByVal aSampleIdSets As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.SampleKeys)) As List(Of RnD.Model.ISample)
        Dim lSamples As New List(Of RnD.Model.ISample)
        For Each lKeys As RnD.BusinessLayer.Interfaces.Model.SampleKeys In aSampleIdSets
            ' The Sample helper returns a sequence record, which is then mapped to a header DTO
            ' before wrapping.
            Dim lSample As SampleSequenceRecord = Sample.GetSample(lKeys.SampleId.Value)
            Dim lSampleHeaderDTO As New RnD.BusinessLayer.Interfaces.Model.SampleHeaderDTO
            Call RnD.BusinessLayer.EF.Common.CustomMapper.Map(lSample, lSampleHeaderDTO)
            Dim lCustomizationObject As RnD.Model.ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lSampleHeaderDTO)
            lSamples.Add(lCustomizationObject)
        Next
        Return lSamples
    End Function
    ''' <summary>
    ''' Builds method customization objects. Unlike the other converters, the full method DTO from
    ''' GetMethod goes straight to the factory without a mapping step.
    ''' </summary>
    Private Function GetMethodEntitiesForCustomization(ByVal aMethodIdSets As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.MethodKeys)) As List(Of RnD.Model.IMethod)
        Dim lMethods As New List(Of RnD.Model.IMethod)
        For Each lMethodKeys As RnD.BusinessLayer.Interfaces.Model.MethodKeys In aMethodIdSets
            Dim lMethod As RnD.BusinessLayer.Interfaces.Model.MethodFullDTO = SampleMethods.GetMethod(lMethodKeys.SampleId, lMethodKeys.ParameterGroup, lMethodKeys.ParameterGroupNode, lMethodKeys.Parameter, lMethodKeys.ParameterNode, lMethodKeys.MethodId, lMethodKeys.MethodNode)
            Dim lCustomizationMethod As RnD.Model.ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lMethod)
            lMethods.Add(lCustomizationMethod)
        Next
        Return lMethods
    End Function

    ''' <summary>
    ''' Builds request customization objects in input order. The first unknown ID stops the loop
    ''' with RequestNotExists.
    ''' </summary>
    Private Function GetRequestEntitiesForCustomization(ByVal aRequestIdSets As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.RequestKeys)) As List(Of RnD.Model.IRequest)
        Dim lRequests As New List(Of RnD.Model.IRequest)
        For Each lKeys As RnD.BusinessLayer.Interfaces.Model.RequestKeys In aRequestIdSets
            Dim lRequest As RequestRecord = GetRequest(lKeys.RequestId.Value)
            Dim lRequestHeaderDTO As New RnD.BusinessLayer.Interfaces.Model.RequestHeaderDTO
            Call RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequest, lRequestHeaderDTO)
            Dim lCustomizationObject As RnD.Model.ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lRequestHeaderDTO)
            lRequests.Add(lCustomizationObject)
        Next
        Return lRequests
    End Function

    ''' <summary>
    ''' Builds one plate DTO per ID, including its free well count. For example, two IDs give two
    ''' plate reads and two free-well counts, in the given order.
    ''' </summary>
    Private Function GetPlateIds(ByVal aPlateIDs As System.Collections.Generic.List(Of Decimal)) As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.PlateForSampleAssignmentDTO)
        Dim lPlates As New List(Of RnD.BusinessLayer.Interfaces.Model.PlateForSampleAssignmentDTO)
        For Each lPlateID As Decimal In aPlateIDs
            Dim lPlate As RnD.Model.EF.RndvPl = Plate.GetPlate(lPlateID)
            Dim lPlateDTO As New RnD.BusinessLayer.Interfaces.Model.PlateForSampleAssignmentDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lPlate, lPlateDTO)
            ' The free well count is worked out from the plate's own type, version and
            ' ROW_MAX/COL_MAX bounds. .Value throws if the plate has no type or version.
            lPlateDTO.FreeWellsNr = _
                Plate.GetPlateFreeWellsCount(lPlate.PL, _
                    lPlate.PT.Value, _
                    lPlate.PT_VERSION.Value, _
                    lPlate.ROW_MAX, lPlate.COL_MAX, _
                    False)
            lPlates.Add(lPlateDTO)
        Next
        Return lPlates
    End Function
    ''' <summary>
    ''' Resolves each request ID into an assignment DTO in order. It throws RequestNotExists on the
    ''' first unknown ID.
    ''' </summary>
    Private Function GetRequestIds(ByVal lRequestIds As System.Collections.Generic.List(Of Decimal)) As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.RequestForPlateAssignmentDTO)
        Dim lRequests As New List(Of RnD.BusinessLayer.Interfaces.Model.RequestForPlateAssignmentDTO)
        For Each lRequestId As Decimal In lRequestIds
            Dim lRequest As RequestRecord = GetRequest(lRequestId)
            Dim lRequestDTO As New RnD.BusinessLayer.Interfaces.Model.RequestForPlateAssignmentDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequest, lRequestDTO)
            lRequests.Add(lRequestDTO)
        Next

        Return lRequests
    End Function
    ''' <summary>
    ''' The Sample helper does the record lookups and DTO mapping for the whole ID list at once.
    ''' </summary>
    Private Function GetSampleIds(ByVal aSampleIds As System.Collections.Generic.List(Of Decimal)) As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.SampleForPlateAssignmentDTO)
        Return Sample.GetSamplesForPlateAssignment(aSampleIds)
    End Function
    ''' <summary>
    ''' Turns the custom function's type groups into nested DTOs. For example, a result with two
    ''' plate types holding three and one plate IDs gives two type DTOs, each holding its own plate
    ''' DTOs in the original order.
    ''' </summary>
    Private Function GetPlateTypeIds(ByVal aPlateTypeIds As List(Of RnD.CustomFunctionTypes.PlatesAndPlateTypes.PlateType)) As System.Collections.Generic.List(Of RnD.BusinessLayer.Interfaces.Model.PlateTypeForAssignmentDTO)
        Dim lPlateTypes As New List(Of RnD.BusinessLayer.Interfaces.Model.PlateTypeForAssignmentDTO)
        For Each lPlateTypeId As RnD.CustomFunctionTypes.PlatesAndPlateTypes.PlateType In aPlateTypeIds
            ' Each group's type is looked up by ID and version, so one type appearing with two
            ' versions gives two separate type DTOs.
            Dim lPlateType As RnD.Model.EF.RndvPlt = Plate.GetPlateType(lPlateTypeId.PlateTypeId, lPlateTypeId.PlateTypeVersion)
            Dim lPlatesForAssignment As List(Of RnD.BusinessLayer.Interfaces.Model.PlateForSampleAssignmentDTO) = GetPlateIds(lPlateTypeId.PlateIds)
            Dim lPlateTypeDTO As New RnD.BusinessLayer.Interfaces.Model.PlateTypeForAssignmentDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lPlateType, lPlateTypeDTO)
            lPlateTypeDTO.Plates = lPlatesForAssignment
            lPlateTypes.Add(lPlateTypeDTO)
        Next
        Return lPlateTypes
    End Function
    ''' <summary>
    ''' Turns request type groups into nested DTOs. Each group's type is resolved by ID and version,
    ''' and its request IDs become request DTOs in order. An unknown type or request throws a
    ''' translated business exception.
    ''' </summary>
    Private Function GetRequestTypeIds(ByVal lRequestTypes As List(Of RnD.CustomFunctionTypes.RequestsAndRequestTypes.RequestType)) As List(Of RnD.BusinessLayer.Interfaces.Model.RequestTypeForPlateDTO)
        Dim lResult As New List(Of RnD.BusinessLayer.Interfaces.Model.RequestTypeForPlateDTO)
        For Each lRequestsAndRequestType As RnD.CustomFunctionTypes.RequestsAndRequestTypes.RequestType In lRequestTypes
            Dim lRequestType As RequestTemplateRecord = GetRequestType(lRequestsAndRequestType.RequestTypeId, lRequestsAndRequestType.RequestTypeVersion)
            Dim lRequestIds As List(Of Decimal) = lRequestsAndRequestType.RequestIds
            Dim lRequests As New List(Of RnD.BusinessLayer.Interfaces.Model.RequestForPlateAssignmentDTO)
            For Each lRequestId As Decimal In lRequestIds
                Dim lRequest As RequestRecord = GetRequest(lRequestId)
                Dim lRequestDTO As New RnD.BusinessLayer.Interfaces.Model.RequestForPlateAssignmentDTO
                RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequest, lRequestDTO)
                lRequests.Add(lRequestDTO)
            Next
            Dim lRequestTypeDTO As New RnD.BusinessLayer.Interfaces.Model.RequestTypeForPlateDTO
            RnD.BusinessLayer.EF.Common.CustomMapper.Map(lRequestType, lRequestTypeDTO)
            lRequestTypeDTO.Requests = lRequests
            lResult.Add(lRequestTypeDTO)
        Next
        Return lResult
    End Function
    ''' <summary>
    ''' Looks a request up by ID and throws the translated RequestNotExists exception instead of
    ''' returning Nothing, so callers never get a missing request.
    ''' </summary>
    Private Function GetRequest(ByVal aRequestId As Decimal) As RequestRecord
        Dim lResult As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)
        If lResult Is Nothing Then
            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("RequestNotExists"))
        End If
        Return lResult
    End Function
    ''' <summary>
    ''' Looks a request type up by ID and version. A missing record throws the translated
    ''' RequestTypeNotFound exception.
    ''' </summary>
    Private Function GetRequestType(ByVal aRequestTypeId As Decimal, aRequestTypeVersion As Decimal) As RequestTemplateRecord
        Dim lResult As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aRequestTypeId, aRequestTypeVersion)
        If lResult Is Nothing Then
            Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("RequestTypeNotFound"))
        End If
        Return lResult
    End Function
    ''' <summary>
    ''' Copies the custom validation result into the interface DTO and folds failed sample IDs into
    ''' the message. The result argument must not be Nothing, because its properties are read
    ''' directly.
    ''' </summary>
    Private Function ProcessValidationResult(ByVal aCustomResult As RnD.Model.ISampleToPlateValidationResult) As RnD.BusinessLayer.Interfaces.Model.SampleToPlateAssignmentValidation
        Dim lResult As New RnD.BusinessLayer.Interfaces.Model.SampleToPlateAssignmentValidation
        lResult.Message = aCustomResult.ValidationMessage
        ' With no failed IDs, whether the list is Nothing or empty, the message stays exactly the
        ' custom ValidationMessage.
        If aCustomResult.FailedSampleIds IsNot Nothing AndAlso aCustomResult.FailedSampleIds.Count > 0 Then
            Dim lMessageBuilder As New System.Text.StringBuilder
            ' The failed IDs are appended directly after the message, with no separator added. For
            ' example, a message of "Failed: " with IDs A and B gives "Failed: A, B".
            lMessageBuilder.Append(aCustomResult.ValidationMessage)
            For Each lMessage As String In aCustomResult.FailedSampleIds
                lMessageBuilder.Append(lMessage)
                lMessageBuilder.Append(", ")
            Next
            ' Removes the trailing ", " left by the loop. This can't underflow, because the loop
            ' ran at least once and added those two characters.
            lMessageBuilder.Remove(lMessageBuilder.ToString.Length - 2, 2)
            lResult.Message = lMessageBuilder.ToString
        End If
        ' Assigned sample IDs are passed through from the custom result unchanged.
        lResult.AssignedSampleIds = aCustomResult.AssignedSampleIds
        Return lResult
    End Function
End Class
End Namespace
