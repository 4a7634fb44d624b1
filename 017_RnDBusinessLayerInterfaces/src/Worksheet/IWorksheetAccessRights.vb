' Reads the access rights of a worksheet as a List and saves them from a pair of new and old
' worksheet DTOs.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Worksheet
    Public Interface IWorksheetAccessRights


        Function GetHeaders(ByVal aWorksheetId As Decimal?) As List(Of AccessRightDTO)

        Sub UpdateAccessRights(ByVal aNewWorksheet As WorksheetFullDTO, ByVal aOldWorksheet As WorksheetFullDTO)

    End Interface
End Namespace
