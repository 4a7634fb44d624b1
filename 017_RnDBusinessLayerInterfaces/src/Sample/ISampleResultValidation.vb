' Declares the result-validation queries for a sample: a check for a validation context, header
' and data reads taking the same sample id, attribute value and skip/take window, and the
' attribute strings for a user.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace Sample
    Public Interface ISampleResultValidation

        Function CheckSampleHasResultValidationContext(aSampleId As [Decimal]) As Boolean

        Function GetResultValidationHeader(aSampleId As [Decimal], aAttributeValue As String, aSkip As Integer, aTake As Integer) As RnDSuitePivotTableHeaderDTO
        Function GetResultValidationData(aSampleId As [Decimal], aAttributeValue As String, aSkip As Integer, aTake As Integer) As ResultValidationGridDTO
        Function GetUserAttributesForResultValidation(aUserId As [Decimal]) As IEnumerable(Of [String])
    End Interface
End Namespace
