' Resolves plate-related custom functions by name and runs them so that every failure reaches
' callers as a BusinessException. The Get and TryGet methods ask CustomFunctionResolver for an
' implementation of one specific interface and turn a Nothing result into a translated
' CustomFunctionNotFound error. Callers then hand that instance to the matching Execute or
' TryExecute method. Each of those wraps its single call in a CustomCodeStopwatchScope bound to
' the base-class Session, logs any exception and rethrows a translated BusinessException. Two
' mapping methods pick one of the fixed script names held in the readonly fields from an
' ObjectType.
Imports System.ServiceModel
Imports LorriVio.Logger
Imports LorriVio.SolverWrapper.Common
Imports RnD.AntlrFormulaParser.Resolvers
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.CustomFunctionTypes
Imports RnD.Model


Namespace Plate
Public Class PlateCustomFunctions
    Inherits BusinessObject
    Implements IPlateCustomFunctions

    ''' <summary>
    ''' Shared across instances; the logger is obtained for the Plate type, so entries from this
    ''' class are recorded under that type's logger name.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(Plate))

    ''' <summary>
    ''' Fixed script names used where callers do not supply their own. The first three are
    ''' plate-list lookups and the last three are sample-assignment scripts, chosen per ObjectType
    ''' by the two mapping methods below. mWorkListPlateListCustomFunctionName also serves as both
    ''' the resolved name and the error-message name for the method-based plate lookup.
    ''' </summary>
    Private ReadOnly mPlateListCustomFunctionName As String = "GetPlatesForSample.vb"
    Private ReadOnly mRequestPlateListCustomFunctionName As String = "GetPlatesForRequestSample.vb"
    Private ReadOnly mWorkListPlateListCustomFunctionName As String = "GetPlatesForWorkListSample.vb"
    Private ReadOnly mSampleAssignmentCustomFunctionName As String = "AssignSamplesToPlate.vb"
    Private ReadOnly mRequestSampleAssignmentCustomFunctionName As String = "AssignRequestSamplesToPlate.vb"
    Private ReadOnly mWorklistSampleAssignmentCustomFunctionName As String = "AssignWorklistSamplesToPlate.vb"

    ''' <summary>
    ''' Friend, so only code in this assembly can create the object; the session passed to the base
    ''' class becomes the Session that every stopwatch scope here is opened against.
    ''' </summary>
    Friend Sub New(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Runs the assignment script for a plate identified by its short description. The Using block
    ''' sits inside the Try, so the stopwatch scope is disposed before the Catch runs, even when the
    ''' script throws.
    ''' </summary>
    Public Sub TryExecutePlateSampleAssignmentCustomFunction(lCustomFunction As IPlateSampleAssignment, lPlateShortDesc As String, lSampleEntitiesForCustomization As List(Of ISample), lCustomFunctionName As String) Implements IPlateCustomFunctions.TryExecutePlateSampleAssignmentCustomFunction

        Try
            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                lCustomFunction.AssignSamplesToPlate(lPlateShortDesc, lSampleEntitiesForCustomization)
            End Using
        Catch ex As Exception
            ' Unlike most handlers here, both the log text and the user message include the
            ' original exception message.
            Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(IPlateSampleAssignment).Name}' failed: {ex.Message}!"
            ' The exception object is handed to the logger, while the BusinessException thrown
            ' next is built from text only and carries no inner exception.
            Log.Error(lErrorMessage, ex)
            ' The SampleAssignCustomFunctionInvocation template receives three arguments: {0} the
            ' script name, {1} the inner message, {2} the interface name, e.g.
            ' AssignSamplesToPlate.vb, the script's own error text, IPlateSampleAssignment.
            Throw New BusinessException(String.Format(GetTranslatedException("SampleAssignCustomFunctionInvocation"), lCustomFunctionName, ex.Message, GetType(IPlateSampleAssignment).Name))
        End Try
    End Sub

    ''' <summary>
    ''' Variant that asks the script to validate and place samples into one well of a plate given by
    ''' id; the script's validation result goes back to the caller unchanged.
    ''' </summary>
    Public Function TryExecuteValidatedSampleAssignmentCustomFunction(lCustomFunction As IPlateSampleAssignment, lPlateId As Decimal, lWell As IPlateTypeWell, lSampleEntitiesForCustomization As List(Of ISample), lCustomFunctionName As String) As ISampleToPlateValidationResult Implements IPlateCustomFunctions.TryExecuteValidatedSampleAssignmentCustomFunction
        ' Left without an initial value: it is assigned on success, and the only other path leaves
        ' through the Throw, so the Return never sees it unset.
        Dim assignResult As ISampleToPlateValidationResult
        Try
            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                assignResult = lCustomFunction.AssignValidatedSamplesToPlate(lPlateId, lWell, lSampleEntitiesForCustomization)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(IPlateSampleAssignment).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            ' CustomFunctionInvocation takes two arguments, the script name and the interface
            ' name; the inner message is kept only in the log.
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), lCustomFunctionName, GetType(IPlateSampleAssignment).Name))
        End Try
        Return assignResult
    End Function

    ''' <summary>
    ''' Overload for a single sample given as a Decimal into one well. No script name is passed in,
    ''' so the messages always cite mSampleAssignmentCustomFunctionName, whichever implementation
    ''' the caller resolved.
    ''' </summary>
    Public Sub TryExecutePlateSampleAssignmentCustomFunction(lCustomFunction As IPlateSampleAssignment, lPlateId As Decimal, lWell As IPlateTypeWell, lSampleEntitiesForCustomization As Decimal) Implements IPlateCustomFunctions.TryExecutePlateSampleAssignmentCustomFunction

        Try
            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                ' The fourth argument is always True on this path; its meaning is defined by the
                ' script interface.
                lCustomFunction.AssignSampleToPlate(lPlateId, lWell, lSampleEntitiesForCustomization, True)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{mSampleAssignmentCustomFunctionName}' of type '{GetType(IPlateSampleAssignment).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), mSampleAssignmentCustomFunctionName, GetType(IPlateSampleAssignment).Name))
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as the sample assignment by short description, but for requests; the translated
    ''' message again carries the inner exception text as its second argument.
    ''' </summary>
    Public Sub TryExecutePlateRequestAssignmentCustomFunction(lCustomFunction As IPlateRequestAssignment, lPlateShortDesc As String, lRequestEntitiesForCustomization As List(Of IRequest), lCustomFunctionName As String) Implements IPlateCustomFunctions.TryExecutePlateRequestAssignmentCustomFunction

        Try
            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                lCustomFunction.AssignRequestsToPlate(lPlateShortDesc, lRequestEntitiesForCustomization)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(IPlateRequestAssignment).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("SampleAssignCustomFunctionInvocation"), lCustomFunctionName, ex.Message, GetType(IPlateRequestAssignment).Name))
        End Try
    End Sub

    ''' <summary>
    ''' Assigns a list of plates to one request, distinguishing business failures raised by the
    ''' script from all other errors.
    ''' </summary>
    Public Sub TryExecutePlatesToRequestAssignmentCustomFunction(lCustomFunction As IPlatesToRequestAssignment, lRequestId As Decimal, lPlatEntitiesForCustomization As List(Of IPlate), lCustomFunctionName As String) Implements IPlateCustomFunctions.TryExecutePlatesToRequestAssignmentCustomFunction
        Try
            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                lCustomFunction.AssignPlatesToRequest(lRequestId, lPlatEntitiesForCustomization)
            End Using
        Catch ex As BusinessException
            Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(IPlatesToRequestAssignment).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("PlateAlreadyAssignedToRequest"), lCustomFunctionName, GetType(IPlatesToRequestAssignment).Name))
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(IPlatesToRequestAssignment).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), lCustomFunctionName, GetType(IPlatesToRequestAssignment).Name))
        End Try

    End Sub

    ''' <summary>
    ''' Resolves an IPlateSampleAssignment by name. A Nothing from the resolver becomes a
    ''' CustomFunctionNotFound BusinessException with the name as {0}, so callers can pass the
    ''' returned instance straight to the TryExecute methods without a null check. The resolve
    ''' methods below follow the same pattern for their own interfaces.
    ''' </summary>
    Public Function TryGetPlateSampleAsssignmentCustomFunction(aCustomFunctionName As String) As IPlateSampleAssignment Implements IPlateCustomFunctions.TryGetPlateSampleAsssignmentCustomFunction
        Dim lCustomFunc As IPlateSampleAssignment = CustomFunctionResolver.GetCustomFunction(Of IPlateSampleAssignment)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    ''' <summary>
    ''' Maps the object type to a plate-list script name, e.g. ObjectType.REQUEST gives
    ''' GetPlatesForRequestSample.vb. Any type other than SAMPLE, REQUEST or WORK_LIST yields
    ''' Nothing rather than an error, so the caller sees no failure at this point.
    ''' </summary>
    Public Function GetCustomFunctionNameByObjectType(aObjectType As ObjectType) As String Implements IPlateCustomFunctions.GetCustomFunctionNameByObjectType
        Select Case aObjectType
            Case ObjectType.SAMPLE
                Return mPlateListCustomFunctionName
            Case ObjectType.REQUEST
                Return mRequestPlateListCustomFunctionName
            Case ObjectType.WORK_LIST
                Return mWorkListPlateListCustomFunctionName
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Same mapping for the assignment scripts: SAMPLE gives AssignSamplesToPlate.vb, REQUEST gives
    ''' AssignRequestSamplesToPlate.vb, WORK_LIST gives AssignWorklistSamplesToPlate.vb, and
    ''' anything else gives Nothing.
    ''' </summary>
    Public Function GetAssignCustomFunctionNameByObjectType(aObjectType As ObjectType) As String Implements IPlateCustomFunctions.GetAssignCustomFunctionNameByObjectType
        Select Case aObjectType
            Case ObjectType.SAMPLE
                Return mSampleAssignmentCustomFunctionName
            Case ObjectType.REQUEST
                Return mRequestSampleAssignmentCustomFunctionName
            Case ObjectType.WORK_LIST
                Return mWorklistSampleAssignmentCustomFunctionName
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Pairs with GetPlateForMethodCustomFunction: both use mWorkListPlateListCustomFunctionName,
    ''' so the name in the error message matches the script that was resolved.
    ''' </summary>
    Public Function ExecuteGetPlateForMethodCustomFunction(aCustomFunction As IGetPlateForMethods, lMethodEntitiesForCustomization As List(Of IMethod)) As PlatesAndPlateTypes Implements IPlateCustomFunctions.ExecuteGetPlateForMethodCustomFunction
        ' This starting instance is never returned. On success it is replaced by Execute's result,
        ' which may itself be Nothing, and on failure the method leaves through the Throw.
        Dim lList As PlatesAndPlateTypes = New PlatesAndPlateTypes()
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lList = aCustomFunction.Execute(lMethodEntitiesForCustomization)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{mWorkListPlateListCustomFunctionName}' of type '{GetType(IGetPlateForMethods).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), mWorkListPlateListCustomFunctionName, GetType(IGetPlateForMethods).Name))
        End Try
        Return lList
    End Function

    ''' <summary>
    ''' Overload chosen by parameter type: sample entities go to an IGetPlateForSamples script, and
    ''' request entities (next overload) go to IGetPlateForRequests. Both report failures as
    ''' CustomFunctionInvocationFailed with the caller-supplied name.
    ''' </summary>
    Public Function ExecuteGetPlateCustomFunction(aCustomFunction As IGetPlateForSamples, aCustomFunctionName As String, lSampleEntitiesForCustomization As List(Of Global.RnD.Model.ISample)) As PlatesAndPlateTypes Implements IPlateCustomFunctions.ExecuteGetPlateCustomFunction
        Dim lList As PlatesAndPlateTypes = New PlatesAndPlateTypes()
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lList = aCustomFunction.Execute(lSampleEntitiesForCustomization)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{aCustomFunctionName}' of type '{GetType(IGetPlateForSamples).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aCustomFunctionName, GetType(IGetPlateForSamples).Name))
        End Try
        Return lList
    End Function

    Public Function ExecuteGetPlateCustomFunction(aCustomFunction As IGetPlateForRequests, aCustomFunctionName As String, lSampleEntitiesForCustomization As List(Of Global.RnD.Model.IRequest)) As PlatesAndPlateTypes Implements IPlateCustomFunctions.ExecuteGetPlateCustomFunction
        Dim lList As PlatesAndPlateTypes = New PlatesAndPlateTypes()
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lList = aCustomFunction.Execute(lSampleEntitiesForCustomization)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{aCustomFunctionName}' of type '{GetType(IGetPlateForRequests).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aCustomFunctionName, GetType(IGetPlateForRequests).Name))
        End Try
        Return lList
    End Function

    ''' <summary>
    ''' Inverse lookup: from a list of plates to the requests and request types the script returns.
    ''' </summary>
    Public Function ExecuteGetRequestCustomFunction(aCustomFunction As IGetRequestsForPlate, aCustomFunctionName As String, lPlateEntitiesForCustomization As List(Of IPlate)) As RequestsAndRequestTypes Implements IPlateCustomFunctions.ExecuteGetRequestCustomFunction
        Dim lList As RequestsAndRequestTypes = New RequestsAndRequestTypes()
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lList = aCustomFunction.Execute(lPlateEntitiesForCustomization)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{aCustomFunctionName}' of type '{GetType(IGetRequestsForPlate).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aCustomFunctionName, GetType(IGetRequestsForPlate).Name))
        End Try
        Return lList
    End Function

    ''' <summary>
    ''' Asks the script for the samples at one row and column of the given plate; the three Decimal
    ''' values are forwarded unchanged.
    ''' </summary>
    Public Function ExecuteGetSamplesCustomFunction(aCustomFunction As IGetSamplesForPlate, aCustomFunctionName As String, aPlateID As Decimal, aRowNumber As Decimal, aColumnNumber As Decimal) As Samples Implements IPlateCustomFunctions.ExecuteGetSamplesCustomFunction
        Dim lSamples As Samples = New Samples()
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lSamples = aCustomFunction.Execute(aPlateID, aRowNumber, aColumnNumber)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{aCustomFunctionName}' of type '{GetType(IGetSamplesForPlate).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aCustomFunctionName, GetType(IGetSamplesForPlate).Name))
        End Try
        Return lSamples
    End Function

    ''' <summary>
    ''' Returns the script's free-well count. The manual-assignment flag and the plate, type,
    ''' version and position values are passed through as they are.
    ''' </summary>
    Public Function TryExecuteGetPlateFreeWellsCountCustomFunction(aCustomFunction As IPlateCommonFunctions, aCustomFunctionName As String, aPlateID As Decimal, aPlateType As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColNr As Decimal, aIsManualAssign As Boolean) As Integer Implements IPlateCustomFunctions.TryExecuteGetPlateFreeWellsCountCustomFunction
        ' Inferred as Integer from the literal 0, which matches the function's return type.
        Dim lFreeWellsCount = 0
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lFreeWellsCount = aCustomFunction.GetPlateFreeWellsCount(aPlateID, aPlateType, aPlateTypeVersion, aRowNr, aColNr, aIsManualAssign)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{aCustomFunctionName}' of type '{GetType(IGetPlateForSamples).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aCustomFunctionName, GetType(IGetPlateForSamples).Name))
        End Try
        Return lFreeWellsCount
    End Function

    ''' <summary>
    ''' Returns the list of Decimal values the script yields for a plate type and version, without
    ''' further filtering.
    ''' </summary>
    Public Function TryExecuteGetConfigControlSamplesCustomFunction(aCustomFunction As IPlateCommonFunctions, aCustomFunctionName As String, aPlateTypeID As Decimal, aPlateTypeVersion As Decimal) As List(Of Decimal) Implements IPlateCustomFunctions.TryExecuteGetConfigControlSamplesCustomFunction
        Dim lConfigControlSamplesList As List(Of Decimal) = New List(Of Decimal)
        Try
            Using New CustomCodeStopwatchScope(Session, aCustomFunction)
                lConfigControlSamplesList = aCustomFunction.GetConfigControlSamples(aPlateTypeID, aPlateTypeVersion)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{aCustomFunctionName}' of type '{GetType(IGetPlateForSamples).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), aCustomFunctionName, GetType(IGetPlateForSamples).Name))
        End Try
        Return lConfigControlSamplesList
    End Function

    ''' <summary>
    ''' Request-assignment counterpart of the sample resolver above, feeding
    ''' TryExecutePlateRequestAssignmentCustomFunction.
    ''' </summary>
    Public Function TryGetPlateRequestAsssignmentCustomFunction(aCustomFunctionName As String) As IPlateRequestAssignment Implements IPlateCustomFunctions.TryGetPlateRequestAsssignmentCustomFunction
        Dim lCustomFunc As IPlateRequestAssignment = CustomFunctionResolver.GetCustomFunction(Of IPlateRequestAssignment)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    ''' <summary>
    ''' Resolves the script consumed by TryExecutePlatesToRequestAssignmentCustomFunction.
    ''' </summary>
    Public Function TryGetPlatesToRequestAssignmentCustomFunction(aCustomFunctionName As String) As IPlatesToRequestAssignment Implements IPlateCustomFunctions.TryGetPlatesToRequestAssignmentCustomFunction
        Dim lCustomFunc As IPlatesToRequestAssignment = CustomFunctionResolver.GetCustomFunction(Of IPlatesToRequestAssignment)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    ''' <summary>
    ''' Resolves the interface that both the free-wells executor and the control-samples executor
    ''' take.
    ''' </summary>
    Public Function TryGetPlateCommonCustomFunction(aCustomFunctionName As String) As IPlateCommonFunctions Implements IPlateCustomFunctions.TryGetPlateCommonCustomFunction
        Dim lCustomFunc As IPlateCommonFunctions = CustomFunctionResolver.GetCustomFunction(Of IPlateCommonFunctions)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    Public Function GetPlateForSampleCustomFunction(aCustomFunctionName As String) As IGetPlateForSamples Implements IPlateCustomFunctions.GetPlateForSampleCustomFunction
        Dim lCustomFunc As IGetPlateForSamples = CustomFunctionResolver.GetCustomFunction(Of IGetPlateForSamples)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    ''' <summary>
    ''' Takes no name: it always resolves the script named by mWorkListPlateListCustomFunctionName.
    ''' </summary>
    Public Function GetPlateForMethodCustomFunction() As IGetPlateForMethods Implements IPlateCustomFunctions.GetPlateForMethodCustomFunction
        Dim lCustomFunc As IGetPlateForMethods = CustomFunctionResolver.GetCustomFunction(Of IGetPlateForMethods)(mWorkListPlateListCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), mWorkListPlateListCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    Public Function GetPlateForRequestCustomFunction(aCustomFunctionName As String) As IGetPlateForRequests Implements IPlateCustomFunctions.GetPlateForRequestCustomFunction
        Dim lCustomFunc As IGetPlateForRequests = CustomFunctionResolver.GetCustomFunction(Of IGetPlateForRequests)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    Public Function GetSamplesForPlateCustomFunction(aCustomFunctionName As String) As IGetSamplesForPlate Implements IPlateCustomFunctions.GetSamplesForPlateCustomFunction
        Dim lCustomFunc As IGetSamplesForPlate = CustomFunctionResolver.GetCustomFunction(Of IGetSamplesForPlate)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    Public Function GetRequestsForPlateCustomFunction(aCustomFunctionName As String) As IGetRequestsForPlate Implements IPlateCustomFunctions.GetRequestsForPlateCustomFunction
        Dim lCustomFunc As IGetRequestsForPlate = CustomFunctionResolver.GetCustomFunction(Of IGetRequestsForPlate)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    ''' <summary>
    ''' Resolves the removal script handed to TryExecutePlateSampleRemoveCustomFunction.
    ''' </summary>
    Public Function TryGetRemoveSampleCustomFunction(aCustomFunctionName As String) As IPlateSampleRemoval Implements IPlateCustomFunctions.TryGetRemoveSampleCustomFunction
        Dim lCustomFunc As IPlateSampleRemoval = CustomFunctionResolver.GetCustomFunction(Of IPlateSampleRemoval)(aCustomFunctionName)
        If (lCustomFunc Is Nothing) Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aCustomFunctionName))
        End If
        Return lCustomFunc
    End Function

    ''' <summary>
    ''' Only the plate's PL_VALUE and the sample id reach the script; the rest of the plate entity
    ''' is not passed on.
    ''' </summary>
    Public Sub TryExecutePlateSampleRemoveCustomFunction(lCustomFunction As IPlateSampleRemoval, lPlate As Global.RnD.Model.EF.RndvPl, lSampleId As Decimal, lCustomFunctionName As String) Implements IPlateCustomFunctions.TryExecutePlateSampleRemoveCustomFunction
        Try
            Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                ' A Nothing plate raises NullReferenceException here, inside the Try, so it too
                ' surfaces as the translated CustomFunctionInvocation BusinessException.
                lCustomFunction.RemoveSampleFromPlate(lPlate.PL_VALUE, lSampleId)
            End Using
        Catch ex As Exception
            Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(IPlateSampleRemoval).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), lCustomFunctionName, GetType(IPlateSampleRemoval).Name))
        End Try
    End Sub

End Class
End Namespace
