' A workflow created from a workflow template referenced by id and version. It has the same base
' contracts as a sample, including translations and export. Creation data, status and life cycle
' descriptions and the access right are read-only; the description, execution dates and modify
' reason can be set.
Imports RnD.Common.Enums
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    Public Interface IWorkflow
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle,
            IRootId, ICustomisationObjectAssignableToWorkspace, ISynchronizable, IHasInfoCards, ICustomizationObjectWithTranslations, ICustomizationExportableObject, IHasAttributes

        ReadOnly Property ShortDescription As String
        ReadOnly Property WorkflowTemplate As Nullable(Of Decimal)
        ReadOnly Property WorkflowTemplateVersion As Nullable(Of Decimal)
        ReadOnly Property WorkflowTemplateShortDescription As String
        ReadOnly Property CreatedById As Nullable(Of Decimal)
        ReadOnly Property CreatedByUsername() As String
        ReadOnly Property CreatedOn As Nullable(Of DateTimeOffset)
        ReadOnly Property StatusDescription As String
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property AccessRight As AccessRight

        Property Description As String
        Property ExecutionStartDate As Nullable(Of DateTimeOffset)
        Property ExecutionEndDate As Nullable(Of DateTimeOffset)
        Property ModifyReason As String
        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
        ''' <summary>
        ''' ResetInfoCardsCache is the only method declared here, and it relates to the InfoCards
        ''' inherited from IHasInfoCards.
        ''' </summary>
        Sub ResetInfoCardsCache()

    End Interface
End Namespace
