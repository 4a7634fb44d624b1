' Declares lookup, creation and update for component functions, with the new DTO passed before the
' old one.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Component

Public Interface IFunction

    Function GetHeaders() As IQueryable(Of ComponentFunctionDTO)
    Function GetFull(id As Decimal) As ComponentFunctionDTO
    Sub UpdateFunction(aNewFunction As ComponentFunctionDTO, aOldFunction As ComponentFunctionDTO)
    Function CreateFunction() As ComponentFunctionDTO

End Interface

End Namespace
