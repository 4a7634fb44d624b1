' Data transfer objects for schedulers, scheduler groups, scheduled events with their test plans,
' and scheduler templates. Header classes carry flat identity, description, template and lifecycle
' fields, and full classes inherit a header and add nested collections such as attributes, info
' cards, test plans and translations. Validation attributes bound the string lengths and decimal
' sizes of individual fields. Each ObjectType getter returns a fixed value and its setter discards
' what is assigned. Each AllowModify property reads and writes the inherited value from
' HasComputedAllowModify.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace Model

    ''' <summary>
    ''' Header of a scheduler; ID satisfies IHasId, while LifecycleVersion and Status satisfy
    ''' IDTOWithLifecycle, so lifecycle-aware code can handle this class without knowing its type.
    ''' </summary>
    Public Class SchedulerHeaderDTO
        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle

        Implements IHasId

        Public Property ID As Decimal? Implements IHasId.ID


        <MaxLength(20)>
        Public Property ShortDescription As String

        <MaxLength(80)>
        Public Property Description As String

        Public Property CreationDate As DateTimeOffset?

        <MaxRangeDecimal(12)>
        Public Property CreatedBy As Decimal?

        <MaxRangeDecimal(12, 0)>
        Public Property SchedulerTemplate As Decimal?

        <MaxRangeDecimal(12, 4)>
        Public Property SchedulerTemplateVersion As Decimal?

        <MaxLength(20)>
        Public Property SchedulerTemplateShortDescription As String

        <MaxRangeDecimal(12)>
        Public Property SchedulerGroup As Decimal?

        <MaxLength(20)>
        Public Property SchedulerGroupDescription As String

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion

        <MaxLength(40)>
        Public Property LifeCycleDescription As String

        <MaxLength(255)>
        Public Property StatusStyle1 As String

        <UserName>
        Public Property CreatedByUsername As String

        ''' <summary>
        ''' Object type of this object.
        ''' </summary>
        Public Property ObjectType As ObjectType
            Get
                ' The empty setter below ignores any assigned value, so the tag reads
                ' SchedulerHeader even after an object is populated field by field.
                Return ObjectType.SchedulerHeader
            End Get
            Set(value As ObjectType)
            End Set
        End Property


        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?
        Public Property Active As NullableBool
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

        ''' <summary>
        ''' Shadows hides the inherited member, but both accessors go through MyBase, so a reference
        ''' typed as this class and one typed as the base class see the same stored value.
        ''' </summary>
        Public Shadows Property AllowModify As AllowModify
            Get
                Return MyBase.AllowModify
            End Get
            Set(value As AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property

        <PreventCustomExport>
        Public Property LogHistory As NullableBool

    End Class


    ''' <summary>
    ''' Minimal group entry whose SchedulerGroup key has the same type and limit as
    ''' SchedulerHeaderDTO.SchedulerGroup, with its short description.
    ''' </summary>
    Public Class SchedulerGroupDTO

        <MaxRangeDecimal(12)>
        Public Property SchedulerGroup As Decimal?

        <MaxLength(20)>
        Public Property ShortDescription As String

    End Class


    ''' <summary>
    ''' Header of one scheduled event; it implements the same lifecycle and ID interfaces as
    ''' SchedulerHeaderDTO.
    ''' </summary>
    Public Class SchedulerEventHeaderDTO

        Inherits HasComputedAllowModify
        Implements IDTOWithLifecycle

        Implements IHasId

        Public Property ID As Decimal? Implements IHasId.ID
        Public Property Title As String
        ''' <summary>
        ''' StartDate and EndDate are not nullable, so an unset value holds the DateTimeOffset
        ''' default rather than Nothing.
        ''' </summary>
        Public Property StartDate As DateTimeOffset
        Public Property EndDate As DateTimeOffset
        Public Property CreatedBy As Decimal?
        Public Property EventTemplate As Decimal
        Public Property EventTemplateVersion As Decimal
        ''' <summary>
        ''' All-day state is held as a String, not a Boolean.
        ''' </summary>
        Public Property IsAllDay As String
        Public Property ScheduleID As Decimal

        <MaxRangeDecimal(12, 0)>
        Public Property LifeCycle As Decimal?

        <MaxRangeDecimal(12, 4)>
        Public Property LifecycleVersion As Decimal? Implements IDTOWithLifecycle.LifecycleVersion


        Public Property LogHistory As NullableBool


        Public Property ObjectType As ObjectType
            Get
                Return ObjectType.SchedulerEventHeader
            End Get
            Set(value As ObjectType)
            End Set
        End Property

        ''' <summary>
        ''' These four members are public fields, not properties, so code that reflects over
        ''' properties only does not see them.
        ''' </summary>
        Public RecurrenceRule As String
        Public RecurrenceException As String
        Public RecurrenceId As Decimal?
        Public Color As String

        Public Property InfoFields As List(Of InfoFieldForSchedulerEventsDTO)

        Public Shadows Property AllowModify As AllowModify
            Get
                Return MyBase.AllowModify
            End Get
            Set(value As AllowModify)
                MyBase.AllowModify = value
            End Set
        End Property

        Public Property Active As NullableBool
        Public Property Status As Decimal? Implements IDTOWithLifecycle.Status
        Public Property StatusDescription As String

    End Class


    ''' <summary>
    ''' Full event. Attributes implements IHasAttributes.Attributes although only
    ''' IHasInfocardsAndAttributes is declared, which compiles only if that interface inherits
    ''' IHasAttributes.
    ''' </summary>
    Public Class SchedulerEventFullDTO
        Inherits SchedulerEventHeaderDTO
        Implements IHasInfocardsAndAttributes


        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocardsAndAttributes.InfoCards

        Public Property TestPlan As IEnumerable(Of SchedulerEventTestPlanDTO)

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

    End Class


    ''' <summary>
    ''' One node of an event's test plan, linked to its event by EventId and to another node by
    ''' ParentId. The node points at a referenced object through type, ID, version, optional node
    ''' and context, and up to five context keys.
    ''' </summary>
    Public Class SchedulerEventTestPlanDTO
        Inherits BaseDTO

        Public Property ID As Decimal
        ''' <summary>
        ''' Unlike ID and EventId, ParentId is nullable, so a node can exist without a parent value.
        ''' </summary>
        Public Property ParentId As Decimal?
        Public Property EventId As Decimal

        Public Property ShortDescription As String

        Public Property Description As String

        Public Property ObjectType As ObjectType

        Public Property ObjectId As Decimal

        Public Property ObjectVersion As Decimal

        Public Property ObjectNode As Decimal?

        Public Property ObjectContext As Decimal?

        Public Property ObjectContextKey1 As String

        Public Property ObjectContextKey2 As String

        Public Property ObjectContextKey3 As String

        Public Property ObjectContextKey4 As String

        Public Property ObjectContextKey5 As String


        Public Property HasChildren As Boolean

        Public Property IsDefintion As Boolean

        Public Property AssignmentState As ThreeState

        Public Property Loaded As Boolean

    End Class


    ''' <summary>
    ''' Full scheduler template that adds attributes, access rights, translations with their
    ''' localizable properties, a formulation layout and event templates to the header.
    ''' </summary>
    Public Class SchedulerTemplateFullDTO
        Inherits SchedulerTemplateHeaderDTO
        Implements IConfigurationalDTOWithTranslations
        Implements IHasAttributes
        Implements IEnumeratorEvaluator

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes


        Public Property AccessRights As List(Of AccessRightDTO)

        Public Property Translations As List(Of TranslationDTO) Implements IConfigurationalDTOWithTranslations.Translations

        Public Property LocalizableProperties As List(Of CustomKeyValuePair(Of String, String)) Implements IConfigurationalDTOWithTranslations.LocalizableProperties

        Public Property AssignedFormulationLayout As AssignedFormulationTypeLayouts

        Public Property EventTemplates As IEnumerable(Of SchedulerTemplateEventTemplateFullDTO)

        ''' <summary>
        ''' Replaces Attributes with a List built from it, so a deferred sequence such as a LINQ
        ''' query runs once here and later enumerations reuse the stored items. If Attributes is
        ''' Nothing it stays Nothing, and no other collection property is touched.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Me.Attributes IsNot Nothing Then
                Me.Attributes = Me.Attributes.ToList()
            End If
        End Sub

    End Class

End Namespace
