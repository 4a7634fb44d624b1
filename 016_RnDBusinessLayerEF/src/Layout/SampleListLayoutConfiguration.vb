' Builds the column metadata that describes the sample list layout over sample header records. It
' combines fixed standard columns with dynamic ones taken from the currently active attributes,
' location types and info fields. Each dynamic method follows the same path: it loads the headers
' into a list, projects each one into a metadata DTO keyed by its ID, passes that list to
' SequenceCalculator.VerifyAndUpdateSequences and returns the same objects as a queryable. The
' fixed columns are built on the first read of PropertyMetadata and kept in mPropertyMetadata for
' the life of the instance.
Imports RnD.Common.Enums
Imports RnD.Common.Configuration
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces.Layout
Imports AutoMapper


Namespace Layout

    Public Class SampleListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of BusinessLayer.Interfaces.Model.SampleHeaderDTO)
        Implements BusinessLayer.Interfaces.Layout.IHasAttributesInLayout, BusinessLayer.Interfaces.Layout.IHasInfoFieldsInLayout, BusinessLayer.Interfaces.Layout.IHasButtonsInLayout, BusinessLayer.Interfaces.Layout.IHasLocationsInLayout
        ''' <summary>
        ''' Takes the EF session for the RnD connection and hands it to the generic base, which
        ''' holds it for the shared layout logic.
        ''' </summary>
        Sub New(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Identifies this configuration as the SampleList layout.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType() As RnD.Common.Enums.LayoutType
            Get
                Return RnD.Common.Enums.LayoutType.SampleList
            End Get
        End Property

        ''' <summary>
        ''' Always True, so this layout is reported as editable whatever the session holds.
        ''' </summary>
        Public Overrides ReadOnly Property Editable() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Always True, so this layout reports that it has a default sort.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort() As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property AttributeTypes() As LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
            Get
                ' The upper bound is 0, so each read returns a new one-element array whose single
                ' entry is the default value of LayoutAttributes.
                Return New LayoutAttributes(0) {}
            End Get
        End Property
    
        REM Attributes
        Public Function GetAttributesMetadata() As IQueryable(Of BusinessLayer.Interfaces.Model.PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata
            ' ToList loads the active attribute headers once before the projection runs.
            Dim activeAttrList = Attributes.GetActiveHeaders().ToList()
            ' Every attribute becomes one optional Attribute column under the ScTp column id;
            ' ColumnTypeSelector carries the attribute ID as text, so an attribute with ID 12
            ' yields the selector "12". The trailing ToList matters: a deferred Select would
            ' create new DTOs on each enumeration and lose what the sequence update below sets.
            Dim attributeMetadataList = activeAttrList.[Select](Function(activeAttr As BusinessLayer.Interfaces.Model.AttributeDTO) (New BusinessLayer.Interfaces.Model.PropertyMetadataDTO() With
                    {
                .Name = activeAttr.ShortDescription,
                .Type = "Attribute",
                .Mandatory = False,
                .ColumnId = LayoutColumnId.ScTp.GetDescription(),
                .ColumnType = LayoutColumnType.Attribute.GetDescription(),
                .ColumnTypeSelector = activeAttr.ID.ToString()
                })).ToList()
        
            ' Runs on the materialized list with the flag set to True, so whatever it changes is
            ' kept on the objects returned on the next line.
            BusinessLayer.EF.Common.SequenceCalculator.VerifyAndUpdateSequences(attributeMetadataList.AsEnumerable(), True)
            Return attributeMetadataList.AsQueryable()
        End Function

        REM Location subheader types 
        Public Function GetLocationsMetadata() As IQueryable(Of BusinessLayer.Interfaces.Model.PropertyMetadataDTO) Implements IHasLocationsInLayout.GetLocationsMetadata
            ' Location types come from the Locations headers, materialized once just like the
            ' attributes.
            Dim activeLocationList = Locations.GetActiveHeaders().ToList()
            ' Location columns are created as InfoFieldMetadataDTO. The covariant IQueryable still
            ' returns them as PropertyMetadataDTO. They carry the Location column type, the
            ' location description as name, and the location type ID as selector.
            Dim locationsMetadataList = activeLocationList.[Select](Function(location As BusinessLayer.Interfaces.Model.LocationTypeDTO) (New BusinessLayer.Interfaces.Model.InfoFieldMetadataDTO() With
                {
                    .Name = location.Description,
                    .Type = "LocationType",
                    .ColumnId = LayoutColumnId.ScTp.GetDescription(),
                    .ColumnType = LayoutColumnType.Location.GetDescription(),
                    .ColumnTypeSelector = location.ID.ToString(),
                    .Mandatory = False
                })).ToList()
            ' Same sequence step as for attributes, applied to the location list before it is
            ' returned.
            BusinessLayer.EF.Common.SequenceCalculator.VerifyAndUpdateSequences(locationsMetadataList.AsEnumerable(), True)

            ' Returns a queryable over the in-memory list, so it reflects the state after the
            ' sequence update.
            Return locationsMetadataList.AsQueryable()
        End Function

        REM Info fields
        Public Function GetInfoFieldsMetadata() As IQueryable(Of BusinessLayer.Interfaces.Model.InfoFieldMetadataDTO) Implements IHasInfoFieldsInLayout.GetInfoFieldsMetadata
            ' Info fields use GetHeadersForLayout rather than GetActiveHeaders, so which fields
            ' appear is decided by that accessor.
            Dim activeInfoFieldList = InfoFields.GetHeadersForLayout().ToList()
            ' Beyond the shared fields, each info field copies its DisplayType and turns two
            ' references into flags. A field with a PostAction and no ValidationCF gives
            ' HasPostAction True and HasValidation False.
            Dim infoFieldsMetadataList = activeInfoFieldList.[Select](Function(infoField As BusinessLayer.Interfaces.Model.InfoFieldDTO) (New BusinessLayer.Interfaces.Model.InfoFieldMetadataDTO() With
                    {
                        .Name = infoField.ShortDescription,
                        .Type = "InfoField",
                        .ColumnId = LayoutColumnId.ScTp.GetDescription(),
                        .ColumnType = LayoutColumnType.InfoField.GetDescription(),
                        .ColumnTypeSelector = infoField.ID.ToString(),
                        .Mandatory = False,
                        .DisplayType = infoField.DisplayType,
                        .HasPostAction = infoField.PostAction IsNot Nothing,
                        .HasValidation = infoField.ValidationCF IsNot Nothing
                    })).ToList()
            ' Sequences are verified on the info field list in the same way, with the flag set to
            ' True.
            BusinessLayer.EF.Common.SequenceCalculator.VerifyAndUpdateSequences(infoFieldsMetadataList.AsEnumerable(), True)

            ' Callers get the same DTO instances the sequence step worked on.
            Return infoFieldsMetadataList.AsQueryable()
        End Function
        
        ''' <summary>
        ''' Lazily builds the fixed column list on first access and returns the cached list
        ''' afterwards. Callers share one List instance, so any change a caller makes to it is seen
        ''' by every later read.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of BusinessLayer.Interfaces.Model.PropertyMetadataDTO)
            Get
                ' The list is built only while mPropertyMetadata is still Nothing. Later reads
                ' skip construction even if entries were added or removed in between.
                If mPropertyMetadata Is Nothing Then
                    mPropertyMetadata = New List(Of BusinessLayer.Interfaces.Model.PropertyMetadataDTO)
                    With mPropertyMetadata
                        ' Each fixed column is an expression over LayoutSource, with no extra
                        ' values and an undefined display type. Entries are added in the order
                        ' written.
                        .Add(GetPropertyMetadata(Function() LayoutSource.CodeMask, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        .Add(GetPropertyMetadata(Function() LayoutSource.Description, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' Dates in this fixed set are declared as LayoutColumnType.StandardProperty like every
                        ' other fixed field, and all of them are IncludedInLayout.Mandatory.
                        .Add(GetPropertyMetadata(Function() LayoutSource.CreationDate, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' Template short description and version are separate columns, one entry
                        ' each.
                        .Add(GetPropertyMetadata(Function() LayoutSource.TemplateShortDescription, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' The template version goes in as its own column, right after the template
                        ' short description.
                        .Add(GetPropertyMetadata(Function() LayoutSource.TemplateVersion, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM Shelf life (value and unit)
                        .Add(GetPropertyMetadata(Function() LayoutSource.ShelfLifeValue, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' The shelf life unit sits next to its value as a separate column, not
                        ' combined with it.
                        .Add(GetPropertyMetadata(Function() LayoutSource.ShelfLifeUnit, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' Sampling date follows the shelf life pair in the same fixed form.
                        .Add(GetPropertyMetadata(Function() LayoutSource.SamplingDate, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM created by
                        .Add(GetPropertyMetadata(Function() LayoutSource.CreatedByUsername, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM execution start date
                        .Add(GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM execution end date
                        .Add(GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM priority
                        .Add(GetPropertyMetadata(Function() LayoutSource.Priority, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM Label format
                        .Add(GetPropertyMetadata(Function() LayoutSource.LabelFormat, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM Description document
                        .Add(GetPropertyMetadata(Function() LayoutSource.DescriptionDocument, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM Description document version 
                        .Add(GetPropertyMetadata(Function() LayoutSource.DescriptionDocumentVersion, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        REM Date1/2/3/4/5
                        .Add(GetPropertyMetadata(Function() LayoutSource.Date1, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' Date2 to Date5 repeat the Date1 entry, changing only the selected
                        ' property.
                        .Add(GetPropertyMetadata(Function() LayoutSource.Date2, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        .Add(GetPropertyMetadata(Function() LayoutSource.Date3, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        .Add(GetPropertyMetadata(Function() LayoutSource.Date4, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        .Add(GetPropertyMetadata(Function() LayoutSource.Date5, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))

                        ' Lifecycle and status are added through their description properties
                        ' rather than their raw values.
                        .Add(GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        .Add(GetPropertyMetadata(Function() LayoutSource.StatusDescription, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        ' LastComment and Comment are two separate columns, each with its own
                        ' entry.
                        .Add(GetPropertyMetadata(Function() LayoutSource.LastComment, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                        .Add(GetPropertyMetadata(Function() LayoutSource.Comment, LayoutColumnType.StandardProperty, LayoutColumnId.ScTp, Nothing, Nothing, IncludedInLayout.Mandatory, DisplayType.Undefined))
                    End With
                End If
                ' Returns the cached list, which holds 22 entries after the first build.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
