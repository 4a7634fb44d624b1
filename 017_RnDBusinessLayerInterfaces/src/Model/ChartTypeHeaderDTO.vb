' Carries one chart type's header record between layers: versioning identity, lifecycle status,
' titles and axis labels, datapoint settings, custom-function and SQC-rule strings, and display
' text. The length and range attributes set limits that are checked when the object is validated.
' The only logic is the comment flag, the fixed object type, and the identifier and display
' strings built from ShortDescription and Sequence.
Namespace Model

    Public Class ChartTypeHeaderDTO
        Inherits Model.HasComputedAllowModify
        Implements Model.Interfaces.IDTOWithLifecycle
        Implements Model.Interfaces.ISupportsVersioning
        Implements RnD.Common.Interfaces.IHasId
        Implements RnD.Common.Interfaces.IAssignableToWorkspaceDTO

        ''' <summary>
        ''' One value backs both the versioning ObjectId and IHasId.ID, so setting it through either
        ''' interface changes the other. Overloads hides any same-signature inherited member, and
        ''' base-typed code reaches that member instead.
        ''' </summary>
        Public Overloads Property ID As Decimal? Implements Interfaces.ISupportsVersioning.ObjectId, RnD.Common.Interfaces.IHasId.ID

        ''' <summary>
        ''' Required makes validation fail while this is Nothing, even though the type allows it.
        ''' </summary>
        <ComponentModel.DataAnnotations.Required()>
        <BusinessLayer.Interfaces.Validation.Attributes.MaxRangeDecimal(12, 4)> Public Property ObjectVersion As Decimal? Implements Interfaces.ISupportsVersioning.ObjectVersion
        Public Property IsCurrent As RnD.Common.Enums.NullableBool
        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?

        <ComponentModel.DataAnnotations.MaxLength(80)>
        Public Property Description As String

        Public Property IsTemplate As Global.RnD.Common.Enums.NullableBool

        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ChartTitle As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property XAxisTitle As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property YAxisTitle As String

        <ComponentModel.DataAnnotations.MaxLength(80)>
        Public Property YAxisUnit As String

        <ComponentModel.DataAnnotations.MaxLength(60)>
        Public Property XLabel As String

        Public Property SortByX As Global.RnD.Common.Enums.NullableBool

        <Validation.Attributes.MaxRangeDecimal(4, 0)> Public Property DatapointCount As Decimal?
        <ComponentModel.DataAnnotations.MaxLength(20)> Public Property DatapointUnit As String
        <Validation.Attributes.MaxRangeDecimal(3, 0)> Public Property XrMeasurements As Decimal?
        <Validation.Attributes.MaxRangeDecimal(2, 0)> Public Property XrMaxCharts As Decimal?

        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property AssignmentCustomFunction As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidationCustomFunction As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property VisualizationCustomFunction As String

        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule1 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule2 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule3 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule4 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule5 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule6 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ValidSqcRule7 As String

        <Validation.Attributes.MaxRangeDecimal(12, 0)> Public Property ChartLifeCycleID As Decimal?
        <Validation.Attributes.MaxRangeDecimal(12, 4)> Public Property ChartLifeCycleVersion As Decimal?
        Public Property ChartCodeMask As String
        Public Property InheritAttribute As Global.RnD.Common.Enums.ThreeState

        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property LastComment As String
        ''' <summary>
        ''' True for any non-empty LastComment, whitespace included; Nothing and "" both give False.
        ''' It is computed on each read, so it cannot drift from LastComment.
        ''' </summary>
        Public ReadOnly Property HasComments As Boolean
            Get
                Return Not String.IsNullOrEmpty(LastComment)
            End Get
        End Property

        <ComponentModel.DataAnnotations.MaxLength(2)>
        Public Property ChartTypeClass As String

        Public Property LogHistory As Global.RnD.Common.Enums.NullableBool

        <Validation.Attributes.MaxRangeDecimal(12, 4)> Public Property LifecycleVersion As Decimal? Implements Interfaces.IDTOWithLifecycle.LifecycleVersion

        <ComponentModel.DataAnnotations.MaxLength(40)>
        Public Overloads Property LifeCycleDescription As String

        ''' <summary>
        ''' Unlike most numeric fields here, this is a plain Decimal, so it defaults to 0 and cannot
        ''' be unset; ChartTypeContext behaves the same way.
        ''' </summary>
        <Validation.Attributes.MaxRangeDecimal(5)> Public Property Sequence As Decimal

        <ComponentModel.DataAnnotations.MaxLength(20)>
        Public Property ShortDescription As String

        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property StatusStyle1 As String
        <ComponentModel.DataAnnotations.MaxLength(255)>
        Public Property ModifyReason As String
        <Validation.Attributes.MaxRangeDecimal(12)> Public Property ChartTypeContext As Decimal
        <ComponentModel.DataAnnotations.MaxLength(40)>
        Public Property ChartTypeContextDescription As String

        ''' <summary>
        ''' Always CHARTTYPE, with no setter, so versioning code learns the object kind without a
        ''' stored field.
        ''' </summary>
        Public ReadOnly Property ObjectType As Global.RnD.Common.Enums.ObjectType Implements Interfaces.ISupportsVersioning.ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.CHARTTYPE
            End Get
        End Property

        ''' <summary>
        ''' A plain Decimal, 0 until assigned, and the workspace-assignment key, kept apart from ID.
        ''' </summary>
        Public Property UNIQUE_ID As Decimal Implements RnD.Common.Interfaces.IAssignableToWorkspaceDTO.UNIQUE_ID
        ''' <summary>
        ''' For "AB" and 3 this returns "CY: AB Sequence: 3."; a Nothing ShortDescription
        ''' interpolates as empty, giving "CY:  Sequence: 3."
        ''' </summary>
        Public Overrides Function GetIdentifier() As String
            Return $"CY: {Me.ShortDescription} Sequence: {Sequence}."
        End Function

        ''' <summary>
        ''' Returns ShortDescription as is, so the result is Nothing while it is unset.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ShortDescription
        End Function


        ''' <summary>
        ''' LifeCycle, Active and AllowModify are Overloads, so they hide any same-signature member
        ''' inherited from HasComputedAllowModify.
        ''' </summary>
        <Validation.Attributes.MaxRangeDecimal(12, 0)> Public Overloads Property LifeCycle As Decimal?
        Public Property StatusDescription As String
        Public Property Status As Decimal? Implements Interfaces.IDTOWithLifecycle.Status
        Public Overloads Property Active As Global.RnD.Common.Enums.NullableBool
        Public Overloads Property AllowModify As Global.RnD.Common.Enums.AllowModify
    End Class

End Namespace
