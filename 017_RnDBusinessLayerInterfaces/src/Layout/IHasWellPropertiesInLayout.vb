Imports RnD.BusinessLayer.Interfaces.Model

Namespace Layout

    ''' <summary>
    ''' Implemented by layouts that can show well properties. When none apply, callers get an empty
    ''' result rather than Nothing.
    ''' </summary>
    Public Interface IHasWellPropertiesInLayout

#Region "Methods"
        ''' <summary>
        ''' returns the metadata for the Well properties supported in the layout. If no Well properties are supported, an empty list is returned
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetWellProperties() As IQueryable(Of PropertyMetadataDTO)

#End Region

    End Interface

End Namespace
