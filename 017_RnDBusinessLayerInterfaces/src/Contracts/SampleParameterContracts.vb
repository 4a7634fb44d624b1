' Declares Sample.ISampleParameters in a Friend MustInherit class whose members all throw
' NotSupportedException, giving the interface's signatures a single compiled home. Parameters are
' located by sample id, then parameter group and node, then parameter and node. GetAll is
' overloaded so that fewer ids return a sequence while the full chain returns one
' ParameterFullDTO. GetAll(aSampleID), GetMixedParameters and GetParameterReAnalysis carry no
' access modifier, which makes them Public by VB's default for class methods.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Common.AssignmentFrequency

Namespace Contracts

    ''' <summary>
    ''' Friend, so only code in this assembly can refer to or inherit it.
    ''' </summary>
    Friend MustInherit Class SampleParameterContracts
        Implements Sample.ISampleParameters

#Region "Parameter"

        Function GetAll(aSampleID As Decimal?) As IEnumerable(Of ParameterFullDTO) Implements Sample.ISampleParameters.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Function GetMixedParameters(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?) As IEnumerable(Of MixedParameterDTO) Implements Sample.ISampleParameters.GetMixedParameters
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aMethodLayoutFields defaults to Nothing (no list) and aIncludeMethodCells to True, the
        ''' same default SampleContracts.GetLazy uses.
        ''' </summary>
        Public Function GetAll(aSampleID As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, Optional aIncludeMethodCells As Boolean = True, Optional aMethodLayoutFields As List(Of String) = Nothing) As IEnumerable(Of ParameterFullDTO) Implements Sample.ISampleParameters.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' This overload's first id is named aSampleCode instead of aSampleID, so named-argument
        ''' callers must use that name; with all five ids it returns a single DTO, not a sequence.
        ''' </summary>
        Public Function GetAll(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As ParameterFullDTO Implements Sample.ISampleParameters.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Returns IQueryable of headers, so the caller can filter or page further before
        ''' evaluation.
        ''' </summary>
        Public Function GetHeaders(aSampleID As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?) As IQueryable(Of ParameterHeaderDTO) Implements Sample.ISampleParameters.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function ReanalyseParameter(aParameterFullDto As ParameterFullDTO) As ParameterFullDTO Implements Sample.ISampleParameters.ReanalyseParameter
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes whole lists of new and old parameters, so one call covers several parameters.
        ''' </summary>
        Public Sub Update(aNewParameters As List(Of ParameterFullDTO), aOldParameters As List(Of ParameterFullDTO)) Implements Sample.ISampleParameters.Update
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub Cancel(aParameterFullDto As ParameterFullDTO) Implements Sample.ISampleParameters.Cancel
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Interfaces.Sample.ISampleParameters names the same interface the other clauses call
        ''' Sample.ISampleParameters, since the class implements only that one.
        ''' </summary>
        Public Function AssignDocument(aParameterDocument As ParameterDocumentDTO) As ParameterDocumentDTO Implements Interfaces.Sample.ISampleParameters.AssignDocument
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub RemoveDocument(aParameterDocument As ParameterDocumentDTO) Implements Interfaces.Sample.ISampleParameters.RemoveDocument
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Its result type is ParameterValidationResultDTO, not the generic IValidationResultDTO
        ''' the method-cell Validate returns.
        ''' </summary>
        Public Function CustomValidate(aParameterDTO As ParameterFullDTO) As ParameterValidationResultDTO Implements Sample.ISampleParameters.CustomValidate
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function


#End Region

#Region "ALCOA+"

        ''' <summary>
        ''' Takes the same five-id chain as the single-parameter GetAll but as non-nullable Decimal,
        ''' and returns a list of headers.
        ''' </summary>
        Function GetParameterReAnalysis(aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal) As List(Of ParameterHeaderDTO) Implements Sample.ISampleParameters.GetParameterReAnalysis
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aReferenceDate is nullable, so a caller may pass Nothing; ITestPlanItem and
        ''' IHasAssignmentFrequency come from the imported RnD.Common namespaces.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aParameter As ITestPlanItem, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements Sample.ISampleParameters.GetAssignmentResult
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

#End Region

    End Class

End Namespace
