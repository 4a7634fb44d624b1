Imports System.Web.Http.OData
Imports RnD.Common
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces

Namespace Model
''' <summary>
''' The interface for the chart
''' </summary>
Public Interface IChart : Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IHasAttributes

    ''' <summary>
    ''' Chart unique ID
    ''' </summary>
    ReadOnly Property ID As Decimal?
    ''' <summary>
    ''' The chart's short description
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ShortDescription As String

    ''' <summary>
    ''' The chart's type
    ''' </summary>
    ReadOnly Property ChartType As Decimal?
    ''' <summary>
    ''' The version of the chart's type
    ''' </summary>
    ReadOnly Property ChartTypeVersion As Decimal?

    ''' <summary>
    ''' The chart's context
    ''' </summary>
    ReadOnly Property Context As Decimal

    ''' <summary>
    ''' The chart's context key 1
    ''' This key is mapped to this assay aftp argument:  ContextKey1 - AFTP argument 34
    ''' </summary>
    ReadOnly Property ContextKey1 As String
    ''' <summary>
    ''' The chart's context key 2
    ''' This key is mapped to this assay aftp argument:  ContextKey2 - AFTP argument 35
    ''' </summary>
    ReadOnly Property ContextKey2 As String
    ''' <summary>
    ''' The chart's context. key 3
    ''' This key is mapped to this assay aftp argument: ContextKey3 - AFTP argument 36
    ''' </summary>
    ReadOnly Property ContextKey3 As String
    ''' <summary>
    ''' The chart's context. key 4
    ''' This key is mapped to this assay aftp argument:  ContextKey4 - AFTP argument 37
    ''' </summary>
    ReadOnly Property ContextKey4 As String
    ''' <summary>
    ''' The chart's context key 5
    ''' This key is mapped to this assay aftp argument:  ContextKey5 - AFTP argument 38
    ''' </summary>
    ReadOnly Property ContextKey5 As String

    ''' <summary>
    ''' ID of the Chart parent will have just ids not descriptions
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ObjectType As Enums.ObjectType

    ''' <summary>
    ''' short Description of the Chart parent
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ObjectShortDescription As String

    ''' <summary>
    ''' The chart's description
    ''' </summary>
    ReadOnly Property Description As String

    ''' <summary>
    ''' Chart Title
    ''' </summary>
    ReadOnly Property ChartTitle As String

    ''' <summary>
    ''' X Axis Title
    ''' </summary>
    ReadOnly Property XAxisTitle As String

    ''' <summary>
    ''' Y Axis Title
    ''' </summary>
    ReadOnly Property YAxisTitle As String

    ''' <summary>
    ''' Y Axis Unit
    ''' </summary>
    ReadOnly Property YAxisUnit As String

    ''' <summary>
    ''' Sort chart by X
    ''' </summary>
    ReadOnly Property SortByX As Enums.NullableBool

    ''' <summary>
    ''' Creation Date
    ''' </summary>
    ReadOnly Property CreationDate As DateTimeOffset?


    ''' <summary>
    ''' the current number of datapoints
    ''' </summary>
    ReadOnly Property DatapointCount As Decimal?

    ''' <summary>
    ''' Datapoint unit
    ''' </summary>
    ReadOnly Property DatapointUnit As String

    ''' <summary>
    ''' the current number of XR measurements
    ''' </summary>
    ReadOnly Property XrMeasurements As Decimal?


    ''' <summary>
    ''' the max number of charts if the chart is re-generated
    ''' </summary>
    ReadOnly Property XrMaxCharts As Decimal?

    ''' <summary>
    ''' SQC average
    ''' </summary>
    ReadOnly Property SqcAverage As Double?

    ''' <summary>
    ''' SQC Standard deviation
    ''' </summary>
    ReadOnly Property SqcStandardDeviation As Double?


    ''' <summary>
    ''' SQC average range
    ''' </summary>
    ReadOnly Property SqcAverageRange As Double?

    ''' <summary>
    ''' SQC Standard deviation Range
    ''' </summary>
    ReadOnly Property SqcStandardDeviationRange As Double?


    ''' <summary>
    '''  Start date for collecting datapoint values from a test
    ''' </summary>
    ReadOnly Property ExecutionStartDate As DateTimeOffset?


    ''' <summary>
    '''  End date for collecting datapoint values from a test
    ''' </summary>
    ReadOnly Property ExecutionEndDate As DateTimeOffset?


    ''' <summary>
    ''' Assignment Custom Function
    ''' </summary>
    ReadOnly Property AssignmentCustomFunction As String


    ''' <summary>
    ''' Validation Custom Function
    ''' </summary>
    ReadOnly Property ValidationCustomFunction As String


    ''' <summary>
    ''' Visualization Custom Function
    ''' </summary>
    ReadOnly Property VisualizationCustomFunction As String

    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule1 As String

    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule2 As String

    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule3 As String

    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule4 As String


    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule5 As String

    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule6 As String

    ''' <summary>
    '''  If chart Qc type
    '''   a rule a dd comma the delimiter
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValidSqcRule7 As String


    ''' <summary>
    '''  The sequence of the XR serie
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property XrSerieSequence As Decimal

    ''' <summary>
    '''  Indicates the comment on the chart
    ''' </summary>
    ReadOnly Property LastComment As String

    ''' <summary>
    '''  Indicates the class of the chart to separate different usage,
    '''  for instance between dynamic and static charts
    ''' </summary>
    ReadOnly Property ChartClass As String

    ''' <summary>
    '''  Indicates whether to log history for this chart.
    ''' </summary>
    ReadOnly Property LogHistory As Enums.NullableBool


    ''' <summary>
    ''' Indicates the life cyle of the chart.
    ''' </summary>
    ReadOnly Property LifeCycleDescription As String


    ''' <summary>
    ''' Used to validate if any value has been entered by the user.
    ''' </summary>
    ReadOnly Property ModifyReason As String

    ''' <summary>
    '''  SQC minimum specification
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property SqcMin As Double?

    ''' <summary>
    '''  SQC maximum specification
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property SqcMax As Double?
End Interface
End Namespace
