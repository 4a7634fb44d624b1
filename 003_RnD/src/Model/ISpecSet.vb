' A specification set that attaches limits to a parameter within a context. It refers to a sample,
' a parameter group and a parameter, the last two each with a node, and to a context with five key
' strings; all of these are read-only. The editable part is the numeric low and high values, a
' target, relative deviations held as text, a type and warning settings.
Namespace Model
    Public Interface ISpecSet
        Inherits IStandardCustomizationObject

        ReadOnly Property Sample As Nullable(Of Decimal)
        ReadOnly Property ParameterGroup As Nullable(Of Decimal)
        ReadOnly Property ParameterGroupNode As Nullable(Of Decimal)
        ReadOnly Property Parameter As Nullable(Of Decimal)
        ReadOnly Property ParameterNode As Nullable(Of Decimal)
        ReadOnly Property Context As Decimal
        ReadOnly Property ContextKey1 As String
        ReadOnly Property ContextKey2 As String
        ReadOnly Property ContextKey3 As String
        ReadOnly Property ContextKey4 As String
        ReadOnly Property ContextKey5 As String
        ''' <summary>
        ''' Each side has a limit, a spec and a deviation, all optional doubles. A value left as
        ''' Nothing means that bound is not set.
        ''' </summary>
        Property LowLimit As Nullable(Of Double)
        Property LowSpec As Nullable(Of Double)
        Property LowDeviation As Nullable(Of Double)
        Property HighLimit As Nullable(Of Double)
        Property HighSpec As Nullable(Of Double)
        Property HighDeviation As Nullable(Of Double)
        Property Target As Nullable(Of Double)
        Property RelativeLowDeviation As String
        Property RelativeHighDeviation As String
        ReadOnly Property ParameterProfile As Nullable(Of Decimal)
        ReadOnly Property ParameterDefinition As Nullable(Of Decimal)
        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property ParameterDefinitionVersion As Nullable(Of Decimal)
        ReadOnly Property Sequence As Nullable(Of Decimal)
        Property Type As String
        Property WarningLimit As String
        Property WarningSpec As String
        Property WarningTarget As String

    End Interface
End Namespace
