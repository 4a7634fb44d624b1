Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace Belmebex.Specifications
    ''' <summary>
    ''' Defines the methods used for performing data operations on the SpecificationInfoCardAttributes domain model.
    ''' </summary>
    Public Interface ISpecificationInfoCardAttributes
        ''' <summary>
        ''' Gets All Infocard specific Attributes DTO
        ''' </summary>
        ''' <param name="aParentId"></param>
        ''' <param name="aParentVersion"></param>
        ''' <param name="aInfoCardId"></param>
        ''' <param name="aInfoCardNodeNumber"></param>
        ''' <returns></returns>
        Function GetAll(ByVal aParentId As Decimal,
                        ByVal aParentVersion As Decimal,
                        ByVal aInfoCardId As Decimal,
                        ByVal aInfoCardNodeNumber As Decimal
                        ) As IEnumerable(Of AttributeDTO)

        ''' <summary>
        ''' Assign specification infocard attribute.
        ''' </summary>
        ''' <param name="aAttributeDTO"></param>
        ''' <returns></returns>
        Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO

        ''' <summary>
        ''' Remove specification infocard attribute relation.
        ''' </summary>
        ''' <param name="aAttributeDTO"></param>
        Sub DeleteAttribute(aAttributeDTO As AttributeDTO)

        ''' <summary>
        ''' Update specification infocard attribute.
        ''' </summary>
        ''' <param name="aAttributeDTO">The new attribute state.</param>
        ''' <remarks></remarks>
        Sub UpdateAttribute(aAttributeDTO As AttributeDTO)

    End Interface

End Namespace
