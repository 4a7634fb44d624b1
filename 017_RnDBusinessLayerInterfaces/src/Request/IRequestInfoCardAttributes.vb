Imports RnD.BusinessLayer.Interfaces.Model

Namespace Request

    ''' <summary>
    ''' Info card attributes of a request, addressed by request id, info card id and node number.
    ''' AssignAttribute returns the AttributeDTO, while IRequestAttributes declares it as a Sub.
    ''' </summary>
    Public Interface IRequestInfoCardAttributes

        ''' <summary>
        ''' Gets the infocard attributes for request's info card
        ''' </summary>
        ''' <param name="aParentId"></param>
        ''' <param name="aInfoCardId"></param>
        ''' <param name="aInfoCardNodeNumber"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetAll(ByVal aParentId As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IEnumerable(Of AttributeDTO)

        ''' <summary>
        ''' Assign attributes to a infocard that is assigned to a request
        ''' </summary>
        ''' <param name="aAttributeDTO">The attribute to be assigned on request's infocard</param>
        ''' <remarks></remarks>
        Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO) As AttributeDTO

        ''' <summary>
        ''' Delete the attributes of a request info card
        ''' </summary>
        ''' <param name="aAttributeDTO">Attribute to be deleted</param>
        ''' <remarks></remarks>
        Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

        ''' <summary>
        ''' Update attribute of a request info card
        ''' </summary>
        ''' <param name="aAttributeDTO">Attribute to be updated</param>
        ''' <remarks></remarks>
        Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO)

    End Interface
End Namespace
