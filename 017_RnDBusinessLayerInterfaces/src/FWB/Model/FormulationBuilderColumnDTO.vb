' A formulation column: sheet id, id, order, short description and a nullable RQ, on top of the
' inherited quantities and prices.
Namespace FWB.Model
    Public Class FormulationBuilderColumnDTO
        Inherits FormulationBuilderQuantitiesAndIdentifiers

        Public Property SheetId As Decimal
        Public Property Id As Decimal
        Public Property Order As Decimal
        Public Property ShortDescription As String
        Public Property RQ As Decimal?
    End Class
End Namespace
