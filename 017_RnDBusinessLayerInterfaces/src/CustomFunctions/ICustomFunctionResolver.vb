Imports RnD.Common.CustomFunctions

Namespace CustomFunctions
    ''' <summary>
    ''' Resolver contract for custom functions; because it inherits IDisposable, whoever obtains a
    ''' resolver must dispose it when finished.
    ''' </summary>
    Public Interface ICustomFunctionResolver
        Inherits IDisposable

        ''' <summary>
        ''' TFunctionType is constrained to IBaseCustomFunction.
        ''' </summary>
        Function GetCustomFunction(Of TFunctionType As {IBaseCustomFunction})(aCustomFunctionShortDescription As String) As TFunctionType
        ''' <summary>
        ''' Returns every matching function as a list, under the same IBaseCustomFunction constraint
        ''' as the single lookup.
        ''' </summary>
        Function GetCustomFunctions(Of TFunctionType As {IBaseCustomFunction})() As List(Of TFunctionType)

        ReadOnly Property ExportedTypes As IEnumerable(Of Type)

        ''' <summary>
        ''' Takes the function type as a type argument, so normalization can vary by type.
        ''' </summary>
        Function NormalizeCustomFunctionShortDescription(Of TFunctionType As {IBaseCustomFunction})(aShortDescription As String) As String
    End Interface
End Namespace
