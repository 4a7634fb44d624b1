' Describes one intervention on a piece of equipment, linked back to it by EquipmentId. It holds
' cost and time as value-plus-unit pairs, a frequency given as a type, value and unit, a schedule
' date, and grace, upfront and warning settings. It can link to a sample, parameter group,
' parameter and method, each by ID and node number, and it carries three event IDs. LastCount and
' WarningLevel are the only members that can be set.
Imports RnD.Common.Model
Imports RnD.Common

Namespace Model

    Public Interface IEquipmentIntervention
        Inherits IStandardCustomizationObject

        ReadOnly Property EquipmentId As Nullable(Of Decimal)


        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property InterventionId As String
        ReadOnly Property Sequence As Nullable(Of Decimal)
        ReadOnly Property Severity As Nullable(Of Decimal)
        ReadOnly Property Description As String

        ''' <summary>
        ''' Quantities come as a Decimal value with a separate string unit, so each pair must be
        ''' kept together when reading or comparing.
        ''' </summary>
        ReadOnly Property CalValue As Decimal
        ReadOnly Property CalCost As String
        ReadOnly Property CalTimeValue As Decimal
        ReadOnly Property CalTimeUnit As String

        ReadOnly Property FrequencyType As Enums.FrequencyType
        ReadOnly Property FrequencyValue As Decimal
        ReadOnly Property FrequencyUnit As String

        ReadOnly Property Schedule As Nullable(Of DateTimeOffset)
        Property LastCount As Decimal
        ReadOnly Property LastValue As String

        ReadOnly Property GraceValue As Decimal
        ReadOnly Property GraceUnit As String

        Property WarningLevel As Decimal
        ReadOnly Property WarningUpfront As Enums.NullableBool
        ReadOnly Property WarningGrace As Enums.NullableBool

        ReadOnly Property UpfrontValue As Decimal
        ReadOnly Property UpfrontUnit As String

        ''' <summary>
        ''' Each link is a nullable ID with a separate nullable node number, and the two are read
        ''' together.
        ''' </summary>
        ReadOnly Property Sample As Nullable(Of Decimal)
        ReadOnly Property ParameterGroup As Nullable(Of Decimal)
        ReadOnly Property ParameterGroupNode As Nullable(Of Decimal)
        ReadOnly Property Parameter As Nullable(Of Decimal)
        ReadOnly Property ParameterNode As Nullable(Of Decimal)
        ReadOnly Property Method As Nullable(Of Decimal)
        ReadOnly Property MethodNode As Nullable(Of Decimal)
        ReadOnly Property EventId As Nullable(Of Decimal)
        ReadOnly Property UpfrontEventId As Nullable(Of Decimal)
        ReadOnly Property GraceEventId As Nullable(Of Decimal)

        ''' <summary>
        ''' FrequencyCustomFunction names a custom function as a string, next to the fixed frequency
        ''' fields above.
        ''' </summary>
        ReadOnly Property FrequencyCustomFunction As String

    End Interface

End Namespace
