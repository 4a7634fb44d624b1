Imports RnD.BusinessLayer.Interfaces.Model

Namespace Location
    ''' <summary>
    ''' Read-only access to the attributes of one location; the id is nullable.
    ''' </summary>
    Public Interface ILocationAttributes

#Region "Methods"

        ''' <summary>
        ''' Gets the attributes for the given Location
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns>aHRloc Location by id</returns>
        Function GetHeaders(ByVal aId As Decimal?) As IQueryable(Of AttributeDTO)

#End Region

    End Interface
End Namespace
