Imports RnD.Common.Enums
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    ''' <summary>
    ''' This is the specification root. Only EffectiveTill is settable, while EffectiveFrom stays
    ''' read-only.
    ''' </summary>
    Public Interface ISpecification
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IRootId, ICustomisationObjectAssignableToWorkspace, ISynchronizable, IHasInfoCards, ICustomizationExportableObject, IHasAttributes

        ''' <summary>
        ''' Version is Nullable(Of Decimal), so callers read it through HasValue or Value and must
        ''' handle a specification that carries no version.
        ''' </summary>
        ReadOnly Property SpecificationValue As String
        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property Description As String
        ReadOnly Property FrameShortDescription As String

        ''' <summary>
        ''' LastStatusChange and CreatedOn are nullable timestamps with offset, so either may be
        ''' absent even though CreatedBy always holds a value.
        ''' </summary>
        ReadOnly Property LastStatusChange As Nullable(Of DateTimeOffset)
        ''' <summary>
        ''' CreatedBy is a non-nullable Decimal, unlike CreatedById on samples and worksheets.
        ''' </summary>
        ReadOnly Property CreatedBy As Decimal
        ReadOnly Property CreatedByUsername() As String
        ReadOnly Property CreatedOn() As Nullable(Of DateTimeOffset)
        ''' <summary>
        ''' FrameId and FrameVersion are non-nullable, unlike the specification's own Version.
        ''' </summary>
        ReadOnly Property FrameId As Decimal
        ReadOnly Property FrameVersion As Decimal
        ReadOnly Property LifeCycleDescription As String
        ''' <summary>
        ''' AccessRight is a single enum value, separate from the AccessRights collection further
        ''' down.
        ''' </summary>
        ReadOnly Property AccessRight As AccessRight
        ReadOnly Property SpType As Decimal
        ReadOnly Property SpTypeShortDsecription As String

        ''' <summary>
        ''' Both bounds are nullable, so either end may be unset; implementers must give
        ''' EffectiveTill a setter to satisfy the contract.
        ''' </summary>
        ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset)
        Property EffectiveTill As Nullable(Of DateTimeOffset)
        ReadOnly Property Context As Decimal
        ReadOnly Property ContextKey1 As String
        ReadOnly Property ContextKey2 As String
        ReadOnly Property ContextKey3 As String
        ReadOnly Property ContextKey4 As String
        ReadOnly Property ContextKey5 As String
        ReadOnly Property StatusDescription() As String

        ''' <summary>
        ''' Both collections are IReadOnlyCollection, so the contract offers only counting and
        ''' enumeration of attributes and access rights, not adding or removing.
        ''' </summary>
        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)
        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)
        ''' <summary>
        ''' Both the Material object and MaterialId are exposed read-only.
        ''' </summary>
        ReadOnly Property Material As IMaterial
        ReadOnly Property MaterialId As Decimal

    End Interface
End Namespace
