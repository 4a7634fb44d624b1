' Extends the custom context with a method that receives a pair of status values.
Namespace Model
    Public Interface IExtendedCustomContext
        Inherits ICustomContext

        Sub SetTransitionStatus(ByVal aSsFrom As Decimal, ByVal aSsTo As Decimal)
    End Interface
End Namespace
