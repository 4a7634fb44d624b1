' A versioned scheduler template with a life cycle and attributes. Through this interface only the
' description and the task can be changed; its effective period and descriptions are read-only.
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    Public Interface ISchedulerTemplate
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IHasAttributes

        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property Version As Nullable(Of Decimal)
        ReadOnly Property ShortDescription As String

        Property Description As String
        ReadOnly Property EffectiveFrom As Nullable(Of DateTimeOffset)
        ReadOnly Property EffectiveTill As Nullable(Of DateTimeOffset)
        ''' <summary>
        ''' Task is a non-nullable decimal, unlike the optional ID and Version.
        ''' </summary>
        Property Task As Decimal
        ReadOnly Property LifeCycleDescription As String
        ReadOnly Property StatusDescription() As String

    End Interface
End Namespace
