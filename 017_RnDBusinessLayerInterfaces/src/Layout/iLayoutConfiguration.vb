' Declares what a layout type's configuration exposes: its type, whether it is editable, whether
' it has a default sort, column options keyed by AssignableToLayout, and standard and button
' property metadata.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Layout
    Public Interface ILayoutConfiguration


#Region "Properties"

        ReadOnly Property LayoutType() As LayoutType

        ReadOnly Property Editable() As Boolean

        ReadOnly Property HasDefaultSort() As Boolean

        ReadOnly Property SupportedColumnOptions() As Dictionary(Of AssignableToLayout, ColumnConfigurationOption())

#End Region

#Region "Methods"

        Function GetStandardProperties() As IQueryable(Of PropertyMetadataDTO)

        Function GetSupportedButtonConfigurations() As IQueryable(Of PropertyMetadataDTO)

#End Region

    End Interface
End Namespace
