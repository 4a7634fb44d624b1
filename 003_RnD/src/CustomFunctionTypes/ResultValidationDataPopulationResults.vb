Option Strict On

Imports RnD.Model.EF

Namespace CustomFunctionTypes
''' <summary>
''' This is the result object consumed by the result validation web interface
''' </summary>
''' <remarks></remarks>
Public Class ResultValidationDataPopulationResults
    ''' <summary>
    ''' The result validation samples to show in the web interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Samples As List(Of RndvSc)

    ''' <summary>
    ''' The parameters also have add. style to be shown in the web interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Parameters As List(Of ResultValidationParameterResult)
End Class

''' <summary>
''' Result validation parameter also holds add. style for web interface
''' </summary>
''' <remarks></remarks>
Public Class ResultValidationParameterResult
    ''' <summary>
    ''' Pairs one parameter with extra style text for the web interface. AdditionalStyle stays
    ''' Nothing unless a caller sets it.
    ''' </summary>
    Public Parameter As RndvScPa
    Public AdditionalStyle As String
End Class
End Namespace
