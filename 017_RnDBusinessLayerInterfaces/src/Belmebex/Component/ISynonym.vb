' Declares synonym lookup, creation and update, with a header DTO for lists and a full DTO for
' single items.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Component

Public Interface ISynonym

    Function GetHeaders() As IQueryable(Of SynonymHeaderDTO)
    Function GetFull(id As Decimal) As SynonymFullDTO
    Sub UpdateSynonym(aNewSynonym As SynonymFullDTO, aOldSynonym As SynonymFullDTO)
    Function CreateSynonym() As SynonymFullDTO

End Interface

End Namespace
