' Declares allergen lookup by id or short description, creation and update. Headers come back as
' IQueryable, so callers can add query operators before it runs.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Component

Public Interface IAllergen

    Function GetHeaders() As IQueryable(Of AllergenDTO)
    ''' <summary>
    ''' aSkip and aTake page the filtered result.
    ''' </summary>
    Function GetFilteredHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of AllergenDTO)

    Function GetFull(id As Decimal) As AllergenDTO
    Function GetFull(aShortDescription As String) As AllergenDTO

    Sub UpdateAllergen(aNewAllergen As AllergenDTO, aOldAllergen As AllergenDTO)
    Function CreateAllergen() As AllergenDTO

End Interface

End Namespace
