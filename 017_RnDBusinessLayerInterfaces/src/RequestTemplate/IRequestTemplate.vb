' Declares the request template services: reading a template in full or as a header, creating
' templates and new versions, saving edits, recording the last scheduled time, and maintaining the
' request class hierarchy and its types. Most lookups pair a template id with a version number, so
' a template is identified by both together.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace RequestTemplate

  Public Interface IRequestTemplate

    Function GetFull(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As RequestTemplateFullDTO

    Function GetHeader(ByVal aRequestTemplate As Decimal?, ByVal aRequestTemplateVersion As Decimal?) As RequestTemplateHeaderDTO

    ''' <summary>
    ''' This overload looks a template up by short description and needs a version, while the id
    ''' overload takes both keys as nullable.
    ''' </summary>
    Function GetHeader(ByVal aRequestTemplateShortDescription As String, ByVal aRequestTemplateVersion As Decimal) As RequestTemplateHeaderDTO

    Sub UpdateRequestTemplate(ByVal aNewRequestTemplate As RequestTemplateFullDTO, ByVal aOldRequestTemplate As RequestTemplateFullDTO)

    ''' <summary>
    ''' The signature accepts Nothing for aLastScheduled.
    ''' </summary>
    Sub UpdateLastScheduled(ByVal aRequestTemplateId As Decimal, ByVal aRequestTemplateVersion As Decimal, ByVal aLastScheduled As DateTimeOffset?)

    Function CreateRequestTemplate() As RequestTemplateFullDTO

    Function GetRequestTypes() As RequestClassHierarchyDTO

    Function GetRequestClasses(Optional aUseDefaultLanguage As Boolean = False) As List(Of RequestClassDTO)

    Function CreateNewVersion(ByVal aId? As Decimal, ByVal aVersion? As Decimal) As RequestTemplateFullDTO

    Function GetEditableVersion(ByVal aId As Decimal?) As RequestTemplateFullDTO

    Function GetRequestClassHierarchy() As RequestClassHierarchyDTO

    Function HasRequestTemplates(aRequestClassType As String) As Boolean

    Sub UpdateRequestClassHierarchy(aNewRequestTemplate As RequestClassHierarchyDTO, aOldRequestTemplate As RequestClassHierarchyDTO)

    Function GetActiveTrainingRequestTemplates(ByVal aFilter As String) As IQueryable(Of RequestTemplateHeaderDTO)

    Function GetActiveRequestTypes() As IQueryable(Of RequestTemplateFullDTO)

    ''' <summary>
    ''' The result is nullable, so callers must be ready for Nothing.
    ''' </summary>
    Function GetActiveRequestIdByItsShortDescription(ByVal aShortDesc As String) As Decimal?

  End Interface

End Namespace
