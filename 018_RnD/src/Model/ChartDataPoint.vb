' Exposes one chart data point, held in a ChartDataPointDTO, to customisation code through
' IChartDataPoint. Each property is a read-only getter on InternalDTO from the CustomizationObject
' base, which is typed on both the DTO and RndvChDpPa. No value is converted, validated or
' defaulted on the way out, so Nothing and empty strings reach the caller exactly as the DTO holds
' them. CommitChanges has an empty body, so nothing read here is written back.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF

Namespace Model
Public Class ChartDataPoint
    Inherits CustomizationObject(Of ChartDataPointDTO, RndvChDpPa)
    Implements IChartDataPoint

    ''' <summary>
    ''' Being Friend, only code in this assembly can create a point without a DTO; all setup is left
    ''' to the base constructor.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The DTO and API handle go unchanged to the base constructor, and every getter below then
    ''' reads from that DTO.
    ''' </summary>
    Public Sub New(aDTO As ChartDataPointDTO, aApi As IAPI)
        MyBase.New(aDTO, aApi)
    End Sub

    ''' <summary>
    ''' No body: with only read-only properties there are no pending edits to save for this type.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
    End Sub

    ''' <summary>
    ''' Sample and Chart are plain Decimal, never Nothing, unlike most of the measured values below.
    ''' </summary>
    Public ReadOnly Property Sample As Decimal Implements IChartDataPoint.Sample
        Get
            Return InternalDTO.Sample
        End Get
    End Property

    Public ReadOnly Property Chart As Decimal Implements IChartDataPoint.Chart
        Get
            Return InternalDTO.Chart
        End Get
    End Property

    ''' <summary>
    ''' Both sequence numbers are likewise non-nullable Decimal.
    ''' </summary>
    Public ReadOnly Property DatapointSequence As Decimal Implements IChartDataPoint.DatapointSequence
        Get
            Return InternalDTO.DatapointSequence
        End Get
    End Property

    Public ReadOnly Property MeasurementSequence As Decimal Implements IChartDataPoint.MeasurementSequence
        Get
            Return InternalDTO.MeasurementSequence
        End Get
    End Property

    ''' <summary>
    ''' The X value has three typed slots, Decimal?, String and DateTimeOffset?; the getters do not
    ''' choose between them, so a caller has to check which slot is filled for a given point.
    ''' </summary>
    Public ReadOnly Property XValueF As Decimal? Implements IChartDataPoint.XValueF
        Get
            Return InternalDTO.XValueF
        End Get
    End Property

    Public ReadOnly Property XValueS As String Implements IChartDataPoint.XValueS
        Get
            Return InternalDTO.XValueS
        End Get
    End Property

    Public ReadOnly Property XValueD As DateTimeOffset? Implements IChartDataPoint.XValueD
        Get
            Return InternalDTO.XValueD
        End Get
    End Property

    ''' <summary>
    ''' DataPointValueF is Double? whereas XValueF is Decimal?, so the two axes differ in precision
    ''' and rounding behaviour.
    ''' </summary>
    Public ReadOnly Property DataPointValueF As Double? Implements IChartDataPoint.DataPointValueF
        Get
            Return InternalDTO.DataPointValueF
        End Get
    End Property

    Public ReadOnly Property DataPointValueS As String Implements IChartDataPoint.DataPointValueS
        Get
            Return InternalDTO.DataPointValueS
        End Get
    End Property

    ''' <summary>
    ''' Label, marker and colour come back as raw strings; any format they follow is not checked
    ''' here.
    ''' </summary>
    Public ReadOnly Property DataPointLabel As String Implements IChartDataPoint.DataPointLabel
        Get
            Return InternalDTO.DataPointLabel
        End Get
    End Property

    Public ReadOnly Property DataPointMarker As String Implements IChartDataPoint.DataPointMarker
        Get
            Return InternalDTO.DataPointMarker
        End Get
    End Property

    Public ReadOnly Property DataPointColor As String Implements IChartDataPoint.DataPointColor
        Get
            Return InternalDTO.DataPointColor
        End Get
    End Property

    ''' <summary>
    ''' Z has number and string slots only, with no date slot as X has.
    ''' </summary>
    Public ReadOnly Property ZValueF As Double? Implements IChartDataPoint.ZValueF
        Get
            Return InternalDTO.ZValueF
        End Get
    End Property

    Public ReadOnly Property ZValueS As String Implements IChartDataPoint.ZValueS
        Get
            Return InternalDTO.ZValueS
        End Get
    End Property

    ''' <summary>
    ''' DataPointRange and the Sqc statistics are stored values, not computed from the other
    ''' properties here, so they stay whatever the DTO was filled with even if they disagree with
    ''' the raw values.
    ''' </summary>
    Public ReadOnly Property DataPointRange As Double? Implements IChartDataPoint.DataPointRange
        Get
            Return InternalDTO.DataPointRange
        End Get
    End Property

    Public ReadOnly Property SqcAverage As Double? Implements IChartDataPoint.SqcAverage
        Get
            Return InternalDTO.SqcAverage
        End Get
    End Property

    Public ReadOnly Property SqcAverageRange As Double? Implements IChartDataPoint.SqcAverageRange
        Get
            Return InternalDTO.SqcAverageRange
        End Get
    End Property

    Public ReadOnly Property SqcStandardDeviation As Double? Implements IChartDataPoint.SqcStandardDeviation
        Get
            Return InternalDTO.SqcStandardDeviation
        End Get
    End Property

    Public ReadOnly Property SqcStandardDeviationRange As Double? Implements IChartDataPoint.SqcStandardDeviationRange
        Get
            Return InternalDTO.SqcStandardDeviationRange
        End Get
    End Property

    ''' <summary>
    ''' Spec1 to Spec15 are fifteen separate nullable slots copied one-to-one from the DTO; a
    ''' missing limit shows as Nothing, not zero, so comparisons should test HasValue first.
    ''' </summary>
    Public ReadOnly Property Spec1 As Double? Implements IChartDataPoint.Spec1
        Get
            Return InternalDTO.Spec1
        End Get
    End Property

    Public ReadOnly Property Spec2 As Double? Implements IChartDataPoint.Spec2
        Get
            Return InternalDTO.Spec2
        End Get
    End Property

    Public ReadOnly Property Spec3 As Double? Implements IChartDataPoint.Spec3
        Get
            Return InternalDTO.Spec3
        End Get
    End Property

    Public ReadOnly Property Spec4 As Double? Implements IChartDataPoint.Spec4
        Get
            Return InternalDTO.Spec4
        End Get
    End Property

    Public ReadOnly Property Spec5 As Double? Implements IChartDataPoint.Spec5
        Get
            Return InternalDTO.Spec5
        End Get
    End Property

    Public ReadOnly Property Spec6 As Double? Implements IChartDataPoint.Spec6
        Get
            Return InternalDTO.Spec6
        End Get
    End Property

    Public ReadOnly Property Spec7 As Double? Implements IChartDataPoint.Spec7
        Get
            Return InternalDTO.Spec7
        End Get
    End Property

    Public ReadOnly Property Spec8 As Double? Implements IChartDataPoint.Spec8
        Get
            Return InternalDTO.Spec8
        End Get
    End Property

    Public ReadOnly Property Spec9 As Double? Implements IChartDataPoint.Spec9
        Get
            Return InternalDTO.Spec9
        End Get
    End Property

    Public ReadOnly Property Spec10 As Double? Implements IChartDataPoint.Spec10
        Get
            Return InternalDTO.Spec10
        End Get
    End Property

    Public ReadOnly Property Spec11 As Double? Implements IChartDataPoint.Spec11
        Get
            Return InternalDTO.Spec11
        End Get
    End Property

    Public ReadOnly Property Spec12 As Double? Implements IChartDataPoint.Spec12
        Get
            Return InternalDTO.Spec12
        End Get
    End Property

    Public ReadOnly Property Spec13 As Double? Implements IChartDataPoint.Spec13
        Get
            Return InternalDTO.Spec13
        End Get
    End Property

    Public ReadOnly Property Spec14 As Double? Implements IChartDataPoint.Spec14
        Get
            Return InternalDTO.Spec14
        End Get
    End Property

    Public ReadOnly Property Spec15 As Double? Implements IChartDataPoint.Spec15
        Get
            Return InternalDTO.Spec15
        End Get
    End Property

    ''' <summary>
    ''' The seven RuleNViolated values are strings, not Booleans, so their encoding is whatever the
    ''' DTO carries and is passed on untouched.
    ''' </summary>
    Public ReadOnly Property Rule1Violated As String Implements IChartDataPoint.Rule1Violated
        Get
            Return InternalDTO.Rule1Violated
        End Get
    End Property

    Public ReadOnly Property Rule2Violated As String Implements IChartDataPoint.Rule2Violated
        Get
            Return InternalDTO.Rule2Violated
        End Get
    End Property

    Public ReadOnly Property Rule3Violated As String Implements IChartDataPoint.Rule3Violated
        Get
            Return InternalDTO.Rule3Violated
        End Get
    End Property

    Public ReadOnly Property Rule4Violated As String Implements IChartDataPoint.Rule4Violated
        Get
            Return InternalDTO.Rule4Violated
        End Get
    End Property

    Public ReadOnly Property Rule5Violated As String Implements IChartDataPoint.Rule5Violated
        Get
            Return InternalDTO.Rule5Violated
        End Get
    End Property

    Public ReadOnly Property Rule6Violated As String Implements IChartDataPoint.Rule6Violated
        Get
            Return InternalDTO.Rule6Violated
        End Get
    End Property

    Public ReadOnly Property Rule7Violated As String Implements IChartDataPoint.Rule7Violated
        Get
            Return InternalDTO.Rule7Violated
        End Get
    End Property

    ''' <summary>
    ''' Active uses the NullableBool type rather than Boolean?, matching the DTO field.
    ''' </summary>
    Public ReadOnly Property Active As NullableBool Implements IChartDataPoint.Active
        Get
            Return InternalDTO.Active
        End Get
    End Property

    ''' <summary>
    ''' SqcMin and SqcMax follow the same pattern as the other Sqc values: nullable and read
    ''' straight from the DTO.
    ''' </summary>
    Public ReadOnly Property SqcMin As Double? Implements IChartDataPoint.SqcMin
        Get
            Return InternalDTO.SqcMin
        End Get
    End Property

    Public ReadOnly Property SqcMax As Double? Implements IChartDataPoint.SqcMax
        Get
            Return InternalDTO.SqcMax
        End Get
    End Property

End Class

End Namespace
