' Describes the columns that a method-list layout can show, over MethodHeaderDTO rows. It offers
' four groups: fixed standard properties, one column per active attribute, one per method cell,
' and the standard properties of the sample list. Each group is built as an in-memory list of
' PropertyMetadataDTO with a ColumnType that tells its group apart. Every group except the
' standard properties goes through SequenceCalculator.VerifyAndUpdateSequences and is returned as
' an IQueryable over that list. The standard-property list is built once per instance and cached
' in mPropertyMetadata.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Layout
    Public Class MethodListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of MethodHeaderDTO)
        Implements IHasAttributesInLayout, IHasMethodCellsInLayout, IHasSamplePropertiesInLayout

        ''' <summary>
        ''' The session passed to the base class is later reused to build a
        ''' SampleListLayoutConfiguration in GetSampleProperties.
        ''' </summary>
        Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The base class uses this value to tell method-list layouts apart from other layout
        ''' kinds.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As RnD.Common.Enums.LayoutType
            Get
                Return RnD.Common.Enums.LayoutType.MethodList
            End Get
        End Property

        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property HasDefaultSort() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' In Visual Basic the bound 0 makes an array with one element, and that element holds
        ''' LayoutAttributes' default value.
        ''' </summary>
        Public ReadOnly Property AttributeTypes As LayoutAttributes() Implements IHasAttributesInLayout.AttributeTypes
            Get
                Return New LayoutAttributes(0) {}
            End Get
        End Property

        Public Function GetAttributesMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasAttributesInLayout.GetAttributesMetadata
            ' ToList runs the header query first, so the projection below, which calls
            ' GetDescription and ToString, works on the in-memory list.
            Dim activeAttrs As List(Of AttributeDTO) = Attributes.GetActiveHeaders.ToList
            ' Every attribute column shares the ColumnType Attribute and the ColumnId AnyTp. The
            ' attribute ID, stored as text in ColumnTypeSelector, is what tells two attribute
            ' columns apart, while Name only holds the short description. No sort is applied, so
            ' the columns keep the order in which the active headers arrive.
            Dim metadata = (From activeAttr In activeAttrs Select New PropertyMetadataDTO() With {.Name = activeAttr.ShortDescription,
                                                                                              .Type = "Attribute",
                                                                                              .Mandatory = False,
                                                                                              .ColumnId = LayoutColumnId.AnyTp.GetDescription(),
                                                                                              .ColumnType = LayoutColumnType.Attribute.GetDescription(),
                                                                                              .ColumnTypeSelector = activeAttr.ID.ToString()}).ToList()
            SequenceCalculator.VerifyAndUpdateSequences(metadata, True)

            ' AsQueryable wraps the finished list, so any further query operators run in memory
            ' and not against the database.
            Return metadata.AsQueryable()
        End Function

        Public Function GetMethodCellsMetadata() As IQueryable(Of PropertyMetadataDTO) Implements IHasMethodCellsInLayout.GetMethodCellsMetadata
            ' Cells are sorted by Name with the default string comparer before the sequence step,
            ' so cells "B" and "A" come out as A, then B. DisplayType comes from the base class's
            ' GetDisplayType, based on each cell's CellType.
            Dim metadata = (From methodCell In MethodCells.GetHeadersForLayout.ToList
                            Select New PropertyMetadataDTO() With
                        {
                            .Mandatory = False,
                            .Type = "MethodCell",
                            .Name = methodCell.Cell,
                            .DisplayType = GetDisplayType(methodCell.CellType),
                            .ColumnId = LayoutColumnId.AnyTp.GetDescription(),
                            .ColumnType = LayoutColumnType.Cell.GetDescription()
                        }).OrderBy(Function(x) x.Name).ToList()

            ' The sequence step runs on the already sorted list and gets the same True argument as
            ' the attribute and sample lists.
            SequenceCalculator.VerifyAndUpdateSequences(metadata, True)
            Return metadata.AsQueryable
        End Function

        Public Function GetSampleProperties() As IQueryable(Of PropertyMetadataDTO) Implements IHasSamplePropertiesInLayout.GetSampleProperties
            ' These are the sample list's own standard properties, taken from a fresh
            ' configuration that shares this session.
            Dim properties As List(Of PropertyMetadataDTO) = (New SampleListLayoutConfiguration(Session).GetStandardProperties).ToList
            ' The loop overwrites ColumnType with Sample, so these columns are not confused with
            ' this layout's own StandardProperty entries that have the same names.
            For Each prop As PropertyMetadataDTO In properties
                prop.ColumnId = LayoutColumnId.AnyTp.GetDescription()
                prop.ColumnType = LayoutColumnType.Sample.GetDescription()
            Next
            SequenceCalculator.VerifyAndUpdateSequences(properties, True)
            Return properties.AsQueryable
        End Function

        Protected Overrides ReadOnly Property PropertyMetadata() As System.Collections.Generic.List(Of PropertyMetadataDTO)
            Get
                ' The list is built on first access and the same instance is returned afterwards,
                ' so changes made by callers persist for the life of this configuration.
                If mPropertyMetadata Is Nothing Then
                    ' All 20 entries are StandardProperty columns with the ColumnId AnyTp, listed
                    ' in the order shown. Each lambda names one MethodHeaderDTO member through
                    ' LayoutSource, which is what GetPropertyMetadata receives for that column.
                    ' This list does not go through SequenceCalculator here.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.SampleShortDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.Reanalysis, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.Description, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.Unit, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.Format, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.ValueF, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.ValueS, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.Version, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.MethodNode, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.ExecutorUsername, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.PlannedExecutorUsername, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.EquipmentShortDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.EquipmentDescription, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.Comment, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp),
                        GetPropertyMetadata(Function() LayoutSource.LastComment, LayoutColumnType.StandardProperty, LayoutColumnId.AnyTp)
                    }
                End If
                Return mPropertyMetadata
            End Get
        End Property
    End Class
End Namespace
