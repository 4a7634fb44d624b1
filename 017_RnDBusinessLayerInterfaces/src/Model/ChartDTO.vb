' Data shapes for chart points. The base class holds one point's coordinates, display strings,
' statistical figures, fifteen spec slots and seven rule-violation strings. The subclass adds
' parameter keys. Neither class has logic: checks and comparison hints are declared as attributes
' on a few properties rather than coded.
Imports RnD.Common.Interfaces
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
Public Class ChartDataPointDTO

    Inherits BaseDTO
    ''' <summary>
    ''' Sample is the only base-class property with attributes. Every other numeric slot except
    ''' Chart and the two sequence properties is Nullable, so a missing figure stays distinct from
    ''' zero.
    ''' </summary>
    <IgnoreCompareAttribute>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property Sample() As Decimal

    Public Property Chart() As Decimal

    Public Property DatapointSequence() As Decimal

    Public Property MeasurementSequence() As Decimal

    ''' <summary>
    ''' The X coordinate has three slots, typed Decimal, String and DateTimeOffset. An X number
    ''' keeps exact decimal digits, while DataPointValueF, ZValueF and the statistical figures are
    ''' binary Double values.
    ''' </summary>
    Public Property XValueF() As Nullable(Of Decimal)

    Public Property XValueS() As String

    Public Property XValueD() As Nullable(Of DateTimeOffset)

    Public Property DataPointValueF() As Nullable(Of Double)

    Public Property DataPointValueS() As String

    Public Property DataPointLabel() As String

    Public Property DataPointMarker() As String

    Public Property DataPointColor() As String

    Public Property ZValueF() As Nullable(Of Double)

    Public Property ZValueS() As String

    Public Property DataPointRange() As Nullable(Of Double)

    Public Property SqcAverage() As Nullable(Of Double)

    Public Property SqcAverageRange() As Nullable(Of Double)

    Public Property SqcStandardDeviation() As Nullable(Of Double)

    Public Property SqcStandardDeviationRange() As Nullable(Of Double)

    Public Property Spec1() As Nullable(Of Double)

    Public Property Spec2() As Nullable(Of Double)

    Public Property Spec3() As Nullable(Of Double)

    Public Property Spec4() As Nullable(Of Double)

    Public Property Spec5() As Nullable(Of Double)

    Public Property Spec6() As Nullable(Of Double)

    Public Property Spec7() As Nullable(Of Double)

    Public Property Spec8() As Nullable(Of Double)

    Public Property Spec9() As Nullable(Of Double)

    Public Property Spec10() As Nullable(Of Double)

    Public Property Spec11() As Nullable(Of Double)

    Public Property Spec12() As Nullable(Of Double)

    Public Property Spec13() As Nullable(Of Double)

    Public Property Spec14() As Nullable(Of Double)

    Public Property Spec15() As Nullable(Of Double)

    Public Property Rule1Violated() As String

    Public Property Rule2Violated() As String

    Public Property Rule3Violated() As String

    Public Property Rule4Violated() As String

    Public Property Rule5Violated() As String

    Public Property Rule6Violated() As String

    Public Property Rule7Violated() As String

    Public Property Active() As NullableBool

    Public Property SqcMin() As Nullable(Of Double)

    Public Property SqcMax() As Nullable(Of Double)

End Class

Public Class ChartDataPointParameterDTO

    Inherits ChartDataPointDTO

    ''' <summary>
    ''' ParameterGroup and Parameter repeat Sample's three attributes. The two node properties are
    ''' also Required but are limited with MaxRangeDecimal(9) and lack IgnoreCompare.
    ''' </summary>
    <IgnoreCompareAttribute()>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property ParameterGroup() As Decimal

    <Required>
    <MaxRangeDecimal(9)>
    Public Property ParameterGroupNode() As Decimal

    <IgnoreCompareAttribute()>
    <Required>
    <MaxRangeDecimal(12)>
    Public Property Parameter() As Decimal

    ''' <summary>
    ''' Version is the only property here with a two-argument MaxRangeDecimal and without Required.
    ''' As a plain Decimal it reads 0 when never set.
    ''' </summary>
    <MaxRangeDecimal(12, 4)>
    Public Property Version() As Decimal

    <Required>
    <MaxRangeDecimal(9)>
    Public Property ParameterNode As Decimal
End Class

End Namespace
