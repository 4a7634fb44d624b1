' Lists, assigns and deletes the attributes of a worksheet, one AttributeDTO at a time, or updates
' them in a batch from new and old worksheets.
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Worksheet
    Public Interface IWorksheetAttributes
        ''' <summary>
        ''' Returns IQueryable, so a caller can add more query steps before it runs.
        ''' </summary>
        Function GetHeaders(ByVal aWorksheetId As Decimal?) As IQueryable(Of Model.AttributeDTO)

        Sub AssignAttribute(ByVal aAttributeDTO As Model.AttributeDTO)

        Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

        Sub UpdateAttributes(ByVal aNewWorksheet As WorksheetFullDTO, ByVal aOldWorksheet As WorksheetFullDTO)

    End Interface
End Namespace
