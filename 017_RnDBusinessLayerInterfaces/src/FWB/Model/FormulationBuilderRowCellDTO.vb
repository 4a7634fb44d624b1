' One cell, tied to a formulation by FormulationId, with a comment and the inherited quantities
' and prices.
Namespace FWB.Model
    Public Class FormulationBuilderRowCellDTO
        Inherits FormulationBuilderQuantitiesAndIdentifiers

        Public Property FormulationId As Decimal
        Public Property Comment As String

    End Class

End Namespace
