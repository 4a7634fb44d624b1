' Implements ISampleParameterMethods on a MustInherit Friend class whose every member body throws
' NotSupportedException, so it fixes the interface's signatures and optional defaults without
' doing any work. It cannot be created directly and is visible only inside this assembly. None of
' the members is Overridable, so a derived class keeps the throwing bodies unless it re-implements
' the interface. Method lookups take a sample id followed by group, parameter and method ids, each
' paired with a node value.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Interfaces
Imports RnD.Common.AssignmentFrequency


Namespace Contracts

    Friend MustInherit Class SampleParameterMethodsContracts
        Implements ISampleParameterMethods

        ''' <summary>
        ''' Every key argument is Nullable(Of Decimal), so the signature lets a caller leave levels
        ''' of the sample, group and parameter path unset; aIncludeNestedTypes defaults to True and
        ''' aMethodLayoutFields to Nothing when omitted.
        ''' </summary>
        Public Function GetAll(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, Optional aIncludeNestedTypes As Boolean = True, Optional aMethodLayoutFields As List(Of String) = Nothing) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.MethodFullDTO) Implements ISampleParameterMethods.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes the same filter list, ordering string, scanned elements and optional filter
        ''' expression as GetSampleMethodsHeaders but no skip or take, so a count and a page can be
        ''' asked for with identical criteria.
        ''' </summary>
        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements As List(Of MethodHeaderDTO), Optional aFilterExpression As String = Nothing) As Integer Implements ISampleParameterMethods.GetCount
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function ReanalysisAllowed(aMethod As RnD.BusinessLayer.Interfaces.Model.MethodHeaderDTO) As Boolean Implements ISampleParameterMethods.ReanalysisAllowed
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetMethods(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As IEnumerable(Of MixedMethodDTO) Implements ISampleParameterMethods.GetMethods
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Adds a method id and method node to the five nullable keys that GetMethods takes, and
        ''' returns a single MethodFullDTO instead of a sequence.
        ''' </summary>
        Public Function GetMethod(aSampleId As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As MethodFullDTO Implements ISampleParameterMethods.GetMethod
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetHeaders(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?) As List(Of MethodFullDTO) Implements ISampleParameterMethods.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function ReanalyseMethod(aMethodHeaderDTO As MethodFullDTO) As MethodFullDTO Implements ISampleParameterMethods.ReanalyseMethod
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Pages with aSkip and aTake and returns the MethodFullDTO items inside an ODataWrapper;
        ''' innerColumns and aFilterExpression default to Nothing.
        ''' </summary>
        Public Function GetSampleMethodsHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements As List(Of MethodHeaderDTO), Optional innerColumns As List(Of String) = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of MethodFullDTO) Implements ISampleParameterMethods.GetSampleMethodsHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Receives two separate lists, one of new and one of old method DTOs.
        ''' </summary>
        Public Sub Update(aNewMethods As List(Of MethodFullDTO), aOldMethods As List(Of MethodFullDTO)) Implements ISampleParameterMethods.Update
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub Cancel(aMethod As MethodFullDTO) Implements ISampleParameterMethods.Cancel
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        Public Sub CreateMethodDetails(aMethod As MethodFullDTO) Implements ISampleParameterMethods.CreateMethodDetails
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Unlike GetMethod, all seven keys here are plain Decimal, so a caller must supply every
        ''' level of the path and cannot pass Nothing.
        ''' </summary>
        Public Function GetMethodReAnalysis(aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal) As List(Of MethodHeaderDTO) Implements ISampleParameterMethods.GetMethodReAnalysis
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub CompleteMethod(aMethod As MethodFullDTO) Implements ISampleParameterMethods.CompleteMethod
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Takes the same seven non-nullable keys as GetMethodReAnalysis and returns nothing.
        ''' </summary>
        Public Sub LogAuditForTrainigMode(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethodID As Decimal, aMethodNode As Decimal) Implements ISampleParameterMethods.LogAuditForTrainigMode
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Only the reference date is nullable; the method and entity are typed by interface, so
        ''' any ITestPlanItem and IHasAssignmentFrequency implementation can be passed.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aMethod As ITestPlanItem, aEntity As IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements ISampleParameterMethods.GetAssignmentResult
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class

End Namespace
