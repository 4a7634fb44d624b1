Imports RnD.BusinessLayer.Interfaces.Model

Namespace Request

    ''' <summary>
    ''' Access rights of one info card node on a request. All three keys are nullable.
    ''' </summary>
    Public Interface IRequestInfoCardAccessRights

        ''' <summary>
        ''' Gets access rights for requests info cards
        ''' </summary>
        ''' <param name="aRequestId">Request's ID</param>
        ''' <param name="aInfoCardId">Info card template's ID</param>
        ''' <param name="aInfoCardNodeNumber">Info card node number</param>
        ''' <returns>List of access rights</returns>
        ''' <remarks></remarks>
        Function GetHeaders(ByVal aRequestId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO)

        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvRqIc)

    End Interface   
End Namespace
