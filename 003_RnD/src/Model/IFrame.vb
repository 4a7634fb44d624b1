' Describes a frame with a nullable ID, version and context, on top of the life-cycle and
' attribute contracts.
Imports RnD.Model.Interfaces

Namespace Model

    Public Interface IFrame
        Inherits IStandardCustomizationObject
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits Model.BaseTypes.IHasAttributes

        ReadOnly Property ID() As Nullable(Of Decimal)
        ReadOnly Property Version() As Nullable(Of Decimal)

        ReadOnly Property Context() As Nullable(Of Decimal)

    End Interface

End Namespace
