' Describes a piece of equipment as a read-only record. It holds descriptive and supplier data,
' investment and usage costs each with its own unit string, installation and in-service dates, an
' access right and a warning level. It also exposes collections of attributes, access rights and
' interventions, where each intervention is an IEquipmentIntervention carrying its own scheduling
' and warning settings.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IEquipment
        Inherits IStandardCustomizationObject
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits BaseTypes.IRootId
        Inherits BaseTypes.ICustomisationObjectAssignableToWorkspace
        Inherits BaseTypes.IHasAttributes

        ReadOnly Property Version As Nullable(Of Decimal)

        ReadOnly Property ShortDescription As String
        ReadOnly Property Description As String
        ReadOnly Property SerialNumber As String
        ReadOnly Property Supplier As String

        ''' <summary>
        ''' Each cost is a nullable Double paired with a separate unit string, so the value is only
        ''' meaningful alongside its unit.
        ''' </summary>
        ReadOnly Property InvestmentCost As Nullable(Of Double)
        ReadOnly Property InvestmentCostUnit As String
        ReadOnly Property UsageCost As Nullable(Of Double)
        ReadOnly Property UsageCostUnit As String

        ReadOnly Property Category As String
        ReadOnly Property InstalationDate As Nullable(Of DateTimeOffset)
        ReadOnly Property InServiceDate As Nullable(Of DateTimeOffset)
        ReadOnly Property OperationalConditions As String

        ReadOnly Property AccessRight As Common.Enums.AccessRight

        ReadOnly Property StatusDescription As String
        ReadOnly Property LifeCycleDescription As String

        ''' <summary>
        ''' WarningLevel is a nullable read-only value here, whereas
        ''' IEquipmentIntervention.WarningLevel is a settable non-nullable Decimal.
        ''' </summary>
        ReadOnly Property WarningLevel As Nullable(Of Decimal)

        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)

        ReadOnly Property AccessRights As IReadOnlyCollection(Of IAccessRight)

        ReadOnly Property Interventions As IReadOnlyCollection(Of IEquipmentIntervention)

    End Interface

End Namespace
