' Builds the launch command for a stored report and returns it in a header record. GetHeader loads
' the active report row and then calls AssembleCommand. AssembleCommand reloads the stored command
' text and fills in user preference placeholders. It then appends the server and catalog names,
' the per-report arguments and the time zone id. Each argument adds either a plain "&name=value"
' pair or a braced "{name=path}" token, where path is a client object path mapped through
' mObjectPathPieceMap.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.CustomFunctionTypes
Imports RnD.BusinessLayer.EF.Utilities
Imports LorriVio.Logger
Imports System.Transactions
Imports System.Text.RegularExpressions
Imports System.Text

Namespace Report

Public Class Report
    Inherits BusinessObject
    Implements RnD.BusinessLayer.Interfaces.Report.IReport

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' SingleOrDefault throws if more than one active row shares the id; no active row raises
    ''' "ReportNotFound". The Command projected here is replaced by AssembleCommand.
    ''' </summary>
    Public Function GetHeader(aReportId As Decimal) As ReportHeaderDTO Implements RnD.BusinessLayer.Interfaces.Report.IReport.GetHeader
        Dim lReport = Session.Context.RndvRp.Where(Function(i) i.RP = aReportId AndAlso i.ACTIVE = NullableBool.True).Select(Function(item) New ReportHeaderDTO() With {
                                                             .ID = item.RP,
                                                             .Version = item.VERSION,
                                                             .Description = item.DESCRIPTION,
                                                             .Command = item.RP_CMD,
                                                             .ShortDescription = item.SHORT_DESC,
                                                         .UNIQUE_ID = item.UNIQUE_ID}).SingleOrDefault
        If lReport Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("ReportNotFound")))
        End If
        AssembleCommand(lReport)
        Return lReport
    End Function

    Private Sub AssembleCommand(aReport As ReportHeaderDTO)
        ' The row is found again by id and version, so a missing version raises "CommandNotFound"
        ' with the short description and version.
        Dim lReportData As RndvRp = Session.Context.RndvRp.FindFast(Session.Context, aReport.ID, aReport.Version)
        If lReportData Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CommandNotFound"), aReport.ShortDescription, aReport.Version))
        End If

        'first set report command and then handle the preference keys
        aReport.Command = lReportData.RP_CMD
        ' The placeholders must be replaced before the arguments are appended, because the braced
        ' client tokens added later would also match the preference pattern.
        ReplacePreferencesInCommand(aReport.Command)
        aReport.Command = aReport.Command & GetCommandArguments(aReport) & GetTimeZoneCommand()
    End Sub

    Private Function GetTimeZoneCommand() As String
        Return CreateParameter("p_TimeZoneId", Session.TimeZoneId.Value)
    End Function

    Private Function GetCommandArguments(aReport As ReportHeaderDTO) As String
        ' The query is deferred and runs when the loop below enumerates it.
        Dim lCommandArguments = (From lRpCmdArg In Session.Context.RndvRpCmdArg
                                   Where aReport.ID = lRpCmdArg.RP And aReport.Version = lRpCmdArg.VERSION
                                   Select lRpCmdArg.ARGUMENT, lRpCmdArg.VALUE_TP, lRpCmdArg.VALUE, lRpCmdArg.CF)

        Dim lSb As New StringBuilder()

        Dim lServerName As String = Session.Context.Database.Connection.DataSource
        Dim lCatalogName As String = Session.Context.Database.Connection.Database

        ' Server and catalog always come first, ahead of any stored argument.
        lSb.Append(CreateParameter("p_ServerName", lServerName))
        lSb.Append(CreateParameter("p_CatalogName", lCatalogName))

        For Each lArg In lCommandArguments
            ' Value types not listed here add nothing to the command.
            Select Case lArg.VALUE_TP
                Case ArgumentValueType.StaticType
                    lSb.Append(CreateParameter(lArg.ARGUMENT, lArg.VALUE))
                Case ArgumentValueType.Dynamic
                    lSb.Append(GetHandledDynamicParameter(lArg.ARGUMENT, lArg.VALUE))
                Case ArgumentValueType.FunctionBased
                    Dim lValue As String = GetCustomFunctionReturnValue(lArg.CF)
                    ' A failed or empty custom function drops the argument entirely rather than
                    ' sending an empty value.
                    If Not String.IsNullOrEmpty(lValue) Then
                        lSb.Append(CreateParameter(lArg.ARGUMENT, lValue))
                    End If
            End Select
        Next

        Return lSb.ToString
    End Function

    Private Function GetHandledDynamicParameter(aArgumentName As String, aArgumentValue As String) As String
        Dim lResult As String = ""
        ' Backend-known values become plain parameters; everything else is left for the client to
        ' resolve.
        If Not HandleParameterOnBackend(aArgumentName, aArgumentValue, lResult) Then
            ' An array marker moves from the value to the name. For example, name "ids" with value
            ' "Sample.SampleId[]" becomes "ids[]" with path "Sample.SampleId", which is then
            ' mapped piece by piece.
            If aArgumentValue.EndsWith("[]") Then
                aArgumentValue = aArgumentValue.Replace("[]", "")
                aArgumentName &= "[]"
            End If
            Dim lParameterValue = MapDynamicObjectPath(aArgumentValue)
            lResult = CreateClientParameter(aArgumentName, lParameterValue)
        End If
        Return lResult
    End Function

    Private Function HandleParameterOnBackend(aArgumentName As String, aArgumentValue As String, ByRef lResult As String) As Boolean
        ' Only these two exact value strings are resolved on the server; matching is
        ' case-sensitive.
        If aArgumentValue = "storedData.SelectedDatabase" Then
            lResult = CreateParameter(aArgumentName, Session.ConnectionName)
            Return True
        ElseIf aArgumentValue = "utils.BaseURL" Then
            lResult = CreateParameter(aArgumentName, "http://localhost/RndSuiteBackend/api/")
            Return True
        Else
            lResult = ""
            Return False
        End If
    End Function

    Private Function MapDynamicObjectPath(aAbstractObjectPath As String) As String
        Dim lPieces = aAbstractObjectPath.Split("."c)
        If lPieces.Count < 1 Then
            Throw New BusinessException(String.Format(GetTranslatedException("AbstractObject")))
        End If
        ' Pieces without a map entry pass through unchanged, so "Sample.Foo" keeps "Foo".
        Dim lMappedPieces = lPieces.Select(Function(x) If(mObjectPathPieceMap.ContainsKey(x), mObjectPathPieceMap(x), x))
        Return String.Join(".", lMappedPieces)
    End Function

    Private Function CreateClientParameter(aParameterName As String, aParameterValue As String) As String
        ' Doubled braces are literal, so ("ids[]", "SampleFullDTO.ID") gives
        ' "{ids[]=SampleFullDTO.ID}".
        Return String.Format("{{{0}={1}}}", aParameterName, aParameterValue)
    End Function

    Private Function CreateParameter(aParameterName As String, aParameterValue As String) As String
        ' The value is appended as is, with no encoding.
        Return "&" & aParameterName & "=" & aParameterValue
    End Function

