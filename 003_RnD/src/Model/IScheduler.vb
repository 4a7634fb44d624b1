' A scheduler is a standard customization object with a life cycle and an optional read-only ID.
Imports RnD.Model.Interfaces

Namespace Model
    Public Interface IScheduler
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle

        ReadOnly Property ID As Nullable(Of Decimal)

    End Interface
End Namespace
