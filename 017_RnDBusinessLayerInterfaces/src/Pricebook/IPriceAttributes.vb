' Declares attribute operations for prices: a queryable list by price id; assigning, deleting or
' updating one attribute; and updating all of them from a new and an old price.
Imports System
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Pricebook

    Public Interface IPriceAttributes

        
        Function GetHeaders(ByVal aPriceId As Decimal?) As IQueryable(Of AttributeDTO)

        
        ''' <summary>
        ''' Returns an attribute DTO, whereas the plate counterpart is a Sub.
        ''' </summary>
        Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO) As AttributeDTO

        
        Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

        
        Sub UpdateAttributes(ByVal aNewPrice As PriceFullDTO, ByVal aOldPrice As PriceFullDTO)

        
        Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO)

    End Interface
End Namespace
