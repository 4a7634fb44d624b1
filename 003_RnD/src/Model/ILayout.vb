' Describes one read-only layout column entry, with a Layout number, a LayoutType and an optional
' Sequence. It covers column sizing, ordering and alignment, flags for hidden, protected, frozen,
' resizable and filterable columns, and display settings. A group of Computed members pairs a kind
' with a selector string for the column's ID, its property and its title.
Imports RnD.Common

Namespace Model

    Public Interface ILayout
        Inherits IStandardCustomizationObject

        ReadOnly Property Layout As Decimal
        ReadOnly Property LayoutType As Enums.LayoutType
        ReadOnly Property ShortDescription As String
        ReadOnly Property Sequence As Nullable(Of Decimal)

        ReadOnly Property ColumnID As String
        ReadOnly Property ColumnType As String
        ReadOnly Property ColumnLength As Decimal
        ''' <summary>
        ''' ColumnAscending is a string rather than a flag, next to the numeric ColumnOrder.
        ''' </summary>
        ReadOnly Property ColumnOrder As Decimal
        ReadOnly Property ColumnAscending As String

        ReadOnly Property ColumnAlignmentHeader As Enums.Alignment
        ReadOnly Property ColumnAlignment As Enums.Alignment
        ReadOnly Property ColumnHidden As Enums.NullableBool
        ReadOnly Property ColumnProtected As Enums.NullableBool
        ReadOnly Property ColumnFrozen As Enums.NullableBool
        ReadOnly Property ColumnResizable As Enums.NullableBool
        ReadOnly Property ColumnFilterable As Enums.NullableBool

        ReadOnly Property DisplayFormat As String
        ReadOnly Property DisplayStyle As Nullable(Of Decimal)
        ReadOnly Property DisplayTitle As String
        ReadOnly Property DisplayType As Enums.DisplayType
        ReadOnly Property DispalyWidth As Nullable(Of Decimal)

        ''' <summary>
        ''' Each Computed pair combines an enum kind with a string selector, so the two should be
        ''' read together.
        ''' </summary>
        ReadOnly Property ComputedTypeId As Enums.LayoutColumnId
        ReadOnly Property ComputedIdSelector As String

        ReadOnly Property ComputedPropertyType As Enums.LayoutColumnType
        ReadOnly Property ComputedPropertySelector As String

        ''' <summary>
        ''' ComputedTitleUsesConvention is the only plain Boolean here; the other flags use
        ''' NullableBool.
        ''' </summary>
        ReadOnly Property ComputedTitleUsesConvention As Boolean
        ReadOnly Property ComputedTitleObjectType As Enums.ObjectType
        ReadOnly Property ComputedTitlePropertySelector As String
    End Interface

End Namespace
