' Reads, creates and updates worksheet types that have versions; a type is found by an id plus a
' version number, and either may be Nothing, and it can check whether an info profile is in use.
Imports System.Web.Http.OData.Query
Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model

Namespace WorksheetType
    Public Interface IWorksheetType


        Function GetFull(ByVal aWorksheetType As Decimal?, ByVal aWorksheetTypeVersion As Decimal?) As WorksheetTypeFullDTO
        Function GetHeader(aWorksheetType As Decimal?, aWorksheetTypeVersion As Decimal?) As WorksheetTypeHeaderDTO
        Sub UpdateWorksheetType(aNewWorksheetType As WorksheetTypeFullDTO, aOldWorksheetType As WorksheetTypeFullDTO)

        ''' <summary>
        ''' Creates a new Wo intance which is then available for use.
        ''' </summary>
        ''' <returns>Returns an empty WorksheetTypeFullDTO</returns>
        Function CreateWorksheetType() As WorksheetTypeFullDTO
        ''' <summary>
        ''' Starts from the worksheet type given by id and version and returns a full DTO.
        ''' </summary>
        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As WorksheetTypeFullDTO

        ''' <summary>
        ''' Takes only the id, so the implementation picks which version is returned.
        ''' </summary>
        Function GetEditableVersion(aId As Decimal?) As WorksheetTypeFullDTO

        ''' <summary>
        ''' Gives a Boolean answer for an info profile id, which may be Nothing.
        ''' </summary>
        Function HasInfoProfileAssigned(aInfoProfileId As Decimal?) As Boolean
    End Interface
End Namespace
