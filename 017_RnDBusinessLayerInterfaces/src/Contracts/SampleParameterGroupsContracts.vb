' Declares Sample.ISampleParameterGroups in a Public MustInherit class whose members all throw
' NotSupportedException, keeping the interface's signatures in one place. Groups are read by
' sample id as headers, mixed DTOs or full DTOs, each returned as IQueryable, and written back as
' new/old lists. GetAssignmentResult matches the same-named member of the parameter contracts but
' takes a parent id in place of sample id and parameter.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Interfaces

Namespace Contracts

    Public MustInherit Class SampleParameterGroupsContracts
        Implements Sample.ISampleParameterGroups

#Region "Parameter Group"

        Public Function GetHeaders(aSampleID As Decimal?) As IQueryable(Of ParameterGroupHeaderDTO) Implements Sample.ISampleParameterGroups.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetMixedDtos(aSampleId As Decimal) As IQueryable(Of MixedParameterGroupDTO) Implements Sample.ISampleParameterGroups.GetMixedDtos
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' aIncludeNestedTypes defaults to True, so omitting it gives the True behaviour; callers
        ''' must pass False explicitly to change it.
        ''' </summary>
        Public Function GetAll(aSampleID As Decimal?, Optional aIncludeNestedTypes As Boolean = True) As IQueryable(Of ParameterGroupFullDTO) Implements Sample.ISampleParameterGroups.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function ReanalyseParameterGroup(aParameterGroupFullDto As ParameterGroupFullDTO) As ParameterGroupFullDTO Implements Sample.ISampleParameterGroups.ReanalyseParameterGroup
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Qualified through Interfaces.Sample, the same interface as the other clauses;
        ''' ISampleTypeInformation comes from the imported RnD.Common.Interfaces.
        ''' </summary>
        Public Sub InitAndCreateDetails(aSampleId As Decimal?, aSampleTypeInformation As ISampleTypeInformation) Implements Interfaces.Sample.ISampleParameterGroups.InitAndCreateDetails
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub Update(aNewParameterGroups As List(Of ParameterGroupFullDTO), aOldParameterGroups As List(Of ParameterGroupFullDTO)) Implements Sample.ISampleParameterGroups.Update
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub Cancel(aParameterGroup As ParameterGroupFullDTO) Implements Sample.ISampleParameterGroups.Cancel
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub


#End Region

#Region "ALCOA+"

        ''' <summary>
        ''' aReferenceDate is nullable, so Nothing may be passed, while aParentId is plain Decimal
        ''' and arrives as 0 if given Nothing.
        ''' </summary>
        Public Function GetAssignmentResult(aParentId As Decimal, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements Sample.ISampleParameterGroups.GetAssignmentResult
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

#End Region

    End Class

End Namespace
