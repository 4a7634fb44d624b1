' Combines value saving with unit and format support, and gives read access to an optional numeric
' value and a text value.
Imports RnD.Common.Interfaces

Namespace Model.BaseTypes
    Public Interface ICustomizationObjectHasValues
        Inherits ISupportsValueSaving, IHasUnitAndFormat

        ReadOnly Property ValueF As Double?
        ReadOnly Property ValueS As String

    End Interface
End Namespace
