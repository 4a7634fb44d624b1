' Extends standard customization objects with planning data: a frequency type, a frequency unit
' and the optional time the entity was last scheduled.
Imports RnD.Common.Enums

Namespace Model.BaseTypes
    Public Interface ICustomizationPlannableEntity
        Inherits IStandardCustomizationObject

        Property FrequencyType() As FrequencyType
        Property FrequencyUnit() As String
        Property LastScheduled() As Nullable(Of DateTimeOffset)

    End Interface
End Namespace
