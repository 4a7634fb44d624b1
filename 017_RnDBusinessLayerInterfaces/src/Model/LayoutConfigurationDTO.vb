' Carries one layout's configuration between layers as a serializable object. It holds the layout
' type, the column options each assignable item supports, editability and default-sort flags,
' flags for the kinds of content the layout includes, and the standard property metadata. Two
' read-only properties derive their presence checks from the attribute name lists, so callers need
' not test those lists for Nothing first.
#Region "Imports"

Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

#End Region

Namespace Model

    <Serializable>
    Public Class LayoutConfigurationDTO
        Inherits BaseDTO

        Public Property LayoutType As LayoutType

        ''' <summary>
        ''' Keyed by AssignableToLayout, and each key maps to an array of the column options offered
        ''' for it.
        ''' </summary>
        Public Property SupportedColumnOptions As Dictionary(Of AssignableToLayout, ColumnConfigurationOption())
        Public Property Editable As Boolean
        Public Property HasDefaultSort As Boolean
        ''' <summary>
        ''' The attribute types that are used in a specific layout (saved in LayoutConfig)
        ''' </summary>
        Public Property AttributeTypes As List(Of String)

        ''' <summary>
        ''' Computed on each read, not stored: Nothing and an empty list both give False, and a list
        ''' holding one name gives True.
        ''' </summary>
        Public ReadOnly Property HasAttributes As Boolean
            Get
                Return AttributeTypes IsNot Nothing AndAlso AttributeTypes.Any()
            End Get
        End Property
        Public Property DynamicAttributeTypes As List(Of String)
        ''' <summary>
        ''' Applies the same rule to DynamicAttributeTypes, so an empty or Nothing list reports no
        ''' dynamic attributes.
        ''' </summary>
        Public ReadOnly Property HasDynamicAttributes As Boolean
            Get
                Return DynamicAttributeTypes IsNot Nothing AndAlso DynamicAttributeTypes.Any()
            End Get
        End Property

        Public Property HasSamples As Boolean
        Public Property HasMethods As Boolean
        Public Property HasMethodCells As Boolean
        Public Property HasInfoFields As Boolean
        Public Property HasButtons As Boolean
        Public Property HasLocations As Boolean
        Public Property HasPlants As Boolean
        Public Property HasSpecSets As Boolean
        Public Property HasMaterials As Boolean
        Public Property HasMaterialAttributes As Boolean

        Public Property StandardProperties As List(Of PropertyMetadataDTO)

    End Class

End Namespace
