' Builds the column metadata for the specification list layout. It combines a fixed set of
' specification header columns with dynamic columns for active attributes, layout info fields, one
' location, a whitelist of material properties and material attributes. Each Get...Metadata method
' reads the current headers, maps each header to a metadata DTO tagged with a column type and a
' selector, passes the list through SequenceCalculator.VerifyAndUpdateSequences, and returns it as
' an in-memory IQueryable. The standard header columns are built once and cached in the base field
' mPropertyMetadata.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Namespace Layout
Public Class SpecificationListLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of SpecificationHeaderDTO)
    Implements IHasAttributesInLayout
    Implements IHasInfoFieldsInLayout
    Implements IHasButtonsInLayout
    Implements IHasPlantsInLayout
    Implements IHasMaterialPropertiesInLayout
    Implements IHasMaterialAttributesInLayout

    ''' <summary>
    ''' The plant columns are selected by the location's description.
    ''' </summary>
    Private Const DESCRIPTION As String = "Description"

    ''' <summary>
    ''' The session given here is reused through Me.Session when GetMaterialPropertiesMetadata
    ''' builds a material list configuration.
    ''' </summary>
    Public Sub New(aSession As EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Overrides ReadOnly Property LayoutType As Enums.LayoutType
        Get
            ' Fixed identifier that ties this configuration to the specification list layout.
            Return Enums.LayoutType.SpecificationList
        End Get
    End Property

    Public Overrides ReadOnly Property Editable As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasDefaultSort As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overloads ReadOnly Property AttributeTypes() As Enums.LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
        Get
            ' In Visual Basic the 0 is the upper bound, so this is a one-element array whose
            ' single entry is the enum's default value, not an empty array.
            Return New Enums.LayoutAttributes(0) _
            {}
        End Get
    End Property


    Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata
        ' ToList runs the header query once, so the projection below works on a materialized
        ' snapshot.
        Dim activeAttributes As List(Of AttributeDTO) = Attributes.GetActiveHeaders().ToList()
        ' One column per active attribute, keyed by its ID as text (ID 42 gives selector "42") and
        ' labelled with the attribute's short description.
        Dim attributesProperty As List(Of PropertyMetadataDTO) = activeAttributes.Select(Function(activeAttr) New PropertyMetadataDTO With
                {
                     .Name = activeAttr.ShortDescription, .Type = "Attribute", .Mandatory = False, .ColumnId = Enums.LayoutColumnId.AnyTp.GetDescription, .ColumnType = Enums.LayoutColumnType.Attribute.GetDescription, .ColumnTypeSelector = activeAttr.ID.ToString
                }).ToList
        ' Runs on the finished list, so any changes it makes to these DTOs are what the caller
        ' receives.
        SequenceCalculator.VerifyAndUpdateSequences(attributesProperty, True)
        ' AsQueryable over a List means any further query operators run in memory, not against the
        ' database.
        Return (attributesProperty.AsQueryable)
    End Function

    Public Function GetPlantsMetadata() As IQueryable(Of Global.RnD.BusinessLayer.Interfaces.Model.PropertyMetadataDTO) Implements IHasPlantsInLayout.GetPlantsMetadata
        Dim activeLocations As List(Of LocationTypeDTO) = Locations.GetActiveHeaders().ToList()
        ' Only the location whose ID is 1000000 is kept, so the result is empty when that location
        ' is not active. The column is labelled with the location's description and selected by
        ' the DESCRIPTION constant. The InfoFieldMetadataDTO list is returned as
        ' PropertyMetadataDTO through IQueryable covariance.
        Dim locationsProperty As List(Of InfoFieldMetadataDTO) = (From loc In activeLocations Where loc.ID = 1000000 Select New InfoFieldMetadataDTO With
                {
                     .Name = loc.Description, .Type = "LocationType", .ColumnId = Enums.LayoutColumnId.AnyTp.GetDescription, .ColumnType = Enums.LayoutColumnType.Plant.GetDescription, .ColumnTypeSelector = DESCRIPTION, .Mandatory = False
                }).ToList
        SequenceCalculator.VerifyAndUpdateSequences(locationsProperty, True)
        Return (locationsProperty.AsQueryable)
    End Function

    Public Function GetInfoFieldsMetadata() As IQueryable(Of InfoFieldMetadataDTO) Implements IHasInfoFieldsInLayout.GetInfoFieldsMetadata
        ' Uses the headers meant for layouts rather than the active headers that the attribute and
        ' location methods read.
        Dim layoutInfoFields As List(Of InfoFieldDTO) = InfoFields.GetHeadersForLayout().ToList()
        ' HasPostAction and HasValidation are true only when the info field's PostAction or
        ' ValidationCF is non-null. DisplayType is copied so the client can render the field as
        ' the info field defines it.
        Dim infoFieldsProperty = layoutInfoFields.Select(Function(infoField) New InfoFieldMetadataDTO With
                {
                     .Name = infoField.ShortDescription, .Type = "InfoField", .ColumnId = Enums.LayoutColumnId.AnyTp.GetDescription, .ColumnType = Enums.LayoutColumnType.InfoField.GetDescription, .ColumnTypeSelector = infoField.ID.ToString, .Mandatory = False, .DisplayType = infoField.DisplayType, .HasPostAction = infoField.PostAction IsNot Nothing, .HasValidation = infoField.ValidationCF IsNot Nothing
                }).ToList
        SequenceCalculator.VerifyAndUpdateSequences(infoFieldsProperty, True)
        Return (infoFieldsProperty.AsQueryable)
    End Function

    Public Function GetMaterialPropertiesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasMaterialPropertiesInLayout.GetMaterialPropertiesMetadata
        ' The names are matched exactly and case-sensitively against the material property names
        ' below.
        Dim supportedMaterialProperties = {"Description", "BaseUom", "BaseQuantity", "BaseToUnit", "BaseConvFactor"}
        ' Takes the material columns from a new material list configuration on the same session,
        ' so both layouts describe material properties with the same names, types and sequences.
        Dim allProperties = New MaterialListLayoutConfiguration(Me.Session).GetStandardProperties.ToList
        ' Description is renamed to MaterialDescription, which keeps it distinct from the
        ' specification's own Description column built in PropertyMetadata. Sequence and
        ' ColumnTypeSelector are carried over from the material definition, and the column type is
        ' changed to Material.
        Dim materialProperties As List(Of PropertyMetadataDTO) = allProperties.Where(Function(materialProperty) supportedMaterialProperties.Contains(materialProperty.Name)) _
                .Select(Function(materialProperty) New PropertyMetadataDTO() With
                    {
                        .Name = If(materialProperty.Name = "Description", "MaterialDescription", materialProperty.Name),
                        .Type = materialProperty.Type, .DisplayType = materialProperty.DisplayType, .Sequence = materialProperty.Sequence, .Mandatory = False, .ColumnId = Enums.LayoutColumnId.AnyTp.GetDescription, .ColumnType = Enums.LayoutColumnType.Material.GetDescription, .ColumnTypeSelector = materialProperty.ColumnTypeSelector
                    }).ToList
        SequenceCalculator.VerifyAndUpdateSequences(allProperties, True)
        Return (materialProperties.AsQueryable)
    End Function

    Public Function GetMaterialAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasMaterialAttributesInLayout.GetMaterialAttributesMetadata
        Dim activeAttributes As List(Of AttributeDTO) = Attributes.GetActiveHeaders().ToList()
        ' Same mapping as GetAttributesMetadata but tagged MaterialAttribute. An attribute with ID
        ' 7 therefore gives two columns with selector "7" across the two methods, told apart only
        ' by ColumnType.
        Dim attributesProperty As List(Of PropertyMetadataDTO) = activeAttributes.Select(Function(activeAttr) New PropertyMetadataDTO With
                {
                     .Name = activeAttr.ShortDescription, .Type = "Attribute", .Mandatory = False, .ColumnId = Enums.LayoutColumnId.AnyTp.GetDescription, .ColumnType = Enums.LayoutColumnType.MaterialAttribute.GetDescription, .ColumnTypeSelector = activeAttr.ID.ToString
                }).ToList
        SequenceCalculator.VerifyAndUpdateSequences(attributesProperty, True)
        Return (attributesProperty.AsQueryable)
    End Function

    Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
        Get
            ' The list is built only on the first read. Later reads return the same list instance,
            ' so a caller that changes it also changes what every later read sees.
            If (MyBase.mPropertyMetadata Is Nothing) Then
                Dim metadata = New List(Of PropertyMetadataDTO)

                ' Each entry comes from GetPropertyMetadata using a lambda that selects one
                ' property of LayoutSource. The order of these Add calls is the order of the
                ' standard columns in the list.
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.SpecificationValue, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.Version, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.Description, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.FrameShortDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.LastStatusChange, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.CreatedByUserName, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.CreatedOn, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.FrameVersion, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.StatusDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.ContextDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.ContextKey1, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.ContextKey2, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.ContextKey3, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.ContextKey4, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.ContextKey5, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.LastStatusChange, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                ' Only this entry passes the extra optional arguments, so that EffectiveFrom gets
                ' a DateControl display type. The other entries keep the defaults.
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.EffectiveFrom, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, , DisplayType.DateControl))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.Level, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.Comment, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))
                metadata.Add(GetPropertyMetadata(Function() LayoutSource.LastComment, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp))

                ' Stored in the base class field, which the Is Nothing check above uses to skip
                ' rebuilding.
                MyBase.mPropertyMetadata = metadata
            End If
            Return (MyBase.mPropertyMetadata)
        End Get
    End Property

End Class
End Namespace
