' Lists a user's competences, and the user ids, as Decimal values, that hold a given competence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IUserCompetences

    Function GetHeaders(aUserId As decimal?) As IEnumerable(Of CompetenceFullDTO)
    Function GetUsersPerCompetence(aCompetenceId As decimal?) As List(Of Decimal)

End Interface
