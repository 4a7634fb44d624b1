Imports RnD.BusinessLayer.Interfaces.Model

Namespace Layout

    ''' <summary>
    ''' Implemented by layouts that can show spec set properties. Each getter returns the metadata
    ''' for one spec set. A is also the one used when a layout has only a single spec set.
    ''' </summary>
    Public Interface IHasSpecSetsInLayout

#Region "Methods"
        ''' <summary>
        ''' returns the metadata for the SpecSet A (or only) properties supported in the layout
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetSpecSetAMetadata() As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' returns the metadata for the SpecSet B properties supported in the layout
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetSpecSetBMetadata() As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' returns the metadata for the SpecSet C properties supported in the layout
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetSpecSetCMetadata() As IQueryable(Of PropertyMetadataDTO)

#End Region

    End Interface

End Namespace
