Imports RnD.BusinessLayer.Interfaces.Model

Namespace Worksheet
    ''' <summary>
    ''' All three ids are nullable, so Nothing is allowed by the types.
    ''' </summary>
    Public Interface IWorksheetInfoCardAccessRights

        ''' <summary>
        ''' Returns all headers for the selected Worksheet InfoCard
        ''' </summary>
        ''' <param name="aWorksheetId">Identifier of Worksheet</param>
        ''' <param name="aInfoCardId">Identifier of Worksheet InfoCard</param>
        ''' <param name="aInfoCardNodeNumber">Identifier of Worksheet InfoCard Node</param>
        ''' <returns>Collection of Worksheet InfoCard AccessRights</returns>
        Function GetHeaders(ByVal aWorksheetId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO)


        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvWsIc)

    End Interface
End Namespace
