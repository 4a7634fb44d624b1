Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations on the SpecificationAccessRight domain model.
''' </summary>
Public Interface ISpecificationAccessRights

    ''' <summary>
    ''' Gets specification access right headers by specification id and version.
    ''' </summary>
    ''' <param name="aSpecificationId"></param>
    ''' <param name="aSpecificationVersion"></param>
    ''' <returns></returns>
    Function GetHeaders(ByVal aSpecificationId As Nullable(Of Decimal),
                        ByVal aSpecificationVersion As Nullable(Of Decimal)) As IEnumerable(Of AccessRightDTO)


    ''' <summary>
    ''' Update specification access rights.
    ''' </summary>
    ''' <param name="aNewSpecification">The new specification state.</param>
    ''' <param name="aOldSpecification">The old specification state.</param>
    ''' <remarks></remarks>
    Sub UpdateAccessRights(ByVal aNewSpecification As SpecificationFullDTO,
                           ByVal aOldSpecification As SpecificationFullDTO)

End Interface

End Namespace
