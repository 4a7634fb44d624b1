Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Belmebex.Material

''' <summary>
''' Defines the methods used for performing data operations on the Material domain model to aquire material attributes.
''' </summary>
Public Interface IMaterialAttributes

    ''' <summary>
    ''' Gets the full details of the material
    ''' </summary>
    ''' <param name="aMaterialId">ID of the material to get</param>
    ''' <returns></returns>
    Function GetHeaders(ByVal aMaterialId As Decimal?) As IQueryable(Of AttributeDTO)


    ''' <summary>
    ''' Assigns an attribute to a material
    ''' </summary>
    ''' <param name="aAttributeDTO">Attribute to be assigned</param>
    ''' <returns>Assigned attribute</returns>
    Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO

    ''' <summary>
    ''' Removes an existing attribute 
    ''' </summary>
    ''' <param name="aAttributeDTO">Attribute to be removed</param>
    Sub DeleteAttribute(aAttributeDTO As AttributeDTO)

    ''' <summary>
    ''' Updates multiple attriutes of a material
    ''' </summary>
    ''' <param name="aNewMaterial">Material containing the updated values of the attributes</param>
    ''' <param name="aOldMaterial">Original material containing the old values of the attributes</param>
    Sub UpdateAttributes(ByVal aNewMaterial As MaterialDTO, ByVal aOldMaterial As MaterialDTO)

    ''' <summary>
    ''' Single-attribute counterpart of UpdateAttributes. It has no old-state parameter and no
    ''' material id, so the AttributeDTO alone has to say which material attribute is changed and
    ''' carry its new value.
    ''' </summary>
    Sub UpdateAttribute(aAttributeDTO As AttributeDTO)

End Interface

End Namespace
