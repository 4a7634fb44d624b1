' A task definition: a versioned customization object with a read-only id, short and long
' descriptions, a task type string and an overridden enabled flag.
Imports RnD.Model.Interfaces
Imports RnD.Common.Enums

Namespace Model

    Public Interface ITaskDefinition
        Inherits IStandardCustomizationObject

        ReadOnly Property ShortDescription As String

        ReadOnly Property ID As Nullable(Of Decimal)

        ReadOnly Property Version As Nullable(Of Decimal)

        ReadOnly Property Description As String

        ReadOnly Property OverridenIsEnabled() As NullableBool

        ReadOnly Property TaskType As String

    End Interface
End Namespace
