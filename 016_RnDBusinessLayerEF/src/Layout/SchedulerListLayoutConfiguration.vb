' Describes the scheduler list layout over SchedulerFullDTO rows: it names the layout kind, marks
' it editable and default-sortable, and supplies column metadata. Fixed standard columns come from
' PropertyMetadata, which is built once and cached in the inherited mPropertyMetadata field.
' Attribute columns come from GetAttributesMetadata, which rebuilds them on each call from the
' currently active attribute headers. Both kinds share the AnyTp column id and differ by column
' type, StandardProperty versus Attribute.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Layout

    Class SchedulerListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of SchedulerFullDTO)
        Implements IHasAttributesInLayout

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Overrides ReadOnly Property LayoutType As Enums.LayoutType
            Get
                Return Enums.LayoutType.SchedulerList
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

        Public ReadOnly Property AttributeTypes As Enums.LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
            Get
                ' In Visual Basic, (0) is the upper bound, so this is a one-element array holding
                ' the enum's default value, not an empty array.
                Return New Enums.LayoutAttributes(0) {}
            End Get
        End Property

        Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata
            ' ToList materializes the headers, so the Select below runs in memory, where the
            ' GetDescription extension calls and the ID.Value read are evaluated per item.
            Dim vActiveAttributesDTO = Attributes.GetActiveHeaders().ToList()
            ' Every attribute column gets the same AnyTp id, so ColumnTypeSelector, taken from the
            ' header ID, is what tells one attribute column from another. ID.Value requires each
            ' active header to have an ID, or the read throws.
            Dim vActiveAttributesMetadata = vActiveAttributesDTO.Select(Function(activeAttr) New PropertyMetadataDTO() With
                                                      {
                                                          .Name = activeAttr.ShortDescription,
                                                          .Type = "Attribute",
                                                          .Mandatory = False,
                                                          .ColumnId = Enums.LayoutColumnId.AnyTp.GetDescription(),
                                                          .ColumnType = Enums.LayoutColumnType.Attribute.GetDescription(),
                                                          .ColumnTypeSelector = activeAttr.ID.Value
                                                      }).ToList()
            ' Runs on the materialized list, so the queryable returned next wraps the same objects
            ' the calculator saw instead of re-running the projection.
            SequenceCalculator.VerifyAndUpdateSequences(vActiveAttributesMetadata.AsEnumerable(), True)
            Return vActiveAttributesMetadata.AsQueryable()
        End Function

        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' Lazy cache: the first read builds the list, and later reads return that same
                ' instance.
                If mPropertyMetadata Is Nothing Then
                    With Me
                        ' Seven columns, all mandatory standard properties with undefined display
                        ' type. Only CreationDate is typed DateTimeOffset?, and the rest are
                        ' String. With Me lets each lambda reach LayoutSource through the leading
                        ' dot.
                        mPropertyMetadata = New List(Of PropertyMetadataDTO)() From {
                                .GetPropertyMetadata(Of String)(Function() .LayoutSource.ShortDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined),
                                .GetPropertyMetadata(Of String)(Function() .LayoutSource.Description, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined),
                                .GetPropertyMetadata(Of String)(Function() .LayoutSource.StatusDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined),
                                .GetPropertyMetadata(Of String)(Function() .LayoutSource.CreatedByUsername, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined),
                                .GetPropertyMetadata(Of DateTimeOffset?)(Function() .LayoutSource.CreationDate, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined),
                                .GetPropertyMetadata(Of String)(Function() .LayoutSource.SchedulerTemplateShortDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined),
                                .GetPropertyMetadata(Of String)(Function() .LayoutSource.SchedulerGroupDescription, Enums.LayoutColumnType.StandardProperty, Enums.LayoutColumnId.AnyTp, Nothing, Nothing, Enums.IncludedInLayout.Mandatory, Enums.DisplayType.Undefined)
                        }
                    End With
                End If
                ' Callers receive the shared cached list, so any change they make to it persists
                ' into later reads.
                Return mPropertyMetadata
            End Get
        End Property

    End Class

End Namespace
