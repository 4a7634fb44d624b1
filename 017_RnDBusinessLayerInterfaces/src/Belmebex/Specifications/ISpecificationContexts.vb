Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Namespace Belmebex.Specifications
    ''' <summary>
    ''' 
    ''' </summary>
    Public Interface ISpecificationContexts

        ''' <summary>
        ''' Get specification type detail by id.
        ''' </summary>
        ''' <returns></returns>
        Function GetAll(ByVal SpecId As Decimal, ByVal aSpecContext As Decimal) As IQueryable(Of SpecificationContextDTO)

        Function AddContext(aSpecificationContext As SpecificationContextDTO) As SpecificationContextDTO

    End Interface
End Namespace
