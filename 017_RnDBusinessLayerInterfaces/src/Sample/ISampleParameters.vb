' Declares the parameter-level operations on a sample. It covers header and full reads keyed by
' sample, parameter group and group node, a single-parameter lookup, reanalysis, cancellation,
' document assignment and removal, custom validation, and saving an edited list together with the
' earlier one. Keys are nullable everywhere except GetParameterReAnalysis and GetAssignmentResult.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Interfaces

Namespace Sample
    Public Interface ISampleParameters

        Function ReanalyseParameter(aParameterFullDto As ParameterFullDTO) As ParameterFullDTO

        Function [GetHeaders](aSampleCode As [Decimal]?, aParameterGroup As [Decimal]?, aParameterGroupNode As [Decimal]?) As IQueryable(Of ParameterHeaderDTO)

        Function GetAll(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, Optional aIncludeMethodCells As Boolean = True, Optional aMethodLayoutFields As List(Of String) = Nothing) As IEnumerable(Of ParameterFullDTO)
        ''' <summary>
        ''' A call with all five keys binds to this overload and yields one ParameterFullDTO. With
        ''' only the first three keys, the optional-argument overload above is chosen and returns a
        ''' sequence.
        ''' </summary>
        Function [GetAll](aSampleCode As [Decimal]?, aParameterGroup As [Decimal]?, aParameterGroupNode As [Decimal]?, aParameter As [Decimal]?, aParameterNode As [Decimal]?) As ParameterFullDTO


        ''' <summary>
        ''' Keyed by the sample alone, this is the narrowest of the three GetAll overloads.
        ''' </summary>
        Function [GetAll](aSampleCode As [Decimal]?) As IEnumerable(Of ParameterFullDTO)

        Function GetMixedParameters(aSampleId As [Decimal]?, aParameterGroup As [Decimal]?, aParameterGroupNode As [Decimal]?) As IEnumerable(Of MixedParameterDTO)

        Sub Update(aNewParameters As List(Of ParameterFullDTO), aOldParameters As List(Of ParameterFullDTO))

        Sub Cancel(aParameterFullDto As ParameterFullDTO)

        Function AssignDocument(aParameterDocument As ParameterDocumentDTO) As ParameterDocumentDTO

        Sub RemoveDocument(aParameterDocument As ParameterDocumentDTO)

        Function CustomValidate(aParameterDTO As ParameterFullDTO) As ParameterValidationResultDTO

        Function GetParameterReAnalysis(aSampleId As [Decimal], aParameterGroupId As [Decimal], aParameterGroupNode As [Decimal], aParameterId As [Decimal], aParameterNode As [Decimal]) As List(Of ParameterHeaderDTO)


        Function GetAssignmentResult(aSampleId As [Decimal], aParameter As ITestPlanItem, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean
    End Interface
End Namespace
