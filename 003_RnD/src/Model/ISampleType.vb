' Defines a sample type: a versioned customization object that can be planned and has a life
' cycle, a workspace assignment and attributes. Its id, version and descriptions are read-only.
' Its description, shelf life, effective period, label format, last value and planning frequency
' value can be set.
Imports RnD.Common.Enums
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
    Public Interface ISampleType
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, ICustomizationPlannableEntity,
            ICustomisationObjectAssignableToWorkspace, IHasAttributes

        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property ShortDescription As String
        ReadOnly Property StatusDescription() As String
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property AccessRight As AccessRight

        Property Description As String
        Property ShelfLifeValue As Nullable(Of Decimal)
        Property ShelfLifeUnit As String
        Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)
        Property LastValue As String
        Property LabelFormat As String
        Property AllowAnyParameterProfile As NullableBool
        Property ModifyReason As String
        ''' <summary>
        ''' FrequencyValue is a plain Decimal, unlike the nullable shelf life value, so it always
        ''' holds a number, zero by default.
        ''' </summary>
        Property FrequencyValue As Decimal
    End Interface
End Namespace
