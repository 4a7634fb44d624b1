' Describes a read-only event template with a versioned identity and an effective window, along
' with short and long descriptions. It references an info profile and a scheduler event life
' cycle, each by ID and version. It also carries a display style, a color, a history flag and the
' object type it applies to, and joins the life-cycle, workspace and attribute contracts.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.Interfaces


Namespace Model

    Public Interface IEventTemplate
        Inherits IStandardCustomizationObject
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits BaseTypes.ICustomisationObjectAssignableToWorkspace
        Inherits BaseTypes.IHasAttributes


        ReadOnly Property ID() As Nullable(Of Decimal)
        ReadOnly Property Version() As Nullable(Of Decimal)
        ReadOnly Property IsCurrent() As Common.Enums.NullableBool
        ReadOnly Property EffectiveFrom() As Nullable(Of DateTimeOffset)
        ReadOnly Property EffectiveTill() As Nullable(Of DateTimeOffset)
        ReadOnly Property Description() As String
        ReadOnly Property ShortDescription() As String
        ''' <summary>
        ''' The info profile and the scheduler life cycle are each referenced by a nullable ID and
        ''' version pair.
        ''' </summary>
        ReadOnly Property InfoProfileId() As Nullable(Of Decimal)
        ReadOnly Property InfoProfileVersion() As Nullable(Of Decimal)
        ReadOnly Property StatusStyle() As String
        ReadOnly Property Color() As String
        ReadOnly Property LogHistory() As Common.Enums.NullableBool
        ReadOnly Property LifeCycleDescription() As String
        ReadOnly Property SchedulerEventLifeCycleID() As Nullable(Of Decimal)
        ReadOnly Property SchedulerEventLifeCycleVersion() As Nullable(Of Decimal)
        ''' <summary>
        ''' ObjectType is not nullable, unlike the identity and reference fields.
        ''' </summary>
        ReadOnly Property ObjectType() As Common.Enums.ObjectType
    End Interface

End Namespace
