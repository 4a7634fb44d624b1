' A scheduler event: a customization object with a life cycle and info cards, a read-only optional
' ID and title, and the optional id of its creator.
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Model
    Public Interface ISchedulerEvent
        Inherits IStandardCustomizationObject, ICustomizationObjectWithLifeCycle, IHasInfoCards

        ReadOnly Property ID As Nullable(Of Decimal)
        ReadOnly Property Title As String
        ReadOnly Property CreatedBy As Nullable(Of Decimal)

    End Interface
End Namespace
