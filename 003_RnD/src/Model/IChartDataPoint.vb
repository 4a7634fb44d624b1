' Describes one read-only point on a chart. Four Decimal keys (Sample, Chart, DatapointSequence
' and MeasurementSequence) locate the point. It carries its X position in three typed forms and a
' Y value as either a nullable Double or a string, along with presentation hints. It also holds
' per-point SQC statistics, fifteen specification values and seven rule flags. Every member is a
' getter, so nothing can be changed through this interface.
Imports RnD.Common

Namespace Model
    Public Interface IChartDataPoint
        Inherits IStandardCustomizationObject


        ''' <summary>
        ''' These four Decimals are the only numeric members that are not Nullable, so they always
        ''' hold a value; every other number here may be Nothing.
        ''' </summary>
        ReadOnly Property Sample() As Decimal
        ReadOnly Property Chart() As Decimal
        ReadOnly Property DatapointSequence() As Decimal
        ReadOnly Property MeasurementSequence() As Decimal
        ''' <summary>
        ''' The X value is offered as a Decimal, a string or a DateTimeOffset, each of which may be
        ''' empty, so readers must check which form is filled.
        ''' </summary>
        ReadOnly Property XValueF() As Nullable(Of Decimal)
        ReadOnly Property XValueS() As String
        ReadOnly Property XValueD() As Nullable(Of DateTimeOffset)
        ReadOnly Property DataPointValueF() As Nullable(Of Double)
        ReadOnly Property DataPointValueS() As String
        ReadOnly Property DataPointLabel() As String
        ReadOnly Property DataPointMarker() As String
        ReadOnly Property DataPointColor() As String
        ReadOnly Property ZValueF() As Nullable(Of Double)
        ReadOnly Property ZValueS() As String
        ReadOnly Property DataPointRange() As Nullable(Of Double)
        ReadOnly Property SqcAverage() As Nullable(Of Double)
        ReadOnly Property SqcAverageRange() As Nullable(Of Double)
        ReadOnly Property SqcStandardDeviation() As Nullable(Of Double)
        ReadOnly Property SqcStandardDeviationRange() As Nullable(Of Double)
        ''' <summary>
        ''' Spec1 to Spec15 are fifteen interchangeable nullable Double slots that are told apart
        ''' only by their number.
        ''' </summary>
        ReadOnly Property Spec1() As Nullable(Of Double)
        ReadOnly Property Spec2() As Nullable(Of Double)
        ReadOnly Property Spec3() As Nullable(Of Double)
        ReadOnly Property Spec4() As Nullable(Of Double)
        ReadOnly Property Spec5() As Nullable(Of Double)
        ReadOnly Property Spec6() As Nullable(Of Double)
        ReadOnly Property Spec7() As Nullable(Of Double)
        ReadOnly Property Spec8() As Nullable(Of Double)
        ReadOnly Property Spec9() As Nullable(Of Double)
        ReadOnly Property Spec10() As Nullable(Of Double)
        ReadOnly Property Spec11() As Nullable(Of Double)
        ReadOnly Property Spec12() As Nullable(Of Double)
        ReadOnly Property Spec13() As Nullable(Of Double)
        ReadOnly Property Spec14() As Nullable(Of Double)
        ReadOnly Property Spec15() As Nullable(Of Double)
        ''' <summary>
        ''' The seven violation members are strings rather than Booleans, and their count matches
        ''' the seven ValidSqcRule strings on IChartType.
        ''' </summary>
        ReadOnly Property Rule1Violated() As String
        ReadOnly Property Rule2Violated() As String
        ReadOnly Property Rule3Violated() As String
        ReadOnly Property Rule4Violated() As String
        ReadOnly Property Rule5Violated() As String
        ReadOnly Property Rule6Violated() As String
        ReadOnly Property Rule7Violated() As String
        ''' <summary>
        ''' Active is an Enums.NullableBool rather than a plain Boolean, like the other flags across
        ''' these interfaces.
        ''' </summary>
        ReadOnly Property Active() As Enums.NullableBool
        ReadOnly Property SqcMin() As Nullable(Of Double)
        ReadOnly Property SqcMax() As Nullable(Of Double)
    End Interface

End Namespace
