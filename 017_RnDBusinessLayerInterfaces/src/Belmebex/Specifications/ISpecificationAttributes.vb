Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations on the SpecificationAttributes domain model.
''' </summary>
Public Interface ISpecificationAttributes

    ''' <summary>
    ''' Get specification attribute header by specification id and version.
    ''' </summary>
    ''' <param name="aSpecificationId"></param>
    ''' <param name="aSpecificationVersion"></param>
    ''' <returns></returns>
    Function GetHeaders(ByVal aSpecificationId As Nullable(Of Decimal),
                        ByVal aSpecificationVersion As Nullable(Of Decimal)) As IQueryable(Of AttributeDTO)

    ''' <summary>
    ''' Assign specification attribute (and create a master data attribute if it doesn`t exist).
    ''' </summary>
    ''' <param name="aAttributeDTO"></param>
    ''' <returns></returns>
    Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO

    ''' <summary>
    ''' Remove specification attribute relation.
    ''' </summary>
    ''' <param name="aAttributeDTO"></param>
    Sub DeleteAttribute(aAttributeDTO As AttributeDTO)

    ''' <summary>
    ''' Update specification attributes.
    ''' </summary>
    ''' <param name="aNewSpecification">The new specification state.</param>
    ''' <param name="aOldSpecification">The old specification state.</param>
    ''' <remarks></remarks>
    Sub UpdateAttributes(
    ByVal aNewSpecification As SpecificationFullDTO,
    ByVal aOldSpecification As SpecificationFullDTO)


    ''' <summary>
    ''' Single-attribute counterpart of UpdateAttributes. It has no old-state parameter and no
    ''' specification id or version, so the AttributeDTO alone has to say which specification
    ''' attribute is changed and carry its new value.
    ''' </summary>
    Sub UpdateAttribute(aAttributeDTO As AttributeDTO)

End Interface

End Namespace