#Region "Custom functions"

    Private Function GetCustomFunctionReturnValue(aFunctionName As String) As String
        ' Resolution is outside the Try, so a lookup failure propagates to the caller instead of
        ' being logged.
        Dim lCustomFunc = Session.CustomFunctionResolver.GetCustomFunction(Of ICustomReportData)(aFunctionName)
        Dim lResult As String = Nothing
        Try
            Using lStopwatchScope = New CustomCodeStopwatchScope(Session, lCustomFunc)
                Dim lDateTimeResult As DateTime = lCustomFunc.Execute()
                ' The DateTime result is turned into text with the current culture's default
                ' format.
                lResult = lDateTimeResult.ToString
            End Using
        Catch ex As Exception
            ' Failures inside the timed execution are logged and swallowed, leaving the result
            ' Nothing.
            Log.Warn(String.Format("Executing custom function with ID {0} has failed!", aFunctionName), ex)
        End Try
        Return lResult
    End Function

#End Region

    Private Sub ReplacePreferencesInCommand(ByRef aCommand As String)
        ' The lookbehind and lookahead leave the braces out of each match, and the lazy quantifier
        ' stops at the first closing brace. So "a{X}b{Y}" yields "X" and "Y".
        Dim lMatches As MatchCollection = Regex.Matches(aCommand, "(?<=\{).+?(?=\})")
        For Each lPrefName As Match In lMatches
            Dim lPrefKey As String = lPrefName.Value
            Dim lPrefValue As String = Session.User.Preferences.GetValue(lPrefKey)
            ' A key with no preference value keeps its braced placeholder in the command.
            If Not String.IsNullOrEmpty(lPrefValue) Then
                lPrefKey = "{" & lPrefKey & "}"
                ' Replace substitutes every occurrence of the placeholder, so repeated keys are
                ' filled at once.
                aCommand = aCommand.Replace(lPrefKey, lPrefValue)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps client path pieces to the matching DTO type names or property names. Both "SampleCode"
    ''' and "SampleId" resolve to the sample's ID property.
    ''' </summary>
    Private ReadOnly mObjectPathPieceMap As New Dictionary(Of String, String) From {
        {"SampleCode", Utils.GetPropertyName(Of SampleFullDTO, Decimal?)(Function(x) x.ID)},
        {"SampleId", Utils.GetPropertyName(Of SampleFullDTO, Decimal?)(Function(x) x.ID)},
        {"RequestId", Utils.GetPropertyName(Of RequestFullDTO, Decimal?)(Function(x) x.ID)},
        {"MethodSampleId", Utils.GetPropertyName(Of MethodFullDTO, Decimal?)(Function(x) x.SampleId)},
        {"MethodId", Utils.GetPropertyName(Of MethodFullDTO, Decimal?)(Function(x) x.ID)},
        {"WorksheetId", Utils.GetPropertyName(Of WorksheetFullDTO, Decimal?)(Function(x) x.ID)},
        {"Sample", GetType(SampleFullDTO).Name},
        {"Request", GetType(RequestFullDTO).Name},
        {"Worksheet", GetType(WorksheetFullDTO).Name},
        {"Method", GetType(MethodFullDTO).Name},
        {"SpecificationId", Utils.GetPropertyName(Of SpecificationFullDTO, Decimal?)(Function(x) x.ID)},
        {"SpecificationVersion", Utils.GetPropertyName(Of SpecificationFullDTO, Decimal?)(Function(x) x.Version)},
    {"SpecificationUniqueId", Utils.GetPropertyName(Of SpecificationFullDTO, Decimal?)(Function(x) x.UNIQUE_ID)}}

    Private ReadOnly Log As ILog = LogManager.GetLogger(Me.GetType())

End Class


End Namespace
