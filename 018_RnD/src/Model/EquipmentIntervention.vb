Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.API

Namespace Model
''' <summary>
''' Wraps one equipment intervention. Only WarningLevel and LastCount can be set.
''' </summary>
Public Class EquipmentIntervention : Inherits CustomizationObject(Of InterventionDTO, RndvEqInt)
    Implements IEquipmentIntervention

    ''' <summary>
    ''' Hands the DTO and API straight to the base constructor. Every getter and setter below works
    ''' through the base's InternalDTO or InitialInternalDTO, and this class keeps no fields of its
    ''' own.
    ''' </summary>
    Public Sub New(aInterventionDTO As InterventionDTO, aApi As IAPI)
        MyBase.New(aInterventionDTO, aApi)
    End Sub

    ''' <summary>
    ''' CalCost comes back as the raw string held in the DTO. Nothing here formats or parses it, so
    ''' callers must parse it themselves.
    ''' </summary>
    Public ReadOnly Property CalCost As String Implements IEquipmentIntervention.CalCost
        Get
            ' The getter reads InternalDTO on each call, so any change to the DTO shows on the
            ' next read.
            Return InternalDTO.CalCost
        End Get
    End Property

    Public ReadOnly Property CalTimeUnit As String Implements IEquipmentIntervention.CalTimeUnit
        Get
            Return InternalDTO.CalTimeUnit
        End Get
    End Property

    ''' <summary>
    ''' CalTimeValue is only meaningful together with CalTimeUnit. The pair is passed through with
    ''' no unit conversion.
    ''' </summary>
    Public ReadOnly Property CalTimeValue As Decimal Implements IEquipmentIntervention.CalTimeValue
        Get
            Return InternalDTO.CalTimeValue
        End Get
    End Property

    ''' <summary>
    ''' CalValue is a plain decimal read from the current DTO, with no rounding applied.
    ''' </summary>
    Public ReadOnly Property CalValue As Decimal Implements IEquipmentIntervention.CalValue
        Get
            Return InternalDTO.CalValue
        End Get
    End Property

    ''' <summary>
    ''' Writes straight to the DTO and raises no change notification, unlike Material.Description.
    ''' </summary>
    Public Property WarningLevel As Decimal Implements IEquipmentIntervention.WarningLevel
        Get
            Return InternalDTO.WarningLevel
        End Get
        Set(value As Decimal)
            ' The value is stored with no range or sign check, so zero or negative levels reach
            ' the DTO as given.
            InternalDTO.WarningLevel = value
        End Set
    End Property

    Public ReadOnly Property Description As String Implements IEquipmentIntervention.Description
        Get
            Return InternalDTO.Description
        End Get
    End Property

    ''' <summary>
    ''' The value is nullable, and a null in the DTO is returned as null rather than replaced by a
    ''' default.
    ''' </summary>
    Public ReadOnly Property EquipmentId As Decimal? Implements IEquipmentIntervention.EquipmentId
        Get
            Return InternalDTO.EquipmentId
        End Get
    End Property

    ''' <summary>
    ''' The FrequencyType enum value is returned as stored. How FrequencyValue and FrequencyUnit are
    ''' read depends on it, but this class does not check that they agree.
    ''' </summary>
    Public ReadOnly Property FrequencyType As FrequencyType Implements IEquipmentIntervention.FrequencyType
        Get
            Return InternalDTO.FrequencyType
        End Get
    End Property

    Public ReadOnly Property FrequencyUnit As String Implements IEquipmentIntervention.FrequencyUnit
        Get
            Return InternalDTO.FrequencyUnit
        End Get
    End Property

    ''' <summary>
    ''' FrequencyValue pairs with FrequencyUnit, for example a value of 30 with whatever unit string
    ''' the DTO holds. No conversion happens here.
    ''' </summary>
    Public ReadOnly Property FrequencyValue As Decimal Implements IEquipmentIntervention.FrequencyValue
        Get
            Return InternalDTO.FrequencyValue
        End Get
    End Property

    Public ReadOnly Property GraceUnit As String Implements IEquipmentIntervention.GraceUnit
        Get
            Return InternalDTO.GraceUnit
        End Get
    End Property

    ''' <summary>
    ''' GraceValue pairs with GraceUnit in the same way as the frequency pair.
    ''' </summary>
    Public ReadOnly Property GraceValue As Decimal Implements IEquipmentIntervention.GraceValue
        Get
            Return InternalDTO.GraceValue
        End Get
    End Property

    ''' <summary>
    ''' InterventionId is a string, unlike the decimal ids elsewhere in this class, and it comes
    ''' back unchanged.
    ''' </summary>
    Public ReadOnly Property InterventionId As String Implements IEquipmentIntervention.InterventionId
        Get
            Return InternalDTO.InterventionId
        End Get
    End Property

    ''' <summary>
    ''' Like WarningLevel, this sets the DTO value without a change notification.
    ''' </summary>
    Public Property LastCount As Decimal Implements IEquipmentIntervention.LastCount
        Get
            Return InternalDTO.LastCount
        End Get
        Set(value As Decimal)
            ' As with WarningLevel, no validation is done, so a count lower than the previous one
            ' is accepted.
            InternalDTO.LastCount = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the DTO's LastScheduled value under the name Schedule.
    ''' </summary>
    Public ReadOnly Property Schedule As DateTimeOffset? Implements IEquipmentIntervention.Schedule
        Get
            ' The value is nullable, so callers must handle a DTO with no LastScheduled value.
            Return InternalDTO.LastScheduled
        End Get
    End Property


    ''' <summary>
    ''' From here through WarningUpfront, values come from InitialInternalDTO. A later change to
    ''' these fields on InternalDTO does not show in these properties.
    ''' </summary>
    Public ReadOnly Property LastValue As String Implements IEquipmentIntervention.LastValue
        Get
            ' The read goes to the initial snapshot, so setting LastValue on InternalDTO after
            ' construction does not change what this returns.
            Return InitialInternalDTO.LastValue
        End Get
    End Property

    ''' <summary>
    ''' Method, MethodNode, Parameter and the other nullable decimals that follow return null when
    ''' the snapshot holds none.
    ''' </summary>
    Public ReadOnly Property Method As Decimal? Implements IEquipmentIntervention.Method
        Get
            Return InitialInternalDTO.Method
        End Get
    End Property

    Public ReadOnly Property MethodNode As Decimal? Implements IEquipmentIntervention.MethodNode
        Get
            Return InitialInternalDTO.MethodNode
        End Get
    End Property

    Public ReadOnly Property Parameter As Decimal? Implements IEquipmentIntervention.Parameter
        Get
            Return InitialInternalDTO.Parameter
        End Get
    End Property

    Public ReadOnly Property ParameterGroup As Decimal? Implements IEquipmentIntervention.ParameterGroup
        Get
            Return InitialInternalDTO.ParameterGroup
        End Get
    End Property

    Public ReadOnly Property ParameterGroupNode As Decimal? Implements IEquipmentIntervention.ParameterGroupNode
        Get
            Return InitialInternalDTO.ParameterGroupNode
        End Get
    End Property

    Public ReadOnly Property ParameterNode As Decimal? Implements IEquipmentIntervention.ParameterNode
        Get
            Return InitialInternalDTO.ParameterNode
        End Get
    End Property

    Public ReadOnly Property Sample As Decimal? Implements IEquipmentIntervention.Sample
        Get
            Return InitialInternalDTO.Sample
        End Get
    End Property

    Public ReadOnly Property Sequence As Decimal? Implements IEquipmentIntervention.Sequence
        Get
            Return InitialInternalDTO.Sequence
        End Get
    End Property

    Public ReadOnly Property Severity As Decimal? Implements IEquipmentIntervention.Severity
        Get
            Return InitialInternalDTO.Severity
        End Get
    End Property

    ''' <summary>
    ''' UpfrontUnit and UpfrontValue are a unit and value pair, both taken from the snapshot.
    ''' </summary>
    Public ReadOnly Property UpfrontUnit As String Implements IEquipmentIntervention.UpfrontUnit
        Get
            Return InitialInternalDTO.UpfrontUnit
        End Get
    End Property

    Public ReadOnly Property UpfrontValue As Decimal Implements IEquipmentIntervention.UpfrontValue
        Get
            Return InitialInternalDTO.UpfrontValue
        End Get
    End Property

    ''' <summary>
    ''' Version also comes from the snapshot, so it reflects the state at construction and not any
    ''' later update to InternalDTO.
    ''' </summary>
    Public ReadOnly Property Version As Decimal? Implements IEquipmentIntervention.Version
        Get
            Return InitialInternalDTO.Version
        End Get
    End Property

    ''' <summary>
    ''' WarningGrace and WarningUpfront return the project's NullableBool type instead of Boolean?,
    ''' passed through without conversion.
    ''' </summary>
    Public ReadOnly Property WarningGrace As NullableBool Implements IEquipmentIntervention.WarningGrace
        Get
            Return InitialInternalDTO.WarningGrace
        End Get
    End Property

    Public ReadOnly Property WarningUpfront As NullableBool Implements IEquipmentIntervention.WarningUpfront
        Get
            Return InitialInternalDTO.WarningUpfront
        End Get
    End Property


    ''' <summary>
    ''' EventId, UpfrontEventId and GraceEventId read the current DTO again, not the initial
    ''' snapshot.
    ''' </summary>
    Public ReadOnly Property EventId As Decimal? Implements IEquipmentIntervention.EventId
        Get
            ' EventId is nullable, and null passes through unchanged.
            Return InternalDTO.EventId
        End Get
    End Property

    Public ReadOnly Property UpfrontEventId As Decimal? Implements IEquipmentIntervention.UpfrontEventId
        Get
            Return InternalDTO.UpfrontEventId
        End Get
    End Property

    Public ReadOnly Property GraceEventId As Decimal? Implements IEquipmentIntervention.GraceEventId
        Get
            Return InternalDTO.GraceEventId
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored function text as it is; nothing in this class evaluates it.
    ''' </summary>
    Public Overloads ReadOnly Property FrequencyCustomFunction As String Implements IEquipmentIntervention.FrequencyCustomFunction
        Get
            ' Overloads gives this property the same name-and-signature hiding as for any
            ' inherited member named FrequencyCustomFunction.
            Return InternalDTO.FrequencyCustomFunction
        End Get
    End Property


    ''' <summary>
    ''' The override has an empty body, so committing through this object runs no code of its own.
    ''' Values set through WarningLevel and LastCount stay only in InternalDTO. Because it is
    ''' Friend, only code in the same assembly can call it.
    ''' </summary>
    Friend Overrides Sub CommitChanges()

    End Sub
End Class

End Namespace
