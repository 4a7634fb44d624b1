Imports RnD.Common.SubstitutionSyntax
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model
Imports RnD.Model.Interfaces
Imports System.Text

Namespace SubstitutionFunctions
    Friend Class Utilities
        Implements ISubstitutable
        Public Function SamplePrintParameters(ByVal aSample As SampleFullDTO) As String
            Dim sb As New StringBuilder()
            For Each pg In aSample.ParameterGroups
                sb.AppendLine(pg.ShortDescription)
                sb.AppendLine("----------")
                For Each p In pg.Parameters
                    sb.AppendLine($"{p.ShortDescription}: {p.ValueF}")
                Next
                ' A blank line separates one parameter group from the next.
                sb.AppendLine("")
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Return number of samples in request
        ''' </summary>
        ''' <param name="aRequest">Request</param>
        ''' <returns>Number of samples</returns>
        ''' <example>{Utilities->CountOfSamplesInRequest({Rq})}</example>
        Public Function CountOfSamplesInRequest(ByVal aRequest As IRequest) As String
            ' Returns the count as text for use in substitution output.
            Return aRequest.Samples.Count.ToString
        End Function

        Public Function GetSampleParametersInStatus(ByVal aStatuses As String, ByVal aSample As ISample) As IEnumerable(Of IParameter)
            ' aStatuses is a comma-separated list, trimmed and compared with each parameter's
            ' Status text. For example, 'Planned, Done' matches 'Planned' or 'Done', and the match
            ' is case-sensitive.
            Dim statuses As IEnumerable(Of String) = aStatuses.Split(","c).Select(Function(x) x.Trim())

            Return aSample.ParameterGroups.SelectMany(Function(xPg) xPg.Parameters.Where(Function(xPa) statuses.Contains(xPa.Status.ToString)))
        End Function

        ''' <summary>
        ''' ChildRequestsOf tag is here to allow "request structure" functionality from Old R&D in the
        ''' Mail tab recepients mechanism configuration. Give array/collection of requests and nested tags will
        ''' let you configure custom filters.
        ''' </summary>
        ''' <example>{Utilities->ChildRequestsOf({Rq})}</example>
        Public Function ChildRequestsOf(aRequest As IRequest) As IEnumerable(Of IRequest)
            ' Returns Nothing, not an empty collection, when the request or its child list is
            ' missing.
            If aRequest Is Nothing OrElse aRequest.ChildRequests Is Nothing Then
                Return Nothing
            End If
            Return aRequest.ChildRequests
        End Function
    End Class
End Namespace
