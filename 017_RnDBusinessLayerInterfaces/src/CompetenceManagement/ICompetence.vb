' Declares competence management contracts. Competences are listed through OData or filtered
' paging, read as empty or full DTOs, and updated by comparing new with old. Each competence id
' has one document plus training templates and training details. ITraining plans and replans
' training requests, changes them to expired, and deletes planned events.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Utilities
Imports System.Web.Http.OData.Query

Namespace CompetenceManagement
    Public Interface ICompetence
        Function GetHeaders(aOqo As ODataQueryOptions(Of CompetenceFullDTO)) As IQueryable(Of CompetenceFullDTO)

        Function GetEmpty() As CompetenceFullDTO

        Function GetFull(id As Decimal) As CompetenceFullDTO

        Function GetActiveCompetences() As IQueryable(Of CompetenceHeaderDTO)

        ''' <summary>
        ''' Applies the filter string, then pages by aSkip and aTake; the result stays IQueryable
        ''' for further composition.
        ''' </summary>
        Function GetFilteredHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of CompetenceHeaderDTO)

        Sub UpdateCompetence(aNewCompetence As CompetenceFullDTO, aOldCompetence As CompetenceFullDTO)
    End Interface

    Public Interface ICompetenceDocument
        ''' <summary>
        ''' Both the update and the get address the document by competence id alone, which implies a
        ''' single document per competence.
        ''' </summary>
        Sub UpdateCompetenceDocument(aCompetenceId As Decimal, aNewDocument As DocumentHeaderDTO)
        Function GetCompetenceDocument(aCompetenceId As Decimal) As DocumentHeaderDTO
    End Interface

    Public Interface ICompetenceTrainingTemplates
        Function GetHeaders(aCompetenceId As Decimal) As IQueryable(Of RequestTemplateHeaderDTO)
        ''' <summary>
        ''' Takes a training id and version to address one versioned training, while
        ''' GetAllTrainingsDetails needs only the competence id.
        ''' </summary>
        Function GetNewTrainingDetails(aCompetenceId As Decimal, aTrainingId As Decimal, aTrainingVersion As Decimal) As IQueryable(Of TrainingTemplateDetailsDTO)
        Function GetAllTrainingsDetails(aCompetenceId As Decimal) As IQueryable(Of TrainingTemplateDetailsDTO)
    End Interface

    Public Interface ITraining
        Sub PlanTrainingForUsers(aCompetenceId As Decimal)
        Function PostExpirationDateSet(aTrainingRqId As Decimal) As List(Of CustomKeyValuePair(Of String, Decimal))

        Sub ReplanTraining(aTrainingRqId As Decimal)
        Sub ChangeStatusToExpired(aTrainingRqId As Decimal)

        Sub DeletePlannedEvent(aEventId As Decimal)

    End Interface
End Namespace
