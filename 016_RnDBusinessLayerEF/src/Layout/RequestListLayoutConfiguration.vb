' Supplies the column metadata for a request-list layout over RequestHeaderDTO rows, and marks it
' as editable with a default sort. It has a fixed set of standard property columns plus dynamic
' columns built from the attribute, location-type and info-field headers. Each dynamic getter
' loads its headers into a list and projects each header to a metadata DTO. That DTO shares the
' AnyTp column id and carries the header's ID as a selector. The getter then passes the list to
' SequenceCalculator.VerifyAndUpdateSequences and hands it out as an in-memory queryable. The
' standard list is built once on first read and cached in mPropertyMetadata.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Identities
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.ObjectValidation
Imports RnD.Model.EF

Namespace Layout
''' <summary>
''' The generic argument RequestHeaderDTO is the row type, so every standard column below is read
''' from a property of LayoutSource of that type.
''' </summary>
Public Class RequestListLayoutConfiguration
    Inherits GenericLayoutConfiguration(Of RequestHeaderDTO)
    Implements IHasAttributesInLayout
    Implements IHasLocationsInLayout
    Implements IHasInfoFieldsInLayout
    Implements IHasButtonsInLayout

    ''' <summary>
    ''' The session is only passed to the base class; this class keeps no state of its own apart
    ''' from the cached metadata list it inherits.
    ''' </summary>
    Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)

    End Sub

    Public Overrides ReadOnly Property LayoutType As LayoutType
        Get
            Return LayoutType.RequestList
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

    Public ReadOnly Property AttributeTypes As LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
        Get
            Return {}
        End Get
    End Property

    Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata

        ' The headers are materialized first, so the projection below runs in memory and yields a
        ' concrete list whose items can be updated and returned.
        Dim activeAttributesHeaders As List(Of AttributeDTO) = Attributes.GetActiveHeaders.ToList
        ' All attribute columns share the same ColumnId, so ColumnType plus ColumnTypeSelector
        ' tell them apart; an attribute with ID 42 gets selector "42".
        Dim attributesMetadata = activeAttributesHeaders.Select(
            Function(activeAttr) New PropertyMetadataDTO With {
                .Name = activeAttr.ShortDescription,
                .Type = "Attribute",
                .Mandatory = False,
                .ColumnId = LayoutColumnId.AnyTp.GetDescription,
                .ColumnType = LayoutColumnType.Attribute.GetDescription,
                .ColumnTypeSelector = activeAttr.ID.ToString
        }).ToList
        ' Sequences are updated on the items of this list. The queryable returned next wraps the
        ' same list, so callers receive the items as this call left them.
        SequenceCalculator.VerifyAndUpdateSequences(attributesMetadata.AsEnumerable, True)
        Return attributesMetadata.AsQueryable
    End Function

    Public Function GetLocationsMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasLocationsInLayout.GetLocationsMetadata

        ' Unlike attributes, a location column's Name comes from Description rather than
        ' ShortDescription.
        Dim activeLocations As List(Of LocationTypeDTO) = Locations.GetActiveHeaders.ToList
        Dim locationsMetadata = activeLocations.Select(
            Function(location) New PropertyMetadataDTO With {
                .Name = location.Description,
                .Type = "LocationType",
                .ColumnId = LayoutColumnId.AnyTp.GetDescription,
                .ColumnType = LayoutColumnType.Location.GetDescription,
                .ColumnTypeSelector = location.ID.ToString,
                .Mandatory = False
        }).ToList
        ' Same sequencing step as for attributes, applied to the location columns on their own, so
        ' each group is sequenced separately.
        SequenceCalculator.VerifyAndUpdateSequences(locationsMetadata.AsEnumerable, True)
        Return locationsMetadata.AsQueryable
    End Function


    Public Function GetInfoFieldsMetadata() As IQueryable(Of InfoFieldMetadataDTO) Implements IHasInfoFieldsInLayout.GetInfoFieldsMetadata

        ' Info fields come from GetHeadersForLayout rather than an active-header query. Each one
        ' also carries its DisplayType and two flags derived only from whether PostAction and
        ' ValidationCF are Nothing.
        Dim infoFieldsMetadata = InfoFields.GetHeadersForLayout.ToList.Select(
            Function(infoField) New InfoFieldMetadataDTO With {
                .Name = infoField.ShortDescription,
                .Type = "InfoField",
                .ColumnId = LayoutColumnId.AnyTp.GetDescription,
                .ColumnType = LayoutColumnType.InfoField.GetDescription,
                .ColumnTypeSelector = infoField.ID.ToString,
                .Mandatory = False,
                .DisplayType = infoField.DisplayType,
                .HasPostAction = infoField.PostAction IsNot Nothing,
                .HasValidation = infoField.ValidationCF IsNot Nothing
        }).ToList
        ' The list is sequenced after projection, as in the other two dynamic getters, before it
        ' is returned as an in-memory queryable.
        SequenceCalculator.VerifyAndUpdateSequences(infoFieldsMetadata.AsEnumerable, True)
        Return infoFieldsMetadata.AsQueryable
    End Function

    Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
        Get
            ' The list is built only when the field is Nothing. Later reads return the same
            ' instance, so changes made to it by callers persist for the lifetime of this object.
            If mPropertyMetadata Is Nothing Then
                mPropertyMetadata = New List(Of PropertyMetadataDTO)

                With mPropertyMetadata
                    ' Each entry is built from a lambda naming one LayoutSource property, always
                    ' as a StandardProperty column with the AnyTp id. The order of these Add calls
                    ' is the order of the entries in the list.
                    .Add(GetPropertyMetadata(Function() LayoutSource.ShortDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Description, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.CreationDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.TemplateId, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.TemplateVersion, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.DescriptionDocument, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.DescriptionDocumentVersion, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.SamplingDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.CreatedByUsername, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.DueDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Date1, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Date2, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Date3, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Date4, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Date5, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Priority, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.LabelFormat, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.RequestTemplateTypeShortDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.StatusDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.LastComment, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))
                    .Add(GetPropertyMetadata(Function() LayoutSource.Comment, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp))

                    End With

            End If
            Return mPropertyMetadata
        End Get
    End Property
End Class
End Namespace
