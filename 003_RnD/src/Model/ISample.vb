' Defines the sample contract and the result of validating samples for a plate. A sample combines
' the standard customization, life cycle, root id, workspace assignment, synchronization, info
' card, translation, export and attribute contracts. Its identity, type, creator and descriptions
' are read-only, while its dates, shelf life, priority and label settings can be edited.
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    Public Interface ISample
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle,
            IRootId, ICustomisationObjectAssignableToWorkspace, ISynchronizable, IHasInfoCards, ICustomizationObjectWithTranslations, ICustomizationExportableObject, IHasAttributes

        ReadOnly Property ShortDescription As String
        ''' <summary>
        ''' The sample type is referenced by an optional id and an optional version; its short
        ''' description is read separately as text.
        ''' </summary>
        ReadOnly Property SampleType As Nullable(Of Decimal)
        ReadOnly Property SampleTypeVersion As Nullable(Of Decimal)
        ReadOnly Property SampleTypeShortDescription As String
        ReadOnly Property CreatedById As Nullable(Of Decimal)
        ReadOnly Property CreatedByUsername() As String
        ReadOnly Property CreationDate As Nullable(Of DateTimeOffset)

        ReadOnly Property StatusDescription As String
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property AccessRight As AccessRight

        Property Description As String
        ''' <summary>
        ''' Shelf life is an optional decimal value paired with a unit string, and each can be set
        ''' on its own.
        ''' </summary>
        Property ShelfLifeValue As Nullable(Of Decimal)
        Property ShelfLifeUnit As String
        Property SamplingDate As Nullable(Of DateTimeOffset)
        Property ExecutionStartDate As Nullable(Of DateTimeOffset)
        Property ExecutionEndDate As Nullable(Of DateTimeOffset)
        Property Priority As Nullable(Of Decimal)
        Property LabelFormat As String
        Property AllowAnyParameterProfile As NullableBool
        Property SampleClass As String
        ''' <summary>
        ''' Five generic optional date slots, Date1 to Date5, whose meaning this interface does not
        ''' fix.
        ''' </summary>
        Property Date1 As Nullable(Of DateTimeOffset)
        Property Date2 As Nullable(Of DateTimeOffset)
        Property Date3 As Nullable(Of DateTimeOffset)
        Property Date4 As Nullable(Of DateTimeOffset)
        Property Date5 As Nullable(Of DateTimeOffset)
        Property ModifyReason As String
        Property Study As Nullable(Of Decimal)

        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
        ''' <summary>
        ''' Parameter groups are read-only here, and ResetParameterGroupCache is the only method
        ''' this interface declares for them.
        ''' </summary>
        ReadOnly Property ParameterGroups() As IReadOnlyCollection(Of IParameterGroup)
        Sub ResetParameterGroupCache()

        Property HasAssignableSample As Boolean
        ReadOnly Property IsIntervention As NullableBool
    End Interface

    ''' <summary>
    ''' Result of assigning samples to a plate. It holds a message, the failed ids as strings and
    ''' the assigned ids as decimals, so the two lists use different id types.
    ''' </summary>
    Public Interface ISampleToPlateValidationResult
        Property ValidationMessage As String
        Property FailedSampleIds As List(Of String)
        Property AssignedSampleIds As List(Of Decimal)
    End Interface
End Namespace
