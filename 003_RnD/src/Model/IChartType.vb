' Describes the read-only definition of a chart type. It is a versioned record with an ID,
' Version, IsCurrent flag and effective date window, and it joins the life-cycle and attribute
' contracts it inherits. It carries display texts for the chart and its axes, data-point count and
' unit, and names of assignment, validation and visualization custom functions. It also holds
' seven SQC rule settings and references to a chart life cycle and a chart code mask, each given
' as an ID plus a version. No member has a setter.
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IChartType
        Inherits IStandardCustomizationObject
        Inherits ICustomizationObjectWithLifeCycle
        Inherits Model.BaseTypes.IHasAttributes

        ''' <summary>
        ''' ID and Version are nullable, so code that uses them as a key must handle Nothing first.
        ''' </summary>
        ReadOnly Property ID() As Nullable(Of Decimal)
        ReadOnly Property Version() As Nullable(Of Decimal)
        ReadOnly Property IsCurrent() As Common.Enums.NullableBool
        ''' <summary>
        ''' Either end of the validity window may be empty.
        ''' </summary>
        ReadOnly Property EffectiveFrom() As Nullable(Of DateTimeOffset)
        ReadOnly Property EffectiveTill() As Nullable(Of DateTimeOffset)

        ReadOnly Property Description() As String
        ReadOnly Property Description2() As String
        ReadOnly Property IsTemplate() As Common.Enums.NullableBool
        ReadOnly Property ChartTitle() As String
        ReadOnly Property XAxisTitle() As String
        ReadOnly Property YAxisTitle() As String
        ReadOnly Property YAxisUnit() As String
        ReadOnly Property XLabel() As String
        ReadOnly Property SortByX() As Common.Enums.NullableBool
        ReadOnly Property DatapointCount() As Nullable(Of Decimal)
        ReadOnly Property DatapointUnit() As String
        ReadOnly Property XrMeasurements() As Nullable(Of Decimal)
        ReadOnly Property XrMaxCharts() As Nullable(Of Decimal)
        ''' <summary>
        ''' Custom functions are referenced only as strings, so whatever runs them has to resolve
        ''' the name itself.
        ''' </summary>
        ReadOnly Property AssignmentCustomFunction() As String
        ReadOnly Property ValidationCustomFunction() As String
        ReadOnly Property VisualizationCustomFunction() As String
        ''' <summary>
        ''' Seven rule strings, numbered in step with Rule1Violated to Rule7Violated on
        ''' IChartDataPoint.
        ''' </summary>
        ReadOnly Property ValidSqcRule1() As String
        ReadOnly Property ValidSqcRule2() As String
        ReadOnly Property ValidSqcRule3() As String
        ReadOnly Property ValidSqcRule4() As String
        ReadOnly Property ValidSqcRule5() As String
        ReadOnly Property ValidSqcRule6() As String
        ReadOnly Property ValidSqcRule7() As String
        ''' <summary>
        ''' Linked definitions are each referenced by a separate ID and version, both nullable, and
        ''' the two must be read together to name one definition.
        ''' </summary>
        ReadOnly Property ChartLifeCycleID() As Nullable(Of Decimal)
        ReadOnly Property ChartLifeCycleVersion() As Nullable(Of Decimal)
        ReadOnly Property ChartCodeMask() As Nullable(Of Decimal)
        ReadOnly Property ChartCodeMaskVersion() As Nullable(Of Decimal)
        ''' <summary>
        ''' InheritAttribute uses ThreeState, while the other flags on this type use NullableBool.
        ''' </summary>
        ReadOnly Property InheritAttribute() As Common.Enums.ThreeState
        ReadOnly Property LastComment() As String
        ReadOnly Property ChartTypeClass() As String
        ReadOnly Property LogHistory() As Common.Enums.NullableBool
        ReadOnly Property LifeCycleDescription() As String
        ''' <summary>
        ''' Sequence and ChartTypeContext are plain Decimals, unlike the nullable ID and Version.
        ''' </summary>
        ReadOnly Property Sequence() As Decimal
        ReadOnly Property ShortDescription() As String
        ReadOnly Property StatusStyle1() As String
        ReadOnly Property ModifyReason() As String
        ReadOnly Property ChartTypeContext() As Decimal
        ReadOnly Property ChartTypeContextDescription() As String

    End Interface


End Namespace
