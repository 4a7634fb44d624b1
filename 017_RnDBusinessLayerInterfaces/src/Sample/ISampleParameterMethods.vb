' Declares the method-level operations on a sample's test plan. It covers lookups along the key
' chain of sample, parameter group and node, parameter and node, and method and node. It also
' covers filtered, paged header queries with a matching count, reanalysis, cancellation,
' completion, detail creation, and saving an edited list together with the earlier one. Most keys
' here are nullable Decimal; GetMethodReAnalysis, LogAuditForTrainigMode and GetAssignmentResult
' take non-nullable ones.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Interfaces

Namespace Sample
    Public Interface ISampleParameterMethods

        Function ReanalyseMethod(aMethodHeaderDTO As MethodFullDTO) As MethodFullDTO

        Function ReanalysisAllowed(aMethod As MethodHeaderDTO) As Boolean

        ''' <summary>
        ''' The optional arguments default to True for method cells and Nothing for layout fields.
        ''' So GetAll(s, g, gn, p, pn) requests method cells and passes no layout field list.
        ''' </summary>
        Function [GetAll](aSampleId As [Decimal]?, aParameterGroupId As [Decimal]?, aParameterGroupNode As [Decimal]?, aParameterId As [Decimal]?, aParameterNode As [Decimal]?, Optional aIncludeMethodCells As Boolean = True, Optional aLayoutFields As List(Of String) = Nothing) As IEnumerable(Of MethodFullDTO)

        ''' <summary>
        ''' Takes the same filters, ordering, scanned elements and filter expression as
        ''' GetSampleMethodsHeaders, but no skip, take or inner columns. One set of arguments can
        ''' therefore be given to both calls, one for a total and one for a page.
        ''' </summary>
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements As List(Of MethodHeaderDTO), Optional aFilterExpression As String = Nothing) As Integer

        Function GetSampleMethodsHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements As List(Of MethodHeaderDTO), Optional innerColumns As List(Of String) = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of MethodFullDTO)

        Function [GetMethods](aSampleId As [Decimal]?, aParameterGroup As [Decimal]?, aParameterGroupNode As [Decimal]?, aParameter As [Decimal]?, aParameterNode As [Decimal]?) As IEnumerable(Of MixedMethodDTO)

        ''' <summary>
        ''' Adds the method id and node to the five keys of GetAll and returns a single method
        ''' rather than a sequence.
        ''' </summary>
        Function GetMethod(aSampleId As [Decimal]?, aParameterGroup As [Decimal]?, aParameterGroupNode As [Decimal]?, aParameter As [Decimal]?, aParameterNode As [Decimal]?, aMethodId As [Decimal]?, aMethodNode As [Decimal]?) As MethodFullDTO

        ''' <summary>
        ''' Takes the same five keys as GetAll but returns a List, a concrete collection, and takes
        ''' no cell or layout options.
        ''' </summary>
        Function GetHeaders(aSampleId As [Decimal]?, aParameterGroupId As [Decimal]?, aParameterGroupNode As [Decimal]?, aParameterId As [Decimal]?, aParameterNode As [Decimal]?) As List(Of MethodFullDTO)

        Sub Update(aNewMethods As List(Of MethodFullDTO), aOldMethods As List(Of MethodFullDTO))

        Sub Cancel(aMethod As MethodFullDTO)

        Sub CreateMethodDetails(aMethodFullDTO As MethodFullDTO)

        Function GetMethodReAnalysis(aSampleId As [Decimal], aParameterGroupId As [Decimal], aParameterGroupNode As [Decimal], aParameterId As [Decimal], aParameterNode As [Decimal], aMethodId As [Decimal], aMethodNode As [Decimal]) As List(Of MethodHeaderDTO)

        Sub CompleteMethod(aMethod As MethodFullDTO)

        Sub LogAuditForTrainigMode(aSampleId As [Decimal], aParameterGroup As [Decimal], aParameterGroupNode As [Decimal], aParameter As [Decimal], aParameterNode As [Decimal], aMethodID As [Decimal], aMethodNode As [Decimal])

        Function GetAssignmentResult(aSampleId As [Decimal], aMethod As ITestPlanItem, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean

    End Interface
End Namespace
