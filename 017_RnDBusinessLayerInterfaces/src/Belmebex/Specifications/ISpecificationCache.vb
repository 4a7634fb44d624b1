Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations on the Specification domain model.
''' </summary>
Public Interface ISpecificationCache

    ''' <summary>
    ''' Stores value under key. The value is typed Object, and ClearCache removes every entry at
    ''' once.
    ''' </summary>
    Function SetValue(ByVal key As String, ByVal value As Object) As Boolean

    ''' <summary>
    ''' Clear all the entries in the cache
    ''' </summary>
    Sub ClearCache()

End Interface

End Namespace
