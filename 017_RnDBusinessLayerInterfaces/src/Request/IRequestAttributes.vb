Imports RnD.BusinessLayer.Interfaces.Model

Namespace Request

    ''' <summary>
    ''' Interface for attributes class for Request.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IRequestAttributes
        ''' <summary>
        ''' Gets the headers with property information
        ''' </summary>
        ''' <param name="aRequestId">The request id</param>
        ''' <returns>The list of properties for aRequestId</returns>
        ''' <remarks></remarks>
        Function GetHeaders(ByVal aRequestId As Decimal?) As IQueryable(Of AttributeDTO)

        ''' <summary>
        ''' Validates and updates the current request with information from the aNewRequest.
        ''' </summary>
        ''' <param name="aNewRequest">Destination request.</param>
        ''' <param name="aOldRequest">Source request - each property that was changed will be
        ''' copied from the source to the destination request.</param>
        ''' <remarks></remarks>
        Sub UpdateAttributes(ByVal aNewRequest As RequestFullDTO, ByVal aOldRequest As RequestFullDTO)

        ''' <summary>
        ''' Assign attributes to a request
        ''' </summary>
        ''' <param name="aAttributeDTO">The attribute to be assigned on request</param>
        ''' <remarks></remarks>
        Sub AssignAttribute(ByVal aAttributeDTO As AttributeDTO)
        ''' <summary>
        ''' Delete the attributes of a request
        ''' </summary>
        ''' <param name="aAttributeDTO">Attribute to be deleted</param>
        ''' <remarks></remarks>
        Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

    End Interface
End Namespace
