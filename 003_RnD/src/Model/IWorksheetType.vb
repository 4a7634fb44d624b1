Imports RnD.Common.Enums
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    ''' <summary>
    ''' Every member is read-only, so worksheet types are read, not edited, through this contract.
    ''' </summary>
    Public Interface IWorksheetType
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IHasAttributes

        ''' <summary>
        ''' ID and Version are both nullable, so callers must check HasValue before reading either.
        ''' </summary>
        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property ObjectType As ObjectType
        ReadOnly Property ShortDescription As String
        ''' <summary>
        ''' Both validity bounds are read-only here, whereas ISpecification lets EffectiveTill be
        ''' set.
        ''' </summary>
        ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset)
        ReadOnly Property EffectiveTill As Nullable(Of DateTimeOffset)
        ReadOnly Property Description As String
        ''' <summary>
        ''' DescriptionDocument is a string paired with a nullable version; the same
        ''' name-plus-version pattern repeats for the code mask and life cycle below.
        ''' </summary>
        ReadOnly Property DescriptionDocument As String
        ReadOnly Property DescriptionDocumentVersion As Nullable(Of Decimal)
        ''' <summary>
        ''' The row bounds are non-nullable here, while IWorksheet exposes nullable MinRows and
        ''' MaxRows.
        ''' </summary>
        ReadOnly Property MinRows As Decimal
        ReadOnly Property MaxRows As Decimal
        ReadOnly Property WorksheetCodeMask As String
        ReadOnly Property WorksheetCodeMaskVersion As Nullable(Of Decimal)
        ReadOnly Property WorksheetLifeCycle As Nullable(Of Decimal)
        ReadOnly Property WorksheetLifeCycleVersion As Nullable(Of Decimal)
        ''' <summary>
        ''' InheritAttribute and LogHistory use the ThreeState and NullableBool types rather than
        ''' Boolean.
        ''' </summary>
        ReadOnly Property InheritAttribute As ThreeState
        ReadOnly Property ModifyReason As String
        ReadOnly Property WorksheetTypeClass As String
        ReadOnly Property LogHistory As NullableBool
        ''' <summary>
        ''' LifeCycleID is declared separately from WorksheetLifeCycle above; both are nullable
        ''' Decimals.
        ''' </summary>
        ReadOnly Property LifeCycleID As Nullable(Of Decimal)
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property StatusStyle1 As String
        ''' <summary>
        ''' WorksheetLayout is a nullable Decimal, so a worksheet type may carry no layout value.
        ''' </summary>
        ReadOnly Property WorksheetLayout As Nullable(Of Decimal)

    End Interface
End Namespace
