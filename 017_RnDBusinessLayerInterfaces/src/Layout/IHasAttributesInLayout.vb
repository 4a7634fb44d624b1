Option Strict On
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Layout
''' <summary>
''' Interface for layout configuration BoMheader
''' </summary>
Public Interface IBomHeaderLayoutDetails

    ''' <summary>
    ''' Gets Bom HeaderLayout and hierarchy
    ''' </summary>
    ''' <returns></returns>
    Function GetBomHeaderLayoutDetails(aId As Decimal, aVersion As Decimal) As List(Of BomHeaderLayoutDetailDTO)

End Interface

''' <summary>
''' Interface for layout configuration.
''' </summary>
Public Interface IHasAttributesInLayout

    ''' <summary>
    ''' Defines the list of attribute types that can be returned in the layout
    ''' </summary>
    ReadOnly Property AttributeTypes() As LayoutAttributes()

    ''' <summary>
    ''' Gets metadata for the attributes
    ''' </summary>
    ''' <returns></returns>
    Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO)

End Interface

''' <summary>
''' Interface for layout configuration with dynamic attributes.
''' Dynamic attributes are identified with an expiration date.
''' </summary>
Public Interface IHasDynamicAttributesInLayout

    ''' <summary>
    ''' Defines the list of attribute types that can be returned in the layout
    ''' </summary>
    ReadOnly Property DynamicAttributeTypes() As LayoutAttributes()

    ''' <summary>
    ''' Gets metadata for the attributes
    ''' </summary>
    ''' <returns></returns>
    Function GetDynamicAttributesMetadata() As IQueryable(Of PropertyMetadataDTO)

End Interface

''' <summary>
''' Interface for layout configuration with dynamic attributes.
''' Dynamic attributes are identified with an expiration date.
''' </summary>
Public Interface IHasInfoFieldsInLayout
    ''' <summary>
    ''' Gets metadata for the infofields
    ''' </summary>
    ''' <returns></returns>
    Function GetInfoFieldsMetadata() As IQueryable(Of InfoFieldMetadataDTO)
End Interface

''' <summary>
''' Interface for layout configuration that has locations.
''' </summary>
Public Interface IHasLocationsInLayout

    ''' <summary>
    ''' Gets metadata for the locations
    ''' </summary>
    ''' <returns></returns>
    Function GetLocationsMetadata() As IQueryable(Of PropertyMetadataDTO)

End Interface

''' <summary>
''' Interface for layout configuration with material properties.
''' </summary>
Public Interface IHasMaterialPropertiesInLayout
    ''' <summary>
    ''' Gets metadata for the material properties
    ''' </summary>
    ''' <returns></returns>
    Function GetMaterialPropertiesMetadata() As IQueryable(Of PropertyMetadataDTO)
End Interface

''' <summary>
''' Interface for layout configuration with material attributes.
''' </summary>
Public Interface IHasMaterialAttributesInLayout
    ''' <summary>
    ''' Gets metadata for the material attributes
    ''' </summary>
    ''' <returns></returns>
    Function GetMaterialAttributesMetadata() As IQueryable(Of PropertyMetadataDTO)
End Interface

''' <summary>
''' Interface for layout configuration with plants.
''' </summary>
Public Interface IHasPlantsInLayout
    ''' <summary>
    ''' Gets metadata for the plants
    ''' </summary>
    ''' <returns></returns>
    Function GetPlantsMetadata() As IQueryable(Of PropertyMetadataDTO)
End Interface


''' <summary>
''' Interface for layout configuration with method cells
''' </summary>
Public Interface IHasMethodCellsInLayout
    ''' <summary>
    ''' Gets metadata for the method cells
    ''' </summary>
    ''' <returns></returns>
    Function GetMethodCellsMetadata() As IQueryable(Of PropertyMetadataDTO)
End Interface


''' <summary>
''' Interface for layout configuration with method cells
''' </summary>
Public Interface IHasMethodPropertiesInLayout
    ''' <summary>
    ''' Gets metadata for the method cells
    ''' </summary>
    ''' <returns></returns>
    Function GetMethodProperties() As IQueryable(Of PropertyMetadataDTO)
End Interface

''' <summary>
''' Interface for layout configuration with sample properties
''' </summary>
Public Interface IHasSamplePropertiesInLayout
    ''' <summary>
    ''' Gets metadata for the sample
    ''' </summary>
    ''' <returns></returns>
    Function GetSampleProperties() As IQueryable(Of PropertyMetadataDTO)
End Interface
End Namespace
