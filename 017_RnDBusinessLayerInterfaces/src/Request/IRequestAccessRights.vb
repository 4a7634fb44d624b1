Imports RnD.BusinessLayer.Interfaces.Model

Namespace Request

    ''' <summary>
    ''' Access rights interface - includes get header information for access rights object and update access
    ''' permissions.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IRequestAccessRights
        ''' <summary>
        ''' Get the list of access rights.
        ''' </summary>
        ''' <returns>The list with all the requests's access rights.</returns>
        ''' <remarks></remarks>
        Function GetHeaders(ByVal aRequestId As Decimal?) As List(Of AccessRightDTO)

        ''' <summary>
        ''' The method is checking the access rights for the current Request.
        ''' </summary>
        ''' <param name="aNewRequest">The new request; the requests objects will be posted into the database.</param>
        ''' <param name="aOldRequest">The old request; the objects of the old request will be updated or removed from the database.</param>
        ''' <remarks></remarks>
        Sub UpdateAccessRights(ByVal aNewRequest As RequestFullDTO, ByVal aOldRequest As RequestFullDTO)

    End Interface
End Namespace
