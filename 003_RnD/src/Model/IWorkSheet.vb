' Defines a worksheet that groups samples, and the row that links a sample to a worksheet
' position. A worksheet combines the same base contracts as a sample except translations. It
' carries a worksheet type by id and version, optional row bounds, creation data and access
' rights. Its execution dates, five generic dates, priority and class can be edited, while the
' Complete flag and the sample collection are read-only.
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    Public Interface IWorksheet
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle,
            IRootId, ICustomisationObjectAssignableToWorkspace, ISynchronizable, IHasInfoCards, ICustomizationExportableObject, IHasAttributes

        ReadOnly Property ShortDescription As String
        ReadOnly Property Description As String
        ReadOnly Property WorksheetType As Nullable(Of Decimal)
        ''' <summary>
        ''' MinRows and MaxRows are both optional, so either bound may be absent.
        ''' </summary>
        ReadOnly Property MinRows As Nullable(Of Decimal)
        ReadOnly Property MaxRows As Nullable(Of Decimal)
        ReadOnly Property WorksheetTypeDescription As String
        ReadOnly Property WorksheetTypeVersion As Nullable(Of Decimal)

        ReadOnly Property CreationDate As Nullable(Of DateTimeOffset)
        ReadOnly Property CreatedById As Nullable(Of Decimal)

        ReadOnly Property StatusDescription As String
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property ObjectType As ObjectType
        ReadOnly Property AccessRight As AccessRight
        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)

        Property ExecutionStartDate As Nullable(Of DateTimeOffset)
        Property ExecutionEndDate As Nullable(Of DateTimeOffset)
        Property Date1 As Nullable(Of DateTimeOffset)
        Property Date2 As Nullable(Of DateTimeOffset)
        Property Date3 As Nullable(Of DateTimeOffset)
        Property Date4 As Nullable(Of DateTimeOffset)
        Property Date5 As Nullable(Of DateTimeOffset)
        Property Priority As Nullable(Of Decimal)
        Property WorksheetClass As String
        ReadOnly Property Complete As NullableBool
        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)

        ReadOnly Property Samples As IReadOnlyCollection(Of ISample)


    End Interface

    ''' <summary>
    ''' Each row links an optional worksheet id and an optional sample id to a non-nullable row
    ''' number.
    ''' </summary>
    Public Interface IWorksheetDetailsRow
        ReadOnly Property WorkSheetID As Nullable(Of Decimal)
        ReadOnly Property SampleID As Nullable(Of Decimal)
        ReadOnly Property RowNumber As Decimal

    End Interface
End Namespace
