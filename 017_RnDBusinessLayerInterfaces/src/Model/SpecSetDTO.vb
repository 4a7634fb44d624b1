' Describes one specification entry keyed by context, holding numeric limits, specs, deviations
' and target for a parameter, with string counterparts of the same values.
Imports RnD.Common.Interfaces
Imports RnD.Common.Attributes

Namespace Model
    Public Class SpecSetDTO : Inherits ContextKeysDTO

        ''' <summary>
        ''' IgnoreCompare marks Sample, ParameterGroup and Parameter, while the node ids beside them
        ''' carry no such mark.
        ''' </summary>
        <IgnoreCompare> Public Property Sample As Decimal?
        <IgnoreCompare> Public Property ParameterGroup As Decimal?
        Public Property ParameterGroupNode As Decimal?
        <IgnoreCompare> Public Property Parameter As Decimal?
        Public Property ParameterNode As Decimal?

        Public Property LowLimit As Double?
        Public Property HighLimit As Double?
        Public Property LowSpec As Double?
        Public Property HighSpec As Double?
        Public Property LowDeviation As Double?
        Public Property HighDeviation As Double?
        Public Property Target As Double?
        ''' <summary>
        ''' The relative deviations are strings that default to "0" rather than Nothing, so a fresh
        ''' instance starts with zero relative deviation on both sides.
        ''' </summary>
        Public Property RelativeLowDeviation As String = "0"
        Public Property RelativeHighDeviation As String = "0"

        Public Property ParameterSpecificInfo As String

        Public Property ParameterProfile As Decimal?
        Public Property ParameterDefinition As Decimal?
        Public Property Version As Decimal?
        Public Property ParameterDefinitionVersion As Decimal?
        Public Property Sequence As Decimal?

        Public Property Type As String

        Public Property WarningLimit As String
        Public Property WarningSpec As String
        Public Property WarningTarget As String
        Public Property StringLowLimit As String
        Public Property StringHighLimit As String
        Public Property StringLowSpec As String
        Public Property StringHighSpec As String
        Public Property StringLowDeviation As String
        Public Property StringHighDeviation As String
        Public Property StringTarget As String

        ''' <summary>
        ''' Defaults to False, so an instance is only flagged as a new entity when this is set
        ''' explicitly.
        ''' </summary>
        Public Property IsNewEntity As Boolean = False

    End Class
End Namespace
