' Declares a single method that produces a new Decimal id.
Namespace Belmebex

    Public Interface IDecimalIdCalculator
        Function GenerateId() As Decimal
    End Interface

End Namespace
