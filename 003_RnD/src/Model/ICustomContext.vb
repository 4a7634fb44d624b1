' Gives custom functions the entity and event they run for, plus optional SS_FROM and SS_TO
' numbers.
Namespace Model
    Public Interface ICustomContext
        ReadOnly Property Entity As ICustomizationObject
        ReadOnly Property [Event] As IEventData

        ReadOnly Property SS_FROM As Nullable(Of Decimal)
        ReadOnly Property SS_TO As Nullable(Of Decimal)
    End Interface
End Namespace
