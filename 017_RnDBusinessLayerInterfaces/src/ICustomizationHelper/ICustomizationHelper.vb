' Declares a lookup from any entity to an untyped customization object.
Namespace ICustomizationHelper

    Public Interface ICustomizationHelper

        Function GetCustomizationObjectForEntity(aEntity As Object) As Object

    End Interface

End Namespace
