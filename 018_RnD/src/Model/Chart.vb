' Exposes a stored chart definition, held as a ChartFullDTO, through the read-only IChart
' interface, with each property reading straight from InternalDTO at the moment it is called and
' nothing cached in this class. The public constructor gives the DTO and API to the
' CustomizationObject base and then assigns the DTO to InternalDTO itself, so every getter reads
' the object passed in. Writing goes back through the API: CommitChanges hands the whole Chart to
' SaveChart. The Friend parameterless constructor assigns nothing, so InternalDTO must be set some
' other way before any getter is used on such an instance.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
''' <summary>
''' The base is closed over the DTO type and EF.RndvCh. Getters read InternalDTO members directly
''' without a cast, except AllowModify, which casts to a separate type.
''' </summary>
Public Class Chart
    Inherits CustomizationObject(Of ChartFullDTO, EF.RndvCh)
    Implements IChart

    ''' <summary>
    ''' Only code in the same assembly can create a Chart this way, and no DTO or API is supplied
    ''' here.
    ''' </summary>
    Friend Sub New()

    End Sub

    Public Sub New(ByVal aChartFullDTO As ChartFullDTO, ByVal aApi As IAPI)
        MyBase.New(aChartFullDTO, aApi)

        ' Assigned after MyBase.New has run, so whatever the base constructor does, the getters
        ' below read the DTO argument given to this constructor.
        InternalDTO = aChartFullDTO

    End Sub

    ''' <summary>
    ''' Nullable values like this one are forwarded as they are, so Nothing in the DTO reaches the
    ''' caller as Nothing.
    ''' </summary>
    Public ReadOnly Property ID As Decimal? Implements IChart.ID
        Get
            Return InternalDTO.ID
        End Get
    End Property

    Public ReadOnly Property LifeCycle As Decimal? Implements IChart.LifeCycle
        Get
            Return InternalDTO.LifeCycle
        End Get
    End Property

    Public ReadOnly Property LifeCycleVersion As Decimal? Implements IChart.LifeCycleVersion
        Get
            Return InternalDTO.LifeCycleVersion
        End Get
    End Property

    Public ReadOnly Property ShortDescription As String Implements IChart.ShortDescription
        Get
            Return InternalDTO.ShortDescription
        End Get
    End Property

    ''' <summary>
    ''' The interface name differs from the DTO member: ChartType returns ChartTypeId.
    ''' </summary>
    Public ReadOnly Property ChartType As Decimal? Implements IChart.ChartType
        Get
            Return InternalDTO.ChartTypeId
        End Get
    End Property

    Public ReadOnly Property ChartTypeVersion As Decimal? Implements IChart.ChartTypeVersion
        Get
            Return InternalDTO.ChartTypeVersion
        End Get
    End Property

    ''' <summary>
    ''' Context is a plain Decimal, unlike the nullable identifiers above, so it always yields a
    ''' number.
    ''' </summary>
    Public ReadOnly Property Context As Decimal Implements IChart.Context
        Get
            Return InternalDTO.Context
        End Get
    End Property

    ''' <summary>
    ''' ContextKey1 to ContextKey5 are five independent string keys passed through unchanged, so
    ''' Nothing or empty text is returned exactly as stored.
    ''' </summary>
    Public ReadOnly Property ContextKey1 As String Implements IChart.ContextKey1
        Get
            Return InternalDTO.ContextKey1
        End Get
    End Property

    Public ReadOnly Property ContextKey2 As String Implements IChart.ContextKey2
        Get
            Return InternalDTO.ContextKey2
        End Get
    End Property

    Public ReadOnly Property ContextKey3 As String Implements IChart.ContextKey3
        Get
            Return InternalDTO.ContextKey3
        End Get
    End Property

    Public ReadOnly Property ContextKey4 As String Implements IChart.ContextKey4
        Get
            Return InternalDTO.ContextKey4
        End Get
    End Property

    Public ReadOnly Property ContextKey5 As String Implements IChart.ContextKey5
        Get
            Return InternalDTO.ContextKey5
        End Get
    End Property

    ''' <summary>
    ''' The enum value comes from the DTO without conversion or range check.
    ''' </summary>
    Public ReadOnly Property ObjectType As Common.Enums.ObjectType Implements IChart.ObjectType

        Get
            Return InternalDTO.ObjectType
        End Get
    End Property

    Public ReadOnly Property ObjectShortDescription As String Implements IChart.ObjectShortDescription
        Get
            Return InternalDTO.ObjectShortDescription
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IChart.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

    Public ReadOnly Property ChartTitle As String Implements IChart.ChartTitle
        Get
            Return InternalDTO.ChartTitle
        End Get
    End Property

    Public ReadOnly Property XAxisTitle As String Implements IChart.XAxisTitle
        Get
            Return InternalDTO.XAxisTitle
        End Get
    End Property

    Public ReadOnly Property YAxisTitle As String Implements IChart.YAxisTitle
        Get
            Return InternalDTO.YAxisTitle
        End Get
    End Property

    Public ReadOnly Property YAxisUnit As String Implements IChart.YAxisUnit
        Get
            Return InternalDTO.YAxisUnit
        End Get
    End Property

    ''' <summary>
    ''' NullableBool keeps whatever state the DTO holds, so callers must handle every member of that
    ''' enum and not just true and false.
    ''' </summary>
    Public ReadOnly Property SortByX As Common.Enums.NullableBool Implements IChart.SortByX
        Get
            Return InternalDTO.SortByX
        End Get
    End Property

    Public ReadOnly Property CreationDate As DateTimeOffset? Implements IChart.CreationDate
        Get
            Return InternalDTO.CreationDate
        End Get
    End Property

    ''' <summary>
    ''' The square brackets only escape the identifier and do not change which member is bound.
    ''' </summary>
    Public ReadOnly Property DatapointCount As Decimal? Implements IChart.[DatapointCount]
        Get
            Return InternalDTO.[DatapointCount]
        End Get
    End Property

    Public ReadOnly Property DatapointUnit As String Implements IChart.[DatapointUnit]
        Get
            Return InternalDTO.[DatapointUnit]
        End Get
    End Property

    Public ReadOnly Property XrMeasurements As Decimal? Implements IChart.XrMeasurements
        Get
            Return InternalDTO.XrMeasurements
        End Get
    End Property

    Public ReadOnly Property XrMaxCharts As Decimal? Implements IChart.XrMaxCharts
        Get
            Return InternalDTO.XrMaxCharts
        End Get
    End Property

    ''' <summary>
    ''' The Sqc statistics are read as stored and not computed here, so the average and the range
    ''' values below may be Nothing.
    ''' </summary>
    Public ReadOnly Property SqcAverage As Double? Implements IChart.SqcAverage
        Get
            Return InternalDTO.SqcAverage
        End Get
    End Property

    Public ReadOnly Property SqcStandardDeviation As Double? Implements IChart.SqcStandardDeviation
        Get
            Return InternalDTO.SqcStandardDeviation
        End Get
    End Property

    Public ReadOnly Property SqcAverageRange As Double? Implements IChart.SqcAverageRange
        Get
            Return InternalDTO.SqcAverageRange
        End Get
    End Property

    Public ReadOnly Property SqcStandardDeviationRange As Double? Implements IChart.SqcStandardDeviationRange
        Get
            Return InternalDTO.SqcStandardDeviationRange
        End Get
    End Property

    ''' <summary>
    ''' Execution start and end are returned independently, and nothing here checks that the start
    ''' comes before the end.
    ''' </summary>
    Public ReadOnly Property ExecutionStartDate As DateTimeOffset? Implements IChart.ExecutionStartDate
        Get
            Return InternalDTO.ExecutionStartDate
        End Get
    End Property

    Public ReadOnly Property ExecutionEndDate As DateTimeOffset? Implements IChart.ExecutionEndDate
        Get
            Return InternalDTO.ExecutionEndDate
        End Get
    End Property

    ''' <summary>
    ''' The custom function names are plain strings, and nothing in this class resolves or validates
    ''' them.
    ''' </summary>
    Public ReadOnly Property AssignmentCustomFunction As String Implements IChart.AssignmentCustomFunction
        Get
            Return InternalDTO.AssignmentCustomFunction
        End Get
    End Property

    Public ReadOnly Property ValidationCustomFunction As String Implements IChart.ValidationCustomFunction
        Get
            Return InternalDTO.ValidationCustomFunction
        End Get
    End Property

    Public ReadOnly Property VisualizationCustomFunction As String Implements IChart.VisualizationCustomFunction
        Get
            Return InternalDTO.VisualizationCustomFunction
        End Get
    End Property

    ''' <summary>
    ''' ValidSqcRule1 to ValidSqcRule7 are seven separate string members, each forwarded unchanged.
    ''' </summary>
    Public ReadOnly Property ValidSqcRule1 As String Implements IChart.ValidSqcRule1
        Get
            Return InternalDTO.ValidSqcRule1
        End Get
    End Property

    Public ReadOnly Property ValidSqcRule2 As String Implements IChart.ValidSqcRule2
        Get
            Return InternalDTO.ValidSqcRule2
        End Get
    End Property

    Public ReadOnly Property ValidSqcRule3 As String Implements IChart.ValidSqcRule3
        Get
            Return InternalDTO.ValidSqcRule3
        End Get
    End Property

    Public ReadOnly Property ValidSqcRule4 As String Implements IChart.ValidSqcRule4
        Get
            Return InternalDTO.ValidSqcRule4
        End Get
    End Property

    Public ReadOnly Property ValidSqcRule5 As String Implements IChart.ValidSqcRule5
        Get
            Return InternalDTO.ValidSqcRule5
        End Get
    End Property

    Public ReadOnly Property ValidSqcRule6 As String Implements IChart.ValidSqcRule6
        Get
            Return InternalDTO.ValidSqcRule6
        End Get
    End Property

    Public ReadOnly Property ValidSqcRule7 As String Implements IChart.ValidSqcRule7
        Get
            Return InternalDTO.ValidSqcRule7
        End Get
    End Property

    ''' <summary>
    ''' Non-nullable like Context, so the DTO's value is always returned as a number.
    ''' </summary>
    Public ReadOnly Property XrSerieSequence As Decimal Implements IChart.XrSerieSequence
        Get
            Return InternalDTO.XrSerieSequence
        End Get
    End Property

    Public ReadOnly Property LastComment As String Implements IChart.LastComment
        Get
            Return InternalDTO.LastComment
        End Get
    End Property

    Public ReadOnly Property ChartClass As String Implements IChart.ChartClass
        Get
            Return InternalDTO.ChartClass
        End Get
    End Property

    ''' <summary>
    ''' LogHistory uses the same NullableBool enum as SortByX, with the same handling.
    ''' </summary>
    Public ReadOnly Property LogHistory As Common.Enums.NullableBool Implements IChart.LogHistory
        Get
            Return InternalDTO.LogHistory
        End Get
    End Property

    Public ReadOnly Property LifeCycleDescription As String Implements IChart.LifeCycleDescription
        Get
            Return InternalDTO.LifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property ModifyReason As String Implements IChart.ModifyReason
        Get
            Return InternalDTO.ModifyReason
        End Get
    End Property

    Public ReadOnly Property AllowModify As Common.Enums.AllowModify Implements IChart.AllowModify
        Get
            ' DirectCast requires InternalDTO to really be a HasComputedAllowModify at run time,
            ' otherwise it throws InvalidCastException. If InternalDTO is Nothing, the cast yields
            ' Nothing and reading AllowModify throws NullReferenceException.
            Return DirectCast(InternalDTO, HasComputedAllowModify).AllowModify
        End Get
    End Property

    ''' <summary>
    ''' The interface name IsActive maps to the DTO member Active.
    ''' </summary>
    Public ReadOnly Property IsActive As Common.Enums.NullableBool Implements IChart.IsActive
        Get
            Return InternalDTO.Active
        End Get
    End Property

    ''' <summary>
    ''' Passes this Chart rather than InternalDTO to SaveChart. No exception is caught, so any
    ''' failure in saving propagates to whoever calls CommitChanges.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveChart(Me)
    End Sub

    ''' <summary>
    ''' Declared after CommitChanges but it is the same kind of direct passthrough as the properties
    ''' above.
    ''' </summary>
    Public ReadOnly Property Status As Decimal? Implements IChart.Status
        Get
            Return InternalDTO.Status
        End Get
    End Property

    ''' <summary>
    ''' SqcMin and SqcMax are read independently, and no check is made that the minimum does not
    ''' exceed the maximum.
    ''' </summary>
    Public ReadOnly Property SqcMin As Double? Implements IChart.SqcMin
        Get
            Return InternalDTO.SqcMin
        End Get
    End Property

    Public ReadOnly Property SqcMax As Double? Implements IChart.SqcMax
        Get
            Return InternalDTO.SqcMax
        End Get
    End Property
End Class
End Namespace
