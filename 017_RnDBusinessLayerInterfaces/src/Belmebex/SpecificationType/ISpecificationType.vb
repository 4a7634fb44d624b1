Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.SpecificationType
''' <summary>
''' Defines the methods used for performing data operations on the SpecificationType domain model.
''' </summary>
Public Interface ISpecificationType

    ''' <summary>
    ''' Get specification type detail by id.
    ''' </summary>
    ''' <param name="aSpecTypeId"></param>
    ''' <returns></returns>
    Function GetFull(aSpecTypeId As Decimal) As SpecificationTypeFullDTO

    ''' <summary>
    ''' Returns all specification types as IQueryable, so callers can add filtering or paging to the
    ''' query before it runs. GetFull returns a single full DTO by id.
    ''' </summary>
    Function GetHeaders() As IQueryable(Of SpecificationTypeDTO)

    ''' <summary>
    ''' Get empty specification type
    ''' </summary>
    ''' <returns></returns>
    Function GetEmpty() As SpecificationTypeFullDTO

    ''' <summary>
    ''' Update specification type.
    ''' </summary>
    ''' <param name="aNewSpecificationType">The new specification state.</param>
    ''' <param name="aOldSpecification">The old specification state.</param>
    ''' <remarks></remarks>
    Sub Update(aNewSpecificationType As SpecificationTypeFullDTO,
               aOldSpecification As SpecificationTypeFullDTO)


End Interface

End Namespace
