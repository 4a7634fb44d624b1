Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations for material related to the specification.
''' </summary>
Public Interface ISpecificationMaterial

    ''' <summary>
    ''' Get material header by specification id.
    ''' </summary>
    ''' <param name="aSpecificationId"></param>
    ''' <returns></returns>
    Function GetHeaders(ByVal aSpecificationId As Nullable(Of Decimal)) As MaterialDTO

End Interface

End Namespace
