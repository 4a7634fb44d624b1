Namespace CustomFunctionTypes
''' <summary>
''' Encapsulates the result value of a customization module processing
''' </summary>
''' <remarks></remarks>
Public Class CustomCalculationResult
    ''' <summary>
    ''' The result value of a custom calculation in formulation or recipe/processes which is of numeric type
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ValueF As Nullable(Of Double)
    ''' <summary>
    ''' The result value of a custom calculation in formulation or recipe/processes which is of string type
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ValueS As String
    ''' <summary>
    ''' The result value of a custom calculation in recipe/processes which is of numeric type
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ValueR As Nullable(Of Double)
End Class
End Namespace
